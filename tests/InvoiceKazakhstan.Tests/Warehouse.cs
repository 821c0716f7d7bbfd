using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.SntWebService;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace InvoiceKazakhstan.Tests {
	/// <summary>
	/// A warehouse of its own (App.config in its own application data folder, naming a new MS SQL
	/// database through the stand-in on the test MariaDB), the module's server pointed at a closed
	/// loopback port (no tax service answers), and the taxpayer of the session.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-esf-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "esfwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		public const string Tin = "123456789012";

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Kazakhstan };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			GlobalData.WHProInit(true);
			SessionDataManagerFacade.server = new Invoice_Kazakhstan { HTTPAddress = "https://127.0.0.1:9" };
			SessionDataManagerFacade.setUserTin(Tin);
		}

		/// <summary>
		/// The manager's view model, built as its window builds it, once its mirror-table sync is over
		/// (the warehouse has one connection): with no tax service the SNT, ESF and UForm syncs each
		/// log their failure, the balance sync none.
		/// </summary>
		public static InvoiceKZManagerViewModel Manager() {
			int failures = 0;
			Action<string> count = m => Interlocked.Increment(ref failures);
			Logger.MessageRegistered += count;
			try {
				var manager = new InvoiceKZManagerViewModel();
				Assert.True(Await(() => failures >= 3));
				return manager;
			} finally {
				Logger.MessageRegistered -= count;
			}
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		public static string Unique(string name) => name + " " + Guid.NewGuid().ToString("N").Substring(0, 8);

		/// <summary>A new good at this VAT rate (its own VAT group).</summary>
		public static int Good(string name, double vat, string measure = "шт", int group = 1) {
			using (Database db = Open()) {
				db.ExecuteNonQuery("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", name, name, vat);
				int vatGroup = db.Identity("vatgroups");
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, Measure1, TaxGroup, GroupID) VALUES (?, ?, ?, ?, ?, ?)", name, name, name, measure, vatGroup, group);
				return db.Identity("goods");
			}
		}

		/// <summary>A new partner with this TIN.</summary>
		public static int Partner(string company, string tin) {
			using (Database db = Open()) {
				db.ExecuteNonQuery("INSERT INTO partners (Company, Company2, Bulstat, Address, GroupID, UserID, UserRealTime) VALUES (?, ?, ?, 'Almaty', 1, 1, ?)", company, company, tin, DateTime.Now);
				return db.Identity("partners");
			}
		}

		/// <summary>Saves a sale (or delivery) of these lines to the partner in location 1; its number.</summary>
		public static int Operation(WarehouseProOperation operation, int partner, params (int good, double qtty, double price)[] lines) {
			var wh = GlobalData.WHPro;
			wh.partners.Load(true);
			wh.goods.Load(true);
			wh.partners.Find(partner);
			wh.objects.Find(1);
			operation.Init(wh.partners.Partner, wh.objects.Object);
			foreach (var line in lines)
				Assert.True(operation.AddByID(line.good, line.qtty, line.price));
			Assert.True(operation.Save());
			return (int)operation.baseOperation.DocNumber;
		}

		public static int Sale(int partner, params (int good, double qtty, double price)[] lines) => Operation(new SaleOperation(GlobalData.WHPro), partner, lines);

		/// <summary>Runs a private method of the view model (a step of a command whose own code needs WPF).</summary>
		public static object Call(object target, string method, params object[] args) =>
			target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(target, args);

		/// <summary>Runs a command that ends by showing a message box (WPF's, not to be had here): it gets that far.</summary>
		public static void EndsInMessage(Action command) => Assert.Contains("PresentationFramework", Assert.Throws<FileNotFoundException>(command).Message);

		/// <summary>A private field of the view model (a list its grids are filled from on the window's dispatcher).</summary>
		public static T Field<T>(object target, string field) =>
			(T)target.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(target);

		/// <summary>An SNT as the manager holds it, between these parties, of these general goods (name, quantity, price with tax).</summary>
		public static MySntInfo Snt(string number, SntDirection direction, string sellerTin, string customerTin, params (string name, double qtty, double price)[] lines) {
			var snt = new SntV1 { number = number, date = "01.12.2026", shippingDate = "01.12.2026" };
			snt.seller.tin = sellerTin; snt.seller.name = "Seller " + sellerTin;
			snt.customer.tin = customerTin; snt.customer.name = "Customer " + customerTin;
			snt.consignor.tin = sellerTin; snt.consignee.tin = customerTin;
			foreach (var line in lines)
				snt.productSet.products.Add(new SntProductV1 { productName = line.name, quantity = line.qtty, price = line.price, priceWithTax = line.qtty * line.price });
			return new MySntInfo(snt) { direction = direction, registrationNumber = Unique("SNT").Replace(" ", "-"), sntId = 77, status = SntStatus.DELIVERED };
		}

		/// <summary>Waits for what a command does on its own thread, 30 s at most.</summary>
		public static bool Await(Func<bool> done) {
			for (int i = 0; i < 1500 && !done(); i++) Thread.Sleep(20);
			return done();
		}

		public static string Rows(string sql, params object[] parameters) {
			using (Database db = Open())
				return string.Join("; ", db.ExecuteDataset(sql, parameters).Tables[0].Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray.Select(v => v.ToString().Trim()))));
		}
	}
}
