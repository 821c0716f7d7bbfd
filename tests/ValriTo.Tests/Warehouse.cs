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

namespace ValriTo.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB) and the program's server list.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-ecr-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "ecrwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		/// <summary>The register stand-ins' folder: a file per register.</summary>
		public static readonly string Registers = Path.Combine(Folder, "registers");

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable("OFFLINE_ECR_STANDIN_DIR", Registers);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>A new location (at this price group) and partner for a register, and its goods group.</summary>
		public static (string shop, string client, int objectID, int group) NewShop(int priceGroup) {
			string id = Guid.NewGuid().ToString("N").Substring(0, 8);
			using (var db = Open()) {
				db.ExecuteNonQuery("INSERT INTO objects (Name, PriceGroup) VALUES (?, ?)", "Shop " + id, priceGroup);
				db.ExecuteNonQuery("INSERT INTO partners (Company) VALUES (?)", "Client " + id);
				int objectID = Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM objects"));
				return ("Shop " + id, "Client " + id, objectID, 1000 + objectID);
			}
		}

		public static void AddGood(string code, string name, double price1, double price2, string barcode, int group) {
			using (var db = Open())
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, PriceOut1, PriceOut2, BarCode1, TaxGroup, GroupID) VALUES (?, ?, ?, ?, ?, 1, ?)", code, name, price1, price2, barcode, group);
		}

		/// <summary>Loads the servers of a settings file holding these and starts those that start with the program.</summary>
		public static DeviceServer[] Start(params (string type, (string name, string value)[] settings)[] servers) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, "<UtilityCenter>" + string.Concat(servers.Select((s, i) => $"<Server Id=\"{i + 1}\" Type=\"{s.type}\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(s.settings.Select(v => $"<Setting Name=\"{v.name}\" Value=\"{v.value}\"/>")) + "</Server>")) + "</UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
			return ServerHost.Servers.ToArray();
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
