using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Threading;
using Newtonsoft.Json.Linq;
using Telbebex.Data;
using TelbebexUtilityCenter;
using Xunit;

namespace ImportExportCloudCart.Tests {
	/// <summary>The CloudCart server against shops of the stand-in on 127.0.0.1:8093 (.ci/services).</summary>
	public class CloudCartTests {
		/// <summary>
		/// xUnit makes a new instance for each test, so every test gets its own suffix for names
		/// and codes.
		/// </summary>
		private readonly string id = Guid.NewGuid().ToString("N").Substring(0, 8);
		/// <summary>
		/// The six-digit number is the shop's order code, which becomes the order's Acct.
		/// </summary>
		private readonly string number = new Random().Next(100000, 999999).ToString();
		/// <summary>
		/// Each test disables one direction so that only the exchange it checks runs.
		/// </summary>
		private static readonly (string, string) NoExport = ("StartTypeSendData", "Disabled"), NoImport = ("StartTypeGetData", "Disabled");

		private static DeviceServer Run(params (string, string)[] settings) {
			DeviceServer server = Warehouse.Start(settings);
			// An OnStart run stops the server when it finishes; Await fails the test if it is
			// still running after 30 seconds.
			Assert.True(Warehouse.Await(() => !server.Started));
			return server;
		}

		/// <summary>
		/// Fields are joined with spaces and rows with "; ", so one string compares a whole result.
		/// </summary>
		private static string Rows(Database db, string sql, params object[] values) =>
			string.Join("; ", db.ExecuteDataset(sql, values).Tables[0].Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray)));

		/// <summary>
		/// Seconds since the Unix epoch in UTC, the form of an order's Date in the shop.
		/// </summary>
		private static double Unix(DateTime time) => (time.ToUniversalTime() - new DateTime(1970, 1, 1)).TotalSeconds;

		[Fact]
		public void GoodsOfTheChosenGroupsGoToTheShopWithTheirStockPricesAndGroupPath() {
			int juice, tea;
			using (Database db = Warehouse.Open()) {
				Warehouse.Insert(db, "goodsgroups", "Code, Name", "Q01", "Drinks " + id);
				// The code Q01Q01 nests Juice under Q01, Drinks, which gives the path
				// "Drinks/Juice" below.
				int juices = Warehouse.Insert(db, "goodsgroups", "Code, Name", "Q01Q01", "Juice " + id);
				int teas = Warehouse.Insert(db, "goodsgroups", "Code, Name", "Q02", "Children's tea " + id);
				int other = Warehouse.Insert(db, "goodsgroups", "Code, Name", "Q03", "Other " + id);
				juice = Warehouse.Insert(db, "goods", "Code, Name2, GroupID, PriceOut1", "J" + id, "Apple juice", juices, 10);
				tea = Warehouse.Insert(db, "goods", "Code, Name2, GroupID, PriceOut1", "T" + id, "Green tea", teas, 5);
				// Salt lies in the group Other, which the list does not name, so it must not reach
				// the shop.
				Warehouse.Insert(db, "goods", "Code, Name2, GroupID", "O" + id, "Salt", other);
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, Qtty) VALUES (1, ?, 4), (1, ?, 2.5)", juice, tea);
			}
			Run(Warehouse.Shop("goods" + id, new { products = new object[0] })
				.Concat(new[] { ("StartTypeSendData", "OnStart"), NoImport, ("BoolOption1", "True"), ("GoodsGroupList", $"Juice {id};Children's tea {id};") }).ToArray());
			// Prices are sent with VAT (the warehouse's are without it).
			Assert.Equal(new[] { $"{juice} Apple juice 12 4 Drinks {id}/Juice {id}", $"{tea} Green tea 6 2.5 Children's tea {id}" },
				Warehouse.Products("goods" + id).Select(p => string.Join(" ", p["ID"], p["Name"], p["PriceOut1"], p["Qtty"], p["GoodGroupPath"])));
		}

		[Fact]
		public void TheStockOfTheChosenLocationGroupsReachesTheShopsProducts() {
			int good;
			using (Database db = Warehouse.Open()) {
				int shops = Warehouse.Insert(db, "objectsgroups", "Code, Name", "S" + id, "Shops " + id);
				// The new location belongs to the group named in ObjectsGroupsList; location 1
				// does not.
				int shop = Warehouse.Insert(db, "objects", "Name, GroupID", "Shop " + id, shops);
				good = Warehouse.Insert(db, "goods", "Code, Name2, GroupID, PriceOut1, PriceOut2", "S" + id, "Soap", 1, 10, 5);
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, Qtty) VALUES (?, ?, 3), (1, ?, 7)", shop, good, good);
			}
			// The product already carries the good's ID with a quantity of 0, so the export
			// updates it in place.
			Run(Warehouse.Shop("stock" + id, new { products = new[] { new { CloudCartID = 1, ID = good.ToString(), Qtty = "0" } } })
				.Concat(new[] { ("StartTypeSendData", "OnStart"), NoImport, ("BoolOption2", "True"), ("ObjectsGroupsList", $"Shops {id};"), ("MIPrice1", "PriceOut1"), ("MIPrice", "PriceOut2") }).ToArray());
			JToken product = Warehouse.Products("stock" + id).Single();
			// Only the 3 at the chosen location counts, not the 7 at location 1. MIPrice1 maps
			// PriceOut1 10 to Price 12, and MIPrice maps PriceOut2 5 to DiscountPrice 6.
			Assert.Equal("3 12 6", string.Join(" ", product["Qtty"], product["Price"], product["DiscountPrice"]));
		}

		[Fact]
		public void ShopProductsBecomeGoodsInTheirGroupsWithTheirStockAndTheShopLearnsTheirIDs() {
			int known;
			using (Database db = Warehouse.Open())
				known = Warehouse.Insert(db, "goods", "Code, Name, BarCode1, GroupID", "K" + id, "Known", "B" + id, 1);
			Run(Warehouse.Shop("products" + id, new { products = new object[] {
				new { CloudCartID = 1, BarCode1 = "B" + id, Name = "Known" },
				new { CloudCartID = 2, BarCode1 = "N" + id, Code = "N" + id, Name = "Bread", Catalog3 = "Food|Bread", GoodGroupPath = $"Food {id}/Bread {id}", Qtty = "3", PriceOut2 = 2.4 } } })
				.Concat(new[] { NoExport, ("StartTypeGetData", "OnStart"), ("BoolOption0", "True"), ("BoolOption6", "True") }).ToArray());
			using (Database db = Warehouse.Open()) {
				Assert.Equal(1, Convert.ToInt32(db.ExecuteScalar("SELECT COUNT(*) FROM goods WHERE BarCode1 = ?", "B" + id)));
				// The new good lies in the group Bread under Food, and its quantity is delivered to the first location.
				Assert.Equal($"Bread Food Bread 2.4 Food {id} Bread {id} 3", Rows(db, "SELECT g.Name, g.Catalog1, g.Catalog2, g.PriceOut2, p.Name, gg.Name, s.Qtty " +
					"FROM goods g JOIN goodsgroups gg ON gg.ID = g.GroupID JOIN goodsgroups p ON p.Code = LEFT(gg.Code, 3) JOIN store s ON s.GoodID = g.ID AND s.ObjectID = 1 WHERE g.Code = ?", "N" + id));
				string bread = db.ExecuteScalar("SELECT ID FROM goods WHERE Code = ?", "N" + id).ToString();
				// After the import the shop's products hold the IDs of the matched good and of the
				// good created for them.
				Assert.Equal(new[] { known.ToString(), bread }, Warehouse.Products("products" + id).Select(p => (string)p["ID"]));
			}
		}

		[Fact]
		public void BySkuAProductFindsTheGoodOfItsBarcode2AndOneWithoutSkuBecomesANewGood() {
			int known;
			using (Database db = Warehouse.Open())
				known = Warehouse.Insert(db, "goods", "Code, Name, BarCode2, GroupID", "K" + id, "Known", "S" + id, 1);
			// With compare_by SKU a product is matched on BarCode2; the second product has no SKU
			// and is created from its Code.
			Run(Warehouse.Shop("sku" + id, new { compare_by = "SKU", products = new object[] {
				new { CloudCartID = 1, BarCode2 = "S" + id, Name = "Known" }, new { CloudCartID = 2, Code = "U" + id, Name = "Unlabelled", GoodGroupPath = "Loose " + id } } })
				.Concat(new[] { NoExport, ("StartTypeGetData", "OnStart"), ("BoolOption0", "True") }).ToArray());
			using (Database db = Warehouse.Open()) {
				Assert.Equal(1, Convert.ToInt32(db.ExecuteScalar("SELECT COUNT(*) FROM goods WHERE BarCode2 = ?", "S" + id)));
				string created = db.ExecuteScalar("SELECT ID FROM goods WHERE Code = ?", "U" + id).ToString();
				Assert.Equal(new[] { known.ToString(), created }, Warehouse.Products("sku" + id).Select(p => (string)p["ID"]));
			}
		}

		[Fact]
		public void ValidShopOrdersOfTheChosenStatusesBecomeOrdersOfTheirCustomers() {
			int oil;
			using (Database db = Warehouse.Open())
				oil = Warehouse.Insert(db, "goods", "Code, Name, GroupID", "O" + id, "Olive oil", 1);
			// Each order has two lines: product 1, which is linked to the oil, and product 2,
			// which has no warehouse ID.
			object Order(string code, string status, bool valid) => new { DocumentNumber = 501, DocumentUniqueCode = code, PartnerID = "C" + id, Date = Unix(DateTime.Now),
				IsValid = valid, OrderStatus = status, Customer = new { Name = "Ivan " + id, Email = $"ivan{id}@example.com" }, Billing_address = new { city = "Sofia", steet = "Vitosha 1" },
				OperationItems = new object[] { new { ProductID = 1, Qtty = 2, PriceOut = 9, DiscountApplied = "3" }, new { ProductID = 2, Qtty = 1, PriceOut = 4.5, DiscountApplied = "0" } } };
			Run(Warehouse.Shop("orders" + id, new { products = new object[] { new { CloudCartID = 1, ID = oil.ToString() }, new { CloudCartID = 2 } },
				orders = new[] { Order(number, "Paid", true), Order(number + "1", "Cancelled", true), Order(number + "2", "Paid", false) } })
				.Concat(new[] { NoExport, ("StartTypeGetData", "OnStart"), ("BoolOption5", "True"), ("DocumentType", "Order"), ("OptionList1", "Платена;Изпратена;") }).ToArray());
			using (Database db = Warehouse.Open()) {
				// The paid price without VAT, as the shop's price less its discount in percent; an unknown product becomes a good of its code.
				string note = $"501 Платена, Номер онлайн поръчка: {number} Ivan {id} Vitosha 1";
				// Prices arrive without VAT: 9 becomes 7.5 and 4.5 becomes 3.75. Product 2 becomes
				// a good named after its CloudCart ID, and both lines share the same note.
				Assert.Equal($"{number} Olive oil 2 7.5 28.57 {note}; {number} CloudCart стока(2) 1 3.75 0 {note}", Rows(db, "SELECT o.Acct, g.Name, o.Qtty, ROUND(o.PriceOut, 2), " +
					"ROUND(o.Discount, 2), o.SrcDocID, o.Note, p.Company, p.Address FROM operations o JOIN goods g ON g.ID = o.GoodID JOIN partners p ON p.ID = o.PartnerID " +
					"WHERE o.OperType = 19 AND o.Acct IN (?, ?, ?) AND p.eMail = ? ORDER BY o.ID", number, number + "1", number + "2", $"ivan{id}@example.com"));
			}
		}

		[Fact]
		public void HourlyAndScheduledRunsComeAtTheTimesTheGridShowsWhileTheServerKeepsRunning() {
			while (DateTime.Now.Second >= 55) Thread.Sleep(200);
			DateTime now = DateTime.Now, next = now.Date.AddHours(now.Hour).AddMinutes(now.Minute + 1);
			int good;
			using (Database db = Warehouse.Open())
				good = Warehouse.Insert(db, "goods", "Code, Name2, GroupID", "H" + id, "Honey", Warehouse.Insert(db, "goodsgroups", "Code, Name", "R02", "Hourly " + id));
			string Time(DateTime t) => t.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture);
			// This order has no partner code, and its only line names the good directly by GoodID.
			DeviceServer server = Warehouse.Start(Warehouse.Shop("times" + id, new { products = new object[0], orders = new[] { new { DocumentNumber = 1, DocumentUniqueCode = number, PartnerID = "",
				Date = Unix(now), IsValid = true, OrderStatus = "Paid", OperationItems = new[] { new { GoodID = good.ToString(), Qtty = 1, PriceOut = 1.2, DiscountApplied = "0" } } } } })
				.Concat(new[] { ("StartTypeSendData", "Hourly"), ("OnlyTimeToSendData", Time(now)), ("TimeToSendData", Time(now.AddHours(-2))), ("BoolOption1", "True"), ("GoodsGroupList", "Hourly " + id),
					("StartTypeGetData", "Scheduled"), ("TimeToGetData", Time(next)), ("BoolOption5", "True"), ("DocumentType", "Order"), ("OptionList1", "Платена;") }).ToArray());
			using (Database db = Warehouse.Open()) {
				Func<bool> ordered = () => db.ExecuteScalar("SELECT GoodID FROM operations WHERE OperType = 19 AND Acct = ?", number) != null;
				// The export must land within 10 seconds, while the scheduled import has not yet
				// made the order.
				Assert.True(Warehouse.Await(() => Warehouse.Products("times" + id).Count == 1, 10));
				Assert.False(ordered());
				// Seventy seconds covers the wait until next plus the run; the check below
				// confirms it did not come early.
				Assert.True(Warehouse.Await(ordered, 70));
				Assert.True(DateTime.Now >= next);
			}
			// Hourly and scheduled runs leave the server running, so the test stops it itself.
			Assert.True(server.Started);
			ServerHost.Stop(server);
		}

		[Fact]
		public void MoreGoodsThanABatchGoOutInBatchesOfOneUpload() {
			using (Database db = Warehouse.Open()) {
				int group = Warehouse.Insert(db, "goodsgroups", "Code, Name", "R01", "Bulk " + id);
				// 301 goods in one group, more than one batch of the upload.
				for (int i = 0; i < 301; i++)
					db.ExecuteNonQuery("INSERT INTO goods (Code, Name2, GroupID) VALUES (?, ?, ?)", $"{id}-{i}", "Bulk good " + i, group);
			}
			Run(Warehouse.Shop("bulk" + id, new { products = new object[0] })
				.Concat(new[] { ("StartTypeSendData", "OnStart"), NoImport, ("BoolOption1", "True"), ("GoodsGroupList", "Bulk " + id) }).ToArray());
			// Counting distinct codes checks that every good arrived even though they were sent in
			// several batches.
			Assert.Equal(301, Warehouse.Products("bulk" + id).Select(p => (string)p["Code"]).Distinct().Count());
		}
	}
}
