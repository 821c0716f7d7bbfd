/*
 * Checks warehouse operations directly against the fixture's database. NewGood reinitialises the
 * global WarehousePro, adds a new good and makes partner 1 and location 1 current. Save takes that
 * partner and location into an operation, adds one line and saves it. Each test then reads the
 * store, operations and payments tables to check stock, signs and amounts, the choice of lot,
 * edits of goods and partners, and an unsaved operation.
 */
using System;
using System.Linq;
using Telbebex.Data;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using Xunit;
using static Telbebex.Common.CommonModule;

namespace EldaZo.Tests {
	/// <summary>The warehouse operations that the import servers write through.</summary>
	public class OperationsTests {
		private static WarehousePro NewGood(string name, double priceIn, double priceOut) {
			// Reading a static field of Warehouse runs its static constructor first, which creates
			// the database and sets the data folder, so this must come before WHProInit.
			Assert.NotNull(Warehouse.Name);
			GlobalData.WHProInit(true);
			WarehousePro wh = GlobalData.WHPro;
			wh.goods.Good = new TGood { Code = name, Name = name, Measure1 = "pcs", VATGroupID = 1, GroupID = 1, PriceIn = priceIn, PriceOut1 = priceOut };
			Assert.True(wh.goods.Add(false));
			// Partner 1 and location 1 become current here because Save passes them to Init.
			wh.partners.Find(1);
			wh.objects.Find(1);
			return wh;
		}

		private static void Save(WarehouseProOperation operation, WarehousePro wh, double quantity) {
			// Without Init no location is set and Save fails on ObjectID, as
			// AnOperationWithNoPartnerOrLocationIsNotSaved shows.
			operation.Init(wh.partners.Partner, wh.objects.Object);
			Assert.True(operation.AddByID(wh.goods.Good.ID, quantity));
			Assert.True(operation.Save());
		}

		[Fact]
		public void StockFollowsDeliveriesSalesAndRefundsWhichArePaidAtTheirPrices() {
			// A random suffix of eight hex characters keeps the code unique in the shared
			// database, so the stock and operation rows of this good are the test's own.
			WarehousePro wh = NewGood("Tea " + Guid.NewGuid().ToString("N").Substring(0, 8), 2, 3);
			int good = wh.goods.Good.ID;
			Save(new DeliveryOperation(wh), wh, 10);
			Save(new SaleOperation(wh), wh, 3);
			Save(new RefundOperation(wh), wh, 1);
			using (Database db = Warehouse.Open()) {
				// 10 delivered, less 3 sold, plus 1 refunded, leaves 8.
				Assert.Equal(8.0, Convert.ToDouble(db.ExecuteScalar("SELECT Qtty FROM store WHERE GoodID = ? AND ObjectID = 1", good)));
				var moves = db.ExecuteDataset("SELECT o.OperType, o.Qtty, o.Sign, p.Qtty, p.Sign FROM operations o JOIN payments p ON p.OperType = o.OperType AND p.Acct = o.Acct " +
					"WHERE o.GoodID = ? ORDER BY o.ID", good).Tables[0].Rows.Cast<System.Data.DataRow>().Select(r => string.Join(" ", r.ItemArray));
				// Each payment is quantity times price. The delivery of 10 at PriceIn 2 pays 20
				// with sign -1. The sale of 3 at PriceOut1 3 pays 9 with sign 1. The refund of 1
				// is paid back at the sale price, 3, with sign -1.
				Assert.Equal(new[] { "1 10 1 20 -1", "2 3 -1 9 1", "34 1 1 3 -1" }, moves);
			}
		}

		/// <summary>A new good held in two lots, L1 = 4 and L2 = 6, at location 1; sells one line of it with that lot and gives the two lots' stock.</summary>
		private static double[] SellFromTwoLots(string lot) {
			WarehousePro wh = NewGood("Lamp " + Guid.NewGuid().ToString("N").Substring(0, 8), 1, 2);
			int good = wh.goods.Good.ID;
			using (Database db = Warehouse.Open()) {
				foreach (var (name, qtty) in new[] { ("L1", 4), ("L2", 6) }) {
					db.ExecuteNonQuery("INSERT INTO lots (Lot) VALUES (?)", name);
					// MAX(ID) picks the lot just inserted, which holds only because the tests run
					// one at a time.
					db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, (SELECT MAX(ID) FROM lots), ?)", good, qtty);
				}
				var sale = new SaleOperation(wh);
				sale.Init(wh.partners.Partner, wh.objects.Object);
				// The last argument is the lot name, which may be empty.
				Assert.True(sale.AddByID(good, 2, 2, lot));
				Assert.True(sale.Save());
				// Rows ordered by ID come back as L1 first, then L2.
				return db.ExecuteDataset("SELECT Qtty FROM store WHERE GoodID = ? ORDER BY ID", good).Tables[0].Rows.Cast<System.Data.DataRow>().Select(r => Convert.ToDouble(r[0])).ToArray();
			}
		}

		[Fact]
		public void ALineOfANamedLotTakesOnlyThatLotsStock() {
			// Only L2 is drawn on: 6 - 2 = 4, and L1 keeps its 4.
			Assert.Equal(new[] { 4.0, 4.0 }, SellFromTwoLots("L2"));
		}

		[Fact]
		public void ALineOfNoLotTakesOneStoreRowOfTheGood() {
			// With no lot the 2 come from the first store row, L1: 4 - 2 = 2, while L2 keeps 6.
			Assert.Equal(new[] { 2.0, 6.0 }, SellFromTwoLots(""));
		}

		[Fact]
		public void NewPartnersAndGoodsAreAddedEditedAndFound() {
			WarehousePro wh = NewGood("Cocoa " + Guid.NewGuid().ToString("N").Substring(0, 8), 1, 2);
			TGood good = wh.goods.Good;
			good.Name = good.Name + " dark";
			wh.goods.Good = good;
			Assert.True(wh.goods.Edit());
			// Finding the good by its ID after Edit reloads it, so the name below is compared with
			// the stored one.
			Assert.Equal(Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind, wh.goods.Find(good.ID));
			Assert.Equal(good.Name, wh.goods.Good.Name);

			string company = "Buyer " + Guid.NewGuid().ToString("N").Substring(0, 8);
			wh.partners.Partner = new TPartner { Company = company, DisplayCompany = company, TaxNo = "BG999" };
			Assert.True(wh.partners.Add(false));
			int id = wh.partners.Partner.ID;
			// Switching to partner 1 and back makes Find(id) load the new partner rather than keep
			// the one just added.
			wh.partners.Find(1);
			wh.partners.Find(id);
			Assert.Equal((company, "BG999"), (wh.partners.Partner.Company, wh.partners.Partner.TaxNo));
		}

		[Fact]
		public void AnOperationWithNoPartnerOrLocationIsNotSaved() {
			WarehousePro wh = NewGood("Salt " + Guid.NewGuid().ToString("N").Substring(0, 8), 1, 2);
			var sale = new SaleOperation(wh);
			// Init is not called, so the line has no partner or location; the result of AddByID is
			// not checked.
			sale.AddByID(wh.goods.Good.ID, 1);
			Assert.False(sale.Save());
			// InvalidData names the column that stopped the save.
			Assert.Equal("ObjectID", sale.InvalidData.Value.ColumnName);
			using (Database db = Warehouse.Open())
				Assert.Equal(0, Convert.ToInt32(db.ExecuteScalar("SELECT COUNT(*) FROM operations WHERE GoodID = ?", wh.goods.Good.ID)));
		}
	}
}
