using System;
using System.Globalization;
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

namespace WooCommerce.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB) and the program's server list.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-woo-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "woowh_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Bulgaria };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>
		/// Runs a server of this type as the program does when it starts with the program (its jobs
		/// set to Once run at its start), in Bulgarian number formats.
		/// </summary>
		public static void Run(Shop shop, params (string name, string value)[] settings) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"WooCommerceDataExchange.Startup.WooCommerceDataExchange\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(new[] { ("HTTPAddress", shop.Address), ("UserLogin", "ck_test"), ("UserPassword", "cs_test"), ("GoodsIDField", "Code") }.Concat(settings)
					.Select(s => $"<Setting Name=\"{s.Item1}\" Value=\"{s.Item2}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			CultureInfo culture = CultureInfo.CurrentCulture;
			CultureInfo.CurrentCulture = new CultureInfo("bg-BG");
			try {
				ServerHost.StartAutoStartServers();
			} finally {
				CultureInfo.CurrentCulture = culture;
			}
		}
	}

	/// <summary>A site of its own on the WooCommerce stand-in of .ci/services, called through its REST API.</summary>
	public class Shop {
		public readonly string Address;

		public Shop() {
			string site = "site" + Guid.NewGuid().ToString("N").Substring(0, 8);
			Directory.CreateDirectory(Path.Combine("/tmp/warehouse-woocommerce", site));
			File.WriteAllText(Path.Combine("/tmp/warehouse-woocommerce", site, "keys"), "ck_test:cs_test");
			Address = "http://127.0.0.1:8126/" + site;
		}

		public JToken Call(string method, string route, object body = null) {
			using (var client = new WebClient { Encoding = Encoding.UTF8 }) {
				client.Headers[HttpRequestHeader.Authorization] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes("ck_test:cs_test"));
				client.Headers[HttpRequestHeader.ContentType] = "application/json";
				string url = Address + "/wp-json/wc/v3/" + route;
				return JToken.Parse(body == null ? client.DownloadString(url) : client.UploadString(url, method, JsonConvert.SerializeObject(body)));
			}
		}
	}
}
