using System;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json.Linq;
using SelnoLor.Facades;
using SelnoLor.Helper;
using SelnoLor.Models;
using SelnoLor.Properties;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SelnoLor.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB) with the manager's choices made, and a
	/// seller of its own on the Ozon stand-in of .ci/services.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-ozon-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "ozonwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		private static int number;

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Russia };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			GlobalData.WHProInit(true);
			SessionDataManager.CurrentWhObject = DbHelper.WhObjects.First();
			SessionDataManager.CurrentOperator = DbHelper.Operators.First();
			SessionDataManager.CurrentPaymentType = DbHelper.PaymentTypes.Single(p => p.Id == 2);
			Settings.OzonApiUrl = "http://127.0.0.1:8112";
			Settings.ApiKey = "key";
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		/// <summary>A new seller on the stand-in, and the culture the manager's tasks work in.</summary>
		public static void NewSeller() {
			Settings.ClientId = Guid.NewGuid().ToString("N");
			Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture("bg-BG");
		}

		/// <summary>A new good with stock in location 1 whose alias is its name.</summary>
		public static int Good(string name, double stock) {
			using (Database db = Open()) {
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Measure1, TaxGroup, GroupID) VALUES (?, ?, 'pcs', 1, 1)", name, name);
				int id = db.Identity("goods");
				db.ExecuteNonQuery("INSERT INTO goodsaliases (GoodID, Alias) VALUES (?, ?)", id, name);
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, 1, ?)", id, stock);
				return id;
			}
		}

		/// <summary>Puts a posting of the current seller on the stand-in; its number.</summary>
		public static string Posting(string status, DateTime inProcessAt, string customer, params (string name, double qtty, double price, double commission)[] products) {
			string posting = "0" + Interlocked.Increment(ref number) + "-" + Guid.NewGuid().ToString("N").Substring(0, 8);
			var json = new JObject {
				["posting_number"] = posting, ["status"] = status, ["in_process_at"] = inProcessAt.ToString("yyyy-MM-ddTHH:mm:ssZ"),
				["customer"] = customer == null ? null : new JObject { ["name"] = customer },
				["products"] = new JArray(products.Select(p => new JObject { ["name"] = p.name, ["offer_id"] = "A-" + p.name, ["price"] = p.price.ToString("0.0000", System.Globalization.CultureInfo.InvariantCulture), ["quantity"] = p.qtty, ["sku"] = 1 })),
				["financial_data"] = new JObject { ["products"] = new JArray(products.Select(p => new JObject { ["commission_amount"] = p.commission, ["payout"] = p.price * p.qtty - p.commission })) },
			};
			string folder = Path.Combine("/tmp/warehouse-ozon", Settings.ClientId);
			Directory.CreateDirectory(folder);
			File.WriteAllText(Path.Combine(folder, posting + ".json"), json.ToString());
			return posting;
		}

		/// <summary>The posting as the manager loads it by its number.</summary>
		public static PostingInfo Get(string posting) =>
			(PostingInfo)OzonApiFacade.PostingFbsGet(posting, new Models.Ozon.PostingFbsGet.postingv3FbsPostingWithParams(true, true, true, false)).result;
	}
}
