using System;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OpenCartDataExchange.Tests {
	/// <summary>A warehouse of its own (a new MS SQL database through the stand-in) and the OpenCart bridge stand-in of .ci/services.</summary>
	public static class Warehouse {
		/// <summary>
		/// Key goes out as the server's UserPassword and as the "key" field of every post, so
		/// server and tests reach the bridge the same way.
		/// </summary>
		public const string Bridge = "http://127.0.0.1:8130", Key = "ockey";
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-opencart-" + Guid.NewGuid().ToString("N"));
		/// <summary>
		/// Eight hex digits of a new GUID, so every test run creates a fresh database.
		/// </summary>
		public static readonly string Name = "ocwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		static Warehouse() {
			// Set in the static constructor so they take effect before any database is opened or
			// created.
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>Runs the OpenCart server once with these settings, as the program starts it.</summary>
		public static void Run(params (string name, string value)[] settings) {
			// A new file per run, so one run never reads an earlier run's settings.
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			// Fixed settings start the server once, sending only, with the "oc_" table prefix and
			// the Options document type. The caller's settings are appended unescaped, so their
			// values must not hold quotes or angle brackets.
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"OpenCartDataExchange.OpenCartDataExchange\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				$"<Setting Name=\"StartTypeSendData\" Value=\"OnlyOnce\"/><Setting Name=\"HTTPAddress\" Value=\"{Bridge}\"/><Setting Name=\"UserPassword\" Value=\"{Key}\"/>" +
				"<Setting Name=\"StringOption0\" Value=\"oc_\"/><Setting Name=\"DocumentTypesList\" Value=\"Options;\"/>" +
				string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			// Clearing first keeps servers loaded by an earlier Run from starting again.
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
		}

		/// <summary>Runs statements on the shop's database through the bridge.</summary>
		public static void Shop(params string[] statements) => Post("queries", JsonConvert.SerializeObject(statements));

		/// <summary>The rows of a SELECT on the shop's database, each as its values joined by spaces.</summary>
		public static string[] ShopRows(string sql) =>
			JObject.Parse(Post("query", sql))["result"].Select(r => string.Join(" ", r.Values().Select(v => (string)v))).ToArray();

		/// <summary>
		/// Sends "key" and one named field as a form post to the bridge and decodes the answer as
		/// UTF-8.
		/// </summary>
		private static string Post(string name, string value) {
			using (var client = new WebClient())
				return Encoding.UTF8.GetString(client.UploadValues(Bridge, new NameValueCollection { { "key", Key }, { name, value } }));
		}
	}
}
