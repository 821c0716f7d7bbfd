/*
 * Builds a separate warehouse for the PrestaShop exchange tests and gives them what they need to
 * drive it. The static constructor runs once, before any member is first used. It points the
 * program's data folder and SQL Server connection at this run's own folder and database, creates
 * that database and adds a goods group. Tests then add goods through Good on connections from
 * Open. Run writes a settings file and starts the exchange server the way the program does. Call
 * talks to the shop's web service directly, using the same Shop address and Key that Run puts into
 * the server's settings.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PrestaShopDataExchange.Tests {
	/// <summary>A warehouse of its own (a new MS SQL database through the stand-in, with goods group 2) and the PrestaShop stand-in of .ci/services.</summary>
	public static class Warehouse {
		/// <summary>
		/// Run writes these two values into the server's HTTPAddress and UserPassword settings, and
		/// Call uses them for its requests, so the server and the tests reach the same shop with
		/// the same key.
		/// </summary>
		public const string Shop = "http://127.0.0.1:8131/api", Key = "PSKEY";
		/// <summary>
		/// The default uses the SQL Server "host,port" form, with a comma before the port.
		/// </summary>
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-prestashop-" + Guid.NewGuid().ToString("N"));
		/// <summary>
		/// A fresh Guid per process gives each run its own database, named "pswh_" plus the first 8
		/// hex digits of that Guid.
		/// </summary>
		public static readonly string Name = "pswh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		private static readonly Random random = new Random();

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			// The empty database name connects to the server itself, because database Name does
			// not exist until CreateServerDatabase makes it.
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			using (Database db = Open())
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('AAB', 'Home')");
		}

		/// <summary>
		/// Each call opens a new connection that the caller must dispose, as the callers here do
		/// with using.
		/// </summary>
		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>An id no run has given to the shop yet.</summary>
		public static int NewID() => random.Next(100000, 900000000);

		/// <summary>A good of group 2 with this ID, code and price, and its stock.</summary>
		public static void Good(Database db, int id, string code, double price, double stock) {
			// Parameters bind by position: id, code, "Good " + code, "About " + code, price; the
			// measure, tax group 1 and group 2 are fixed.
			db.ExecuteNonQuery("INSERT INTO goods (ID, Code, Name, Description, Measure1, PriceOut1, TaxGroup, GroupID) VALUES (?, ?, ?, ?, 'pcs', ?, 1, 2)", id, code, "Good " + code, "About " + code, price);
			// A stock of zero or less adds no store row, so the good has no stock row at all;
			// otherwise the stock goes to location 1, lot 1.
			if (stock > 0) db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, 1, ?)", id, stock);
		}

		/// <summary>Runs the PrestaShop server once with these settings, as the program starts it.</summary>
		public static void Run(params (string name, string value)[] settings) {
			// Each run gets a new file name, so a settings file from an earlier run is never
			// reused.
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			// AutoStart True makes StartAutoStartServers start this server. The caller's settings
			// come after the fixed ones, and each value goes into the attribute text exactly as
			// given.
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"PrestaShopDataExchange.PrestaShopDataExchange\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				$"<Setting Name=\"HTTPAddress\" Value=\"{Shop}\"/><Setting Name=\"UserPassword\" Value=\"{Key}\"/><Setting Name=\"GoodsGroupsIDList\" Value=\",2,\"/>" +
				"<Setting Name=\"GoodsIDField1\" Value=\"Code\"/><Setting Name=\"GoodsIDField\" Value=\"Catalog1\"/><Setting Name=\"DocumentTypesList\" Value=\"Products;\"/>" +
				string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			// Servers from an earlier Run are cleared first, so LoadServers leaves only the server
			// of the new settings file.
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
		}

		/// <summary>Sends a request to the shop's web service; its answer.</summary>
		public static XElement Call(string method, string path, string body = null) {
			using (var client = new WebClient { Encoding = Encoding.UTF8 }) {
				// Basic authentication with Key as the user name and an empty password, so "Key:"
				// is Base64-encoded.
				client.Headers[HttpRequestHeader.Authorization] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(Key + ":"));
				// With no body this sends a GET and ignores method; otherwise the body is wrapped
				// in a prestashop element and sent with the given method. The answer must be XML,
				// because XElement.Parse throws on anything else.
				return XElement.Parse(body == null ? client.DownloadString(Shop + path) : client.UploadString(Shop + path, method, "<prestashop>" + body + "</prestashop>"));
			}
		}
	}
}
