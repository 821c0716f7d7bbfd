using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo;
using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient;
using LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient;
using LordeRio.Infrastructure.Services.ApiClients.StockApiClient;
using LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;
using LordeRio.Infrastructure.Services.WhDataService;
using Newtonsoft.Json.Linq;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LordeRio.Tests {
	/// <summary>
	/// A Rwandan warehouse of its own (a new MS SQL database through the stand-in on the test
	/// MariaDB) and taxpayers on the VSDC stand-in of .ci/services (files in /tmp/warehouse-vsdc).
	/// </summary>
	public static class Vsdc {
		public const string Url = "http://127.0.0.1:8116/", Data = "/tmp/warehouse-vsdc";
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Name = "vsdcwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		private static readonly Random random = new Random();

		static Vsdc() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Path.Combine(Path.GetTempPath(), "whpro-vsdc-" + Guid.NewGuid().ToString("N")));
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Rwanda };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			GlobalData.WHProInit(true);
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		public static string NewTin() {
			lock (random) return random.Next(100000000, 999999999).ToString();
		}

		/// <summary>
		/// A new taxpayer whose branch 00 the warehouse works for, set up as the server's start sets
		/// it: the Rwandan clients, the warehouse and the device initialised.
		/// </summary>
		public static async Task<string> Connect() {
			string tin = NewTin();
			Func<IApiService> api = () => new HttpApiService(new HttpClient());
			var json = new JsonSerializerService();
			SD.WhDataService = new WhDataService();
			SD.Country = GlobalData.WHPro.config.Country;
			SD.InitializationApiClient = new InitializationApiClientRW(api(), json, Url);
			SD.ItemClassApiClient = new ItemClassApiClientRW(api(), json, Url);
			SD.BranchesApiClient = new BranchesApiClientRW(api(), json, Url);
			SD.ImportsApiClient = new ImportsApiClientRW(api(), json, Url);
			SD.TransactionsPurchaseApiClient = new TransactionsPurchaseApiClientRW(api(), json, Url);
			SD.StockApiClient = new StockApiClientRW(api(), json, Url);
			TaxTypeCodes.InitCodes(SD.Country);
			var init = await SD.InitializationApiClient.SelectInitInfoAsync(new InitInfoRequest { Tin = tin, BranchId = "00", DvcSrlNo = "DVC" + tin });
			Assert.Equal("000", init.ResultCode);
			SD.TIN = tin;
			SD.BranchID = "00";
			return tin;
		}

		/// <summary>What the stand-in holds for a taxpayer.</summary>
		public static JObject Taxpayer(string tin) {
			string file = Path.Combine(Data, tin + ".json");
			return File.Exists(file) ? JObject.Parse(File.ReadAllText(file)) : new JObject { ["tin"] = tin, ["branches"] = new JObject() };
		}

		/// <summary>Puts a list into what the stand-in holds for a taxpayer (customs' declarations, suppliers' sales …).</summary>
		public static void Put(string tin, string list, string records) {
			JObject taxpayer = Taxpayer(tin);
			taxpayer[list] = JArray.Parse(records);
			File.WriteAllText(Path.Combine(Data, tin + ".json"), taxpayer.ToString());
		}
	}
}
