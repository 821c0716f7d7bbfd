using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SummerCart.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB), the program's server list, and a shop
	/// of its own on the SummerCart stand-in of .ci/services.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-summercart-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "scwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Bulgaria };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>A new shop on the stand-in with the vendor account "vendor" / "secret"; its folder.</summary>
		public static string NewShop(out string address) {
			string shop = "shop" + Guid.NewGuid().ToString("N").Substring(0, 8), folder = Path.Combine("/tmp/warehouse-summercart", shop);
			Directory.CreateDirectory(Path.Combine(folder, "orders"));
			File.WriteAllText(Path.Combine(folder, "account"), "vendor:secret");
			address = "http://127.0.0.1:8118/" + shop;
			return folder;
		}

		/// <summary>Loads the servers of a settings file holding this one, which starts with the program.</summary>
		public static void Load(string type, params (string name, string value)[] settings) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, $"<UtilityCenter><Server Id=\"1\" Type=\"{type}\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
		}

		/// <summary>
		/// Starts the servers in Bulgarian number formats and runs the program's message loop until
		/// a condition holds (30 s at most), then stops them.
		/// </summary>
		public static bool StartAndAwait(Func<bool> done) {
			CultureInfo culture = CultureInfo.CurrentCulture;
			CultureInfo.CurrentCulture = new CultureInfo("bg-BG");
			try {
				ServerHost.StartAutoStartServers();
				bool met = false;
				for (int i = 0; i < 300 && !(met = done()); i++) {
					Application.DoEvents();
					Thread.Sleep(100);
				}
				ServerHost.Servers.ForEach(ServerHost.Stop);
				return met;
			} finally {
				CultureInfo.CurrentCulture = culture;
			}
		}
	}
}
