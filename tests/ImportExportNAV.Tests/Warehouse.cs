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

namespace ImportExportNAV.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB): a client and two goods in group 2, their
	/// stock in the location "Склад" and today's sale, and the program's server list.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-nav-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "navwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		public const string Type = "ImportExportNAV.ImportExportNAV";
		public static int Client;

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Bulgaria };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			using (var db = Open()) {
				db.ExecuteNonQuery("INSERT INTO partnersgroups (Code, Name) VALUES ('2', 'NAV')");
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('2', 'NAV')");
				db.ExecuteNonQuery("UPDATE objects SET Name = ? WHERE ID = 1", "Склад");
				db.ExecuteNonQuery("INSERT INTO partners (Code, Company, City2, Address2, Bulstat, GroupID) VALUES ('K001', ?, 'Sofia', '1 Main St', '123456789', 2)", "Магазин; ООД");
				Client = Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM partners"));
				foreach (var (code, name, barcode, ratio, stock) in new[] { ("G001", "Кафе Арабика", "3800001", 0.5, 25.0), ("G002", "Tea", "", 6.0, 12.0) }) {
					db.ExecuteNonQuery("INSERT INTO goods (Code, Name, BarCode1, Ratio, Measure1, TaxGroup, GroupID) VALUES (?, ?, ?, ?, 'pcs', 1, 2)", code, name, barcode, ratio);
					db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, (SELECT MAX(ID) FROM goods), 1, ?)", stock);
				}
				Sell(db, 9001, DateTime.Today, ("G001", 4, 2.5, "paid;NAVOrder 77"), ("G002", 3, 1, ""));
			}
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>A sale to the client from the location, entered now.</summary>
		public static void Sell(Database db, int acct, DateTime date, params (string code, double qtty, double price, string note)[] lines) {
			foreach (var line in lines)
				db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceOut, Note, Date, UserRealTime) " +
					"VALUES (2, ?, (SELECT ID FROM goods WHERE Code = ?), ?, 1, 1, ?, -1, ?, ?, ?, ?)", acct, line.code, Client, line.qtty, line.price, line.note, date, DateTime.Now);
		}

		/// <summary>An exchange folder of its own.</summary>
		public static string NewFolder() => Directory.CreateDirectory(Path.Combine(Folder, Guid.NewGuid().ToString("N"))).FullName;

		/// <summary>
		/// Loads a NAV server with the exchange settings and these, starts it as the program does, and
		/// runs the program's message loop until the server has stopped itself (at most the given
		/// seconds, then it is stopped); true when it stopped itself.
		/// </summary>
		public static bool Run(string folder, int seconds, params (string name, string value)[] settings) {
			var all = new[] { ("AutoStart", "True"), ("GlobalExchangeFolder", folder), ("Interface", "GlobalExchange"), ("ServerObject", "Склад"),
				("PartnersGroupsIDList", ",2,"), ("GoodsGroupsIDList", ",2,"), ("ObjectsGroupsIDList", ",1,"), ("GoodsIDField", "Code"), ("PartnerIDField", "Code"),
				("KIDField", "Ratio"), ("StartTypeSendData", "None"), ("StartTypeGetData", "None"), ("StartDate", DateTime.Today.ToString("MM/dd/yyyy")),
				("EndDate", DateTime.Today.ToString("MM/dd/yyyy")) }.Where(s => !settings.Any(o => o.name == s.Item1)).Concat(settings);
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, $"<UtilityCenter><Server Id=\"1\" Type=\"{Type}\">" +
				string.Concat(all.Select(s => $"<Setting Name=\"{s.Item1}\" Value=\"{s.Item2}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
			DeviceServer server = ServerHost.Servers.Single();
			for (int i = 0; i < seconds * 20 && server.Started; i++) {
				Application.DoEvents();
				Thread.Sleep(50);
			}
			bool stopped = !server.Started;
			ServerHost.Stop(server);
			return stopped;
		}
	}
}
