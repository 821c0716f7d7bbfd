using System;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ImportExportCloudCart.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB), shops of the CloudCart stand-in of
	/// .ci/services, and the CloudCart server run by the program.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-cloudcart-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "cloudcartwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		private const string Shops = "/tmp/warehouse-cloudcart";

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Bulgaria };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		public static int Insert(Database db, string table, string columns, params object[] values) {
			db.ExecuteNonQuery($"INSERT INTO {table} ({columns}) VALUES ({string.Join(", ", values.Select(v => "?"))})", values);
			return Convert.ToInt32(db.ExecuteScalar($"SELECT MAX(ID) FROM {table}"));
		}

		/// <summary>Writes a shop of the stand-in; the settings that reach it.</summary>
		public static (string, string)[] Shop(string name, object shop) {
			File.WriteAllText(Path.Combine(Shops, name + ".json"), JsonConvert.SerializeObject(shop));
			return new[] { ("HTTPAddress", "http://127.0.0.1:8093/" + name), ("UserLogin", "api"), ("UserPassword", "key") };
		}

		public static JArray Products(string shop) => (JArray)JObject.Parse(File.ReadAllText(Path.Combine(Shops, shop + ".json")))["products"];

		/// <summary>Loads the program's servers from a settings file holding the CloudCart server and starts it.</summary>
		public static DeviceServer Start(params (string name, string value)[] settings) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"ImportExportCloudCart.ImportExportCloudCart\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
			return ServerHost.Servers.Single();
		}

		/// <summary>Runs the server's timers until the condition holds, at most the seconds given.</summary>
		public static bool Await(Func<bool> done, int seconds = 30) {
			bool met = false;
			for (DateTime until = DateTime.Now.AddSeconds(seconds); !(met = done()) && DateTime.Now < until; Thread.Sleep(50))
				System.Windows.Forms.Application.DoEvents();
			return met;
		}
	}
}
