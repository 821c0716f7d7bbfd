/*
 * Tests the posting manager's jobs that need no window. They use the database from Warehouse and
 * postings that Warehouse.Posting writes for the Ozon service. The jobs covered are loading a
 * range of postings, linking products to goods by alias, recording a sale with its delivery cost
 * and payment, adding commission and finishing payment, emptying a cancelled sale, taking goods
 * from lots, and loading the server from a settings file. Most tests start with NewSeller, so each
 * sees only its own postings. Unique and Rows keep names apart and flatten query results into one
 * comparable string.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using SelnoLor.Facades;
using SelnoLor.Helper;
using SelnoLor.Models;
using SelnoLor.Models.Ozon.PostingFbsListV3;
using SelnoLor.Models.WhProDB;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;

namespace SelnoLor.Tests {
	/// <summary>The manager's jobs that need no window, on its warehouse and the Ozon stand-in.</summary>
	public class PostingManagerTests {
		/// <summary>
		/// Adds a space and 8 hex digits of a new Guid, so goods and their aliases from different
		/// tests never share a name in the shared database.
		/// </summary>
		private static string Unique(string name) => name + " " + Guid.NewGuid().ToString("N").Substring(0, 8);

		/// <summary>
		/// Each row's values are joined by spaces and the rows by "; "; an empty result gives "".
		/// </summary>
		private static string Rows(Database db, string sql, params object[] parameters) =>
			string.Join("; ", db.ExecuteDataset(sql, parameters).Tables[0].Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray)));

		/// <summary>A posting of 2 of a good in stock 5 sold in the warehouse with this delivery cost: its number, the good and the sale's number.</summary>
		private static (string number, int good, int acct) Sold(string status, string delivery) {
			Warehouse.NewSeller();
			string name = Unique("Vase");
			int good = Warehouse.Good(name, 5);
			string number = Warehouse.Posting(status, DateTime.Now, "Ivan Petrov", (name, 2, 300, 45));
			PostingInfo posting = Warehouse.Get(number);
			posting.Delivery_price = delivery;
			if (posting.WhPartnerRow == null) Assert.True(DbHelper.AddPartnerToDB(posting) > 0);
			Assert.True(DbHelper.AddSaleOperationToDB(posting));
			// The sale's number is read from a fresh load, because the posting loaded before the
			// sale does not yet carry it.
			return (number, good, int.Parse(Warehouse.Get(number).Acct));
		}

		[Fact]
		public void TheDeliveringPostingsOfTheRangeLoadWithTheirGoodsAndAmounts() {
			Warehouse.NewSeller();
			string tea = Unique("Tea");
			int good = Warehouse.Good(tea, 0);
			// Only this posting matches the filter below. The next one has status delivered, and
			// the one after it lies 40 days back, before the filter's start 31 days ago.
			string number = Warehouse.Posting("delivering", DateTime.Today.AddDays(-2), null, (tea, 2, 100, 15.5), (Unique("Cup"), 1, 50, 5));
			Warehouse.Posting("delivered", DateTime.Today.AddDays(-1), null, (tea, 1, 100, 15.5));
			Warehouse.Posting("delivering", DateTime.Today.AddDays(-40), null, (tea, 1, 100, 15.5));
			var filter = new postingv3GetFbsPostingListRequestFilter(null, null, null, DateTime.Today.AddDays(-31).ToString("yyyy-MM-ddTHH:mm:ss.fffZ"),
				DateTime.Today.AddDays(1).ToString("yyyy-MM-ddTHH:mm:ss.fffZ"), "delivering", null);
			var response = OzonApiFacade.PostingFbsListV3("asc", filter, 1000, 0, new postingv3FbsPostingWithParams(true, true, true, false));
			PostingInfo posting = Assert.Single(response.result.postings.Select(p => (PostingInfo)p));
			// Worked numbers: Ozon_price 15.5 + 5 = 20.50; Payout_price (200 − 15.5) + (50 − 5) =
			// 229.50; Wh_price 2 × 100 + 1 × 50 = 250.00. The customer is "Ozon" because the
			// posting has none, and Acct is empty because no sale exists yet.
			Assert.Equal((number, "Ozon", "20.50", "229.50", "250.00", ""), (posting.PostingNumber, posting.Customer, posting.Ozon_price, posting.Payout_price, posting.Wh_price, posting.Acct));
			// The tea has a good with its name as alias; the cup has none, so its good is null.
			Assert.Equal(new int?[] { good, null }, posting.ProductInfos.Select(p => p.WhGoodRow?.Id));
		}

		[Fact]
		public void AProductBecomesAGoodFoundByItsNameAndCanBeLinkedToAnother() {
			Warehouse.NewSeller();
			var product = new PostingProductInfo { Name = Unique("Mug"), OfferId = "M-1", Price = 12.5, Quantity = 1 };
			Assert.Null(GoodRow.LoadGoodRowByAlias(product.Name));
			int id = DbHelper.AddProductToDB(product);
			DbHelper.SetAliasForGoodID(id, product.Name);
			Assert.Equal(id, GoodRow.LoadGoodRowByAlias(product.Name).Id);
			using (Database db = Warehouse.Open())
				Assert.Equal(product.Name + " M-1 12.5", Rows(db, "SELECT Name, Catalog1, PriceOut1 FROM goods WHERE ID = ?", id));
			int other = Warehouse.Good(Unique("Cup"), 0);
			DbHelper.SetAliasForGoodID(other, product.Name);
			// Setting the same alias on another good moves the lookup to that good.
			Assert.Equal(other, GoodRow.LoadGoodRowByAlias(product.Name).Id);
		}

		[Fact]
		public void APostingIsSoldToItsCustomerWithItsDeliveryCostAndAPaymentDue() {
			var (number, good, acct) = Sold("delivering", "50.00");
			PostingInfo posting = Warehouse.Get(number);
			// Wh_price is 2 × 300 − 50 delivery = 550.00, and the payment is not yet completed.
			Assert.Equal(("Ivan Petrov", "50.00", false, "550.00"), (posting.WhPartnerRow.Company, posting.Delivery_price, posting.PaymentCompleted, posting.Wh_price));
			using (Database db = Warehouse.Open()) {
				// The sale has two lines, both carrying the posting number as note: the good, 2 at
				// 300, and the transport service, 1 at −50.
				Assert.Equal($"{good} 2 300 {posting.WhPartnerRow.Id} {number}; {DbHelper.transportService.Id} 1 -50 {posting.WhPartnerRow.Id} {number}",
					Rows(db, "SELECT GoodID, Qtty, PriceOut, PartnerID, Note FROM operations WHERE OperType = 2 AND Acct = ? ORDER BY ID", acct));
				// The payment due is 600 − 50 = 550, with Mode −1 here; CompletePayment changes
				// Mode to 1 in the next tests.
				Assert.Equal("550 -1 2", Rows(db, "SELECT Qtty, Mode, Type FROM payments WHERE OperType = 2 AND Acct = ?", acct));
				// Selling 2 takes the stock from 5 to 3.
				Assert.Equal(3.0, Convert.ToDouble(db.ExecuteScalar("SELECT Qtty FROM store WHERE GoodID = ?", good)));
			}
			Assert.Contains(number, DbHelper.GetUnpaidOzonPostingNumbers());
		}

		[Fact]
		public void ADeliveredPostingIsFinishedWithItsEditedDeliveryCostAndOzonsCommissionPaid() {
			var (number, good, acct) = Sold("delivered", "0");
			OperationRow transport = OperationRow.LoadOperationRowByAcct(acct, 2).Single(r => r.GoodId == DbHelper.transportService.Id);
			transport.PriceOut = -80;
			// Editing the transport line's price to −80 is what later makes Delivery_price read
			// 80.00.
			transport.UpdateOperationRow();
			// The commission comes from Ozon_price, which is 45 here.
			Assert.True(DbHelper.AddOzonCommissionToSale(acct, double.Parse(Warehouse.Get(number).Ozon_price)));
			Assert.True(DbHelper.CompletePayment(acct));
			PostingInfo posting = Warehouse.Get(number);
			Assert.Equal(("80.00", true), (posting.Delivery_price, posting.PaymentCompleted));
			using (Database db = Warehouse.Open())
				Assert.Equal("475 1 2", Rows(db, "SELECT Qtty, Mode, Type FROM payments WHERE OperType = 2 AND Acct = ?", acct));
			Assert.DoesNotContain(number, DbHelper.GetUnpaidOzonPostingNumbers());
		}

		[Fact]
		public void ACancelledPostingsGoodsGoBackToStockAndOnlyItsCostIsPaid() {
			var (number, good, acct) = Sold("cancelled", "50");
			Assert.True(DbHelper.AddOzonCommissionToSale(acct, 0));
			Assert.True(DbHelper.ClearGoodsFromSale(acct));
			Assert.True(DbHelper.CompletePayment(acct));
			using (Database db = Warehouse.Open()) {
				// Clearing the goods from the sale puts the 2 sold back, so the stock returns to
				// 5.
				Assert.Equal(5.0, Convert.ToDouble(db.ExecuteScalar("SELECT Qtty FROM store WHERE GoodID = ?", good)));
				Assert.Equal($"{DbHelper.transportService.Id}; {DbHelper.ozonCommission.Id}", Rows(db, "SELECT GoodID FROM operations WHERE OperType = 2 AND Acct = ? ORDER BY ID", acct));
				// Only the costs are left to pay: −50 transport + 0 commission = −50.
				Assert.Equal("-50 1", Rows(db, "SELECT Qtty, Mode FROM payments WHERE OperType = 2 AND Acct = ?", acct));
			}
			// No sale exists with this number, so there are no goods to clear and the call returns
			// false.
			Assert.False(DbHelper.ClearGoodsFromSale(acct + 1000));
		}

		/// <summary>Sets the warehouse's work method (configkey23 of its database's settings), which the server's start then reads.</summary>
		private static void WorkMethod(Configuration.TWorkMethod method) {
			using (Database db = Warehouse.Open()) {
				db.ExecuteNonQuery("DELETE FROM configuration WHERE [Key] = 'configkey23'");
				db.ExecuteNonQuery("INSERT INTO configuration ([Key], [Value], UserID) VALUES ('configkey23', ?, -1)", ((int)method).ToString());
			}
			GlobalData.WHPro.config.Load(GlobalData.WHPro.dbApp);
		}

		[Fact]
		public void InLotModeASaleTakesItsProductsFromThePlannedLotsInTheirOrder() {
			Warehouse.NewSeller();
			WorkMethod(Configuration.TWorkMethod.LotsFIFO);
			try {
				string name = Unique("Wine");
				int good;
				using (Database db = Warehouse.Open()) {
					db.ExecuteNonQuery("INSERT INTO goods (Code, Name, TaxGroup) VALUES (?, ?, 1)", name, name);
					// Identity is read on the same connection right after its insert, and so it
					// gives this good's id.
					good = db.Identity("goods");
					db.ExecuteNonQuery("INSERT INTO goodsaliases (GoodID, Alias) VALUES (?, ?)", good, name);
					// The lots are inserted in the order 2, then 5, and the test expects them to
					// be used in that order.
					foreach (double qtty in new[] { 2.0, 5.0 }) {
						db.ExecuteNonQuery("INSERT INTO lots (Lot) VALUES (?)", name + qtty);
						db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, ?, ?)", good, db.Identity("lots"), qtty);
					}
				}
				PostingInfo posting = Warehouse.Get(Warehouse.Posting("delivering", DateTime.Now, null, (name, 4, 10, 1)));
				// FillLots plans from SessionDataManager.LotList, so the list is loaded after the
				// lots exist.
				SessionDataManager.LotList = StoreRow.LoadLotList();
				posting.FillLots();
				// 4 are taken as all 2 of the first lot and 2 of the second lot's 5.
				Assert.Equal(new[] { 2.0, 2.0 }, posting.ProductInfos[0].LotPlanList.Select(l => l.CurrentQtty));
				if (posting.WhPartnerRow == null) DbHelper.AddPartnerToDB(posting);
				Assert.True(DbHelper.AddSaleOperationToDB(posting));
				using (Database db = Warehouse.Open())
					Assert.Equal($"2 {name}2; 2 {name}5; 0 {name}2; 3 {name}5", Rows(db, "SELECT o.Qtty, l.Lot FROM operations o JOIN lots l ON l.ID = o.LotID WHERE o.GoodID = ? " +
						"UNION ALL SELECT s.Qtty, l.Lot FROM store s JOIN lots l ON l.ID = s.LotID WHERE s.GoodID = ?", good, good));
			} finally {
				// Lot mode is switched back off even when an assertion fails, so the later tests
				// run without lots.
				WorkMethod(Configuration.TWorkMethod.NoLotsAveragePrice);
			}
		}

		[Fact]
		public void TheProgramLoadsTheServerWithItsSellersSettings() {
			string file = Path.Combine(Warehouse.Folder, "UtilityCenter.config");
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"SelnoLor.PostingManagerServer\"><Setting Name=\"HTTPAddress\" Value=\"http://127.0.0.1:8112\"/>" +
				"<Setting Name=\"UserLogin\" Value=\"seller\"/></Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			// LoadServers only loads the server; nothing starts it here, because the file has no
			// AutoStart setting.
			DeviceServer server = Assert.Single(ServerHost.Servers);
			Assert.Equal(("Ozon Posting Manager", "http://127.0.0.1:8112", "seller"), (server.ToString(), server.HTTPAddress, server.UserLogin));
		}

		[Fact]
		public void AnUnknownPostingNumberGivesNoResult() {
			Warehouse.NewSeller();
			// A posting number the service does not know gives a null result.
			Assert.Null(OzonApiFacade.PostingFbsGet("0-none", new Models.Ozon.PostingFbsGet.postingv3FbsPostingWithParams(true, true, true, false)).result);
		}
	}
}
