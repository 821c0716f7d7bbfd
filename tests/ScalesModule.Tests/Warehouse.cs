using System;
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

namespace ScalesModule.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB) and the program's server list.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-scales-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "scaleswh_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>Loads the server of a settings file holding these settings and starts it if it starts with the program.</summary>
		public static DeviceServer Start(string type, params (string name, string value)[] settings) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, $"<UtilityCenter><Server Id=\"1\" Type=\"{type}\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
			return ServerHost.Servers.Single();
		}

		/// <summary>Runs the program's message loop up to 90 s until a condition holds, then stops the servers.</summary>
		public static bool Await(Func<bool> done) {
			bool met = false;
			for (int i = 0; i < 900 && !(met = done()); i++) {
				Application.DoEvents();
				Thread.Sleep(100);
			}
			ServerHost.Servers.ForEach(ServerHost.Stop);
			return met;
		}
	}
}
