/*
 * Tests the SummerCart exchange against shop folders made by Warehouse.NewShop. One test checks
 * the catalogue sent as feed.xml, with categories, stock variants and escaped names. The other
 * checks orders read from the shop's orders folder: they become sales of a single customer, and
 * each imported order gets a status file. Each test makes its own shop and uses Guid-based codes,
 * so the data of different tests does not clash in the shared database. Settings fills in the
 * connection settings both tests use, including the name of location 1 read from the database.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using TelbebexUtilityCenter;
using Xunit;

namespace SummerCart.Tests {
	/// <summary>The SummerCart server against the shop stand-in of .ci/services (shops in /tmp/warehouse-summercart).</summary>
	public class SummerCartTests {
		private const string Type = "Warehouse.SummerCartDataExchange.SummerCart";

		/// <summary>
		/// The caller's extra settings come after the four fixed ones. ServerObject is the name of
		/// location 1 as the database holds it.
		/// </summary>
		private static (string, string)[] Settings(string address, params (string, string)[] more) {
			string location;
			using (var db = Warehouse.Open()) location = (string)db.ExecuteScalar("SELECT Name FROM objects WHERE ID = 1");
			return new[] { ("HTTPAddress", address), ("UserLogin", "vendor"), ("UserPassword", "secret"), ("ServerObject", location) }.Concat(more).ToArray();
		}

		[Fact]
		public void TheCatalogueGoesToTheShopAsAFeedWithItsCategoryBranches() {
			string shop = Warehouse.NewShop(out string address), code = "C" + Guid.NewGuid().ToString("N").Substring(0, 8);
			int[] groups;
			int variant;
			using (var db = Warehouse.Open()) {
				// Each code extends its parent's code by three characters. The expected branch
				// "Food|Sweets|Bars" bears out that the server builds the tree from these codes.
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('SCA', 'Food'), ('SCAAAB', 'Sweets'), ('SCAAABAAC', 'Bars')");
				// Ordering by code puts the parent before its child, so groups[2] is Bars and
				// groups[1] is Sweets.
				groups = db.ExecuteDataset("SELECT ID FROM goodsgroups WHERE Code LIKE 'SCA%' ORDER BY Code").Tables[0].Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToArray();
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, Measure1, BarCode1, Catalog1, PriceOut1, Ratio, TaxGroup, GroupID) VALUES (?, 'Nut bar', 'Nut bar', 'pcs', '3801', 'Milka', 12.5, 0.1, 1, ?), (?, 'Nuts & seeds', 'Nuts & seeds', 'pcs', '3802', 'Milka', 3, 0.1, 1, ?)", code, groups[2], code + "N", groups[2]);
				// Only the first good gets stock: 4 in location 1.
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) SELECT 1, ID, 1, 4 FROM goods WHERE Code = ?", code);
				// The variant number is 1000000 plus the store row's id; for example, store row 15
				// gives the variant code code + "-1000015".
				variant = 1000000 + Convert.ToInt32(db.ExecuteScalar("SELECT s.ID FROM store s JOIN goods g ON g.ID = s.GoodID WHERE g.Code = ?", code));
			}

			Warehouse.Load(Type, Settings(address, ("StartTypeSendData", "OnServerStart"), ("StartTypeGetData", "Manual"), ("GoodsIDField", "Catalog1"),
				("StringOption0", "bgn"), ("GoodsGroupsIDList", "," + string.Join(",", groups) + ",")));
			string feed = Path.Combine(shop, "feed.xml");
			Assert.True(Warehouse.StartAndAwait(() => File.Exists(feed)));

			XNamespace ns = "http://schemas.summercart.com/dealer/v1";
			XElement product = XDocument.Load(feed).Descendants(ns + "Product").Single(p => (string)p.Element(ns + "ProductCode") == code);
			// Expected: price 12.5, the stock of 4 as quantity, Catalog1 as brand, and the barcode
			// as the one attribute value.
			Assert.Equal(("BGN", "12.5", "4", "Milka", "3801"), ((string)product.Element(ns + "ProductPrice").Attribute("currencycode"), (string)product.Element(ns + "ProductPrice"),
				(string)product.Element(ns + "ProductQuantity"), (string)product.Element(ns + "BrandID"), (string)product.Descendants(ns + "ProductAttributeValueText").Single()));
			// The product's category is the third level of the tree: its branch names the two above it.
			XElement category = product.Element(ns + "Category");
			Assert.Equal((groups[2].ToString(), groups[1].ToString(), "Food|Sweets|Bars"), ((string)category.Element(ns + "CategoryID"),
				(string)category.Element(ns + "CategoryParentID"), (string)category.Element(ns + "CategoryBranch").Element(ns + "EN")));
			// Its stock is its one variant, coded as the good and the variant.
			Assert.Equal(code + "-" + variant, (string)product.Descendants(ns + "ProductVariantCode").Single());
			// A name holding an ampersand stays well-formed text of the feed.
			Assert.Equal("Nuts & seeds", (string)XDocument.Load(feed).Descendants(ns + "Product").Single(p => (string)p.Element(ns + "ProductCode") == code + "N").Element(ns + "ProductName").Element(ns + "EN"));
		}

		[Fact]
		public void OrdersAfterTheLastOneBecomeSalesOfTheirCustomerAndAreMarkedInTheShop() {
			// The email comes from the tag, so the count of partners with that email below
			// concerns this test's partner only.
			string shop = Warehouse.NewShop(out string address), tag = Guid.NewGuid().ToString("N").Substring(0, 8), email = tag + "@example.com";
			int variant;
			using (var db = Warehouse.Open()) {
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Measure1, TaxGroup, GroupID) VALUES (?, 'Tea', 'pcs', 1, 1), (?, 'Mug', 'pcs', 1, 1)", "T" + tag, "M" + tag);
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) SELECT 1, ID, 1, 5 FROM goods WHERE Code = ?", "M" + tag);
				variant = 1000000 + Convert.ToInt32(db.ExecuteScalar("SELECT s.ID FROM store s JOIN goods g ON g.ID = s.GoodID WHERE g.Code = ?", "M" + tag));
			}
			Order(shop, 7000, email, Item("T" + tag, "9", "1.00"));
			// Order 7001 has the tea, the mug by its variant code, and a shipping line of 4.50.
			Order(shop, 7001, email, Item("T" + tag, "2", "3.40") + Item($"M{tag}-{variant}", "1", "5.00"),
				"<OrderTotalLines><OrderTotalLine><OrderTotalLineType>shipping</OrderTotalLineType><OrderTotalLineAmount>4.50</OrderTotalLineAmount></OrderTotalLine></OrderTotalLines>");
			Order(shop, 7002, email, Item("T" + tag, "1", "3.40"));

			Warehouse.Load(Type, Settings(address, ("StartTypeGetData", "OnServerStart"), ("StartTypeSendData", "Manual"), ("GoodsGroupsIDList", ",1,")));
			// The last order number is set to 7000 before the start, so only 7001 and 7002 are
			// imported and order 7000 gets no status file.
			GlobalData.UpdateProperty("SummercartLastOrderNumber", "7000");
			// Reaching 7002 shows that the server has handled both newer orders.
			Assert.True(Warehouse.StartAndAwait(() => GlobalData.GetApplicationProperty("SummercartLastOrderNumber", "") == "7002"));

			Assert.Equal(new[] { "5", "5" }, new[] { "7001", "7002" }.Select(id => File.ReadAllText(Path.Combine(shop, "status", id))));
			Assert.False(File.Exists(Path.Combine(shop, "status", "7000")));
			using (var db = Warehouse.Open()) {
				var lines = db.ExecuteDataset("SELECT g.Name, o.Qtty, o.PriceOut, p.Company, pg.Name FROM operations o JOIN goods g ON g.ID = o.GoodID JOIN partners p ON p.ID = o.PartnerID " +
					"JOIN partnersgroups pg ON pg.ID = p.GroupID WHERE o.OperType = 2 AND o.Note = 'Document7001;' AND p.eMail = ? ORDER BY o.ID", email).Tables[0];
				Assert.Equal(new[] { "Tea 2 3.4 Ann Lee SummerCart", "Mug 1 5 Ann Lee SummerCart", "shipping 1 4.5 Ann Lee SummerCart" },
					lines.Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray.Select(v => Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)))));
				// Both orders share one email, and they are expected to share one partner.
				Assert.Equal(1L, Convert.ToInt64(db.ExecuteScalar("SELECT COUNT(*) FROM partners WHERE eMail = ?", email)));
				Assert.Equal(1L, Convert.ToInt64(db.ExecuteScalar("SELECT COUNT(*) FROM operations o JOIN partners p ON p.ID = o.PartnerID WHERE o.Note = 'Document7002;' AND p.eMail = ?", email)));
			}
		}

		private static string Item(string code, string quantity, string price) =>
			$"<OrderItem><OrderItemProductCode>{code}</OrderItemProductCode><OrderItemQty>{quantity}</OrderItemQty><OrderItemPrice>{price}</OrderItemPrice></OrderItem>";

		private static void Order(string shop, int id, string email, string items, string totals = "") =>
			File.WriteAllText(Path.Combine(shop, "orders", id + ".xml"), $"<Order><OrderID>{id}</OrderID><OrderCustomerEmail>{email}</OrderCustomerEmail>" +
				"<OrderShippingFirstName>Ann</OrderShippingFirstName><OrderShippingLastName>Lee</OrderShippingLastName><OrderShippingCity>Sofia</OrderShippingCity>" +
				$"<OrderTotalPayAmount>15.30</OrderTotalPayAmount><OrderItems>{items}</OrderItems>{totals}</Order>");
	}
}
