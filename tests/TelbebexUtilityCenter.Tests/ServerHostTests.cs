/*
 * Checks how ServerHost loads, starts, stops and saves servers from the settings file that
 * Warehouse writes. Each test starts from a fresh file and an empty server list. The last test
 * checks how the settings grid shows a server's flagged settings in the UI culture.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using TelbebexUtilityCenter.PropertyGridExt;
using Xunit;

namespace TelbebexUtilityCenter.Tests {
	public class ServerHostTests {
		private const string Type = "ExportDeltaPro.ExportDeltaPro";

		[Fact]
		public void SettingsSurviveARestartOfTheProgram() {
			string file = Warehouse.NewSettingsFile();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			// Added to an empty file, the server gets Id "1", which the restored copy is checked
			// against.
			DeviceServer added = ServerHost.AddServer(ServerHost.ServerTypes.Single(t => t.FullName == Type));
			added.UseEnter = true;
			added.StartTypeGetData = StartTypes.ByTime;
			added.TimeToGetData = new DateTime(2026, 12, 15, 18, 30, 0);
			added.GlobalExchangeFolder = "/srv/exchange";
			ServerHost.Save(added);

			// A new config on the same file, a cleared list and a fresh load act as a restart of
			// the program, so only what Save wrote can come back.
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			DeviceServer restored = ServerHost.Servers.Single();
			Assert.Equal(("1", true, StartTypes.ByTime, new DateTime(2026, 12, 15, 18, 30, 0), "/srv/exchange"),
				(restored.ServerId, restored.UseEnter, restored.StartTypeGetData, restored.TimeToGetData, restored.GlobalExchangeFolder));
			// Initialize ran on the restored settings: the automatic period shows its list.
			Assert.True(restored.AttributesList.Single(a => a.PropertyName == "OptionList4").IsBrowsable);
		}

		[Fact]
		public void OnlyEnabledServersSetToStartWithTheProgramStart() {
			Warehouse.NewSettingsFile(
				Warehouse.ServerSection("1", Type, ("AutoStart", "True"), ("StartTypeGetData", "ByTimer")),
				Warehouse.ServerSection("2", Type, ("AutoStart", "False"), ("StartTypeGetData", "ByTimer")),
				Warehouse.ServerSection("3", Type, ("AutoStart", "True"), ("Enabled", "False"), ("StartTypeGetData", "ByTimer")));
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
			// Server 2 is not set to start with the program and server 3 is disabled, so only the
			// first starts. The list keeps the file's order.
			Assert.Equal(new[] { true, false, false }, ServerHost.Servers.Select(s => s.Started));
			ServerHost.Stop(ServerHost.Servers[0]);
			Assert.False(ServerHost.Servers[0].Started);
		}

		[Fact]
		public void AServerStartedByTimeWorksAtTheTimeItsGridShows() {
			string folder = Warehouse.NewFolder();
			DateTime at = DateTime.Now.AddSeconds(2);
			Warehouse.NewSettingsFile(Warehouse.ServerSection("1", Type, ("GlobalExchangeFolder", folder), ("StartTypeGetData", "ByTime"),
				("TimeToGetData", at.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)), ("OptionList", "Продажби;"),
				("StartDate", "12/01/2026 00:00:00"), ("EndDate", "12/31/2026 00:00:00")));
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.Start(ServerHost.Servers[0]);
			// The time is 2 s ahead, so nothing is written yet. The loop then waits up to 6 s, and
			// only a sales file appears because OptionList holds only sales.
			Assert.Empty(Directory.GetFiles(folder));
			for (int i = 0; i < 60 && Directory.GetFiles(folder).Length == 0; i++) Thread.Sleep(100);
			Assert.Single(Directory.GetFiles(folder, "Продажби_*.xml"));
		}

		[Fact]
		public void TheGridShowsTheFlaggedSettingsWithTheServersCaptions() {
			Warehouse.NewSettingsFile();
			var server = new ExportDeltaPro.ExportDeltaPro();
			CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
			try {
				Thread.CurrentThread.CurrentUICulture = new CultureInfo("bg-BG");
				server.Initialize();
				PropertyDescriptorCollection shown = new ServerSettingsView(server).GetProperties();
				Assert.Equal("Експорт на:", shown["OptionList"].DisplayName);
				Assert.Equal("2.0.Правила за обмен", shown["UseEnter"].Category);
				// Settings this type does not flag stay out of the grid, and OptionList4 stays
				// hidden on a server with no saved settings.
				Assert.Null(shown["StartTypeSendData"]);
				Assert.Null(shown["OptionList4"]);
				Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US");
				// Under en-US, the display name falls back to the property name.
				Assert.Equal("OptionList", new ServerSettingsView(server).GetProperties()["OptionList"].DisplayName);
			} finally {
				// Restoring the UI culture keeps bg-BG captions out of later tests.
				Thread.CurrentThread.CurrentUICulture = culture;
			}
		}
	}
}
