/*
 * Drives the WooCommerce server through Warehouse.Run against a new site on the test shop service
 * for each test. It checks both sides: the shop through Shop.Call, and the warehouse database
 * through SQL read back as text. The tests share one database, so every name and SKU carries a
 * random tag and each query filters on it. Exports, the catalogue import and the order import are
 * each chosen by settings alone, and a second run shows what a repeat exchange updates.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;

namespace WooCommerce.Tests {
	/// <summary>The WooCommerce server against the site stand-in of .ci/services (sites in /tmp/warehouse-woocommerce).</summary>
	public class WooCommerceTests {
		/// <summary>
		/// Holds the settings of a one-time export from the warehouse to the shop for object 1,
		/// with the import turned off.
		/// </summary>
		private static readonly (string, string)[] Export = { ("OptionList2", "Telbebex => WooCommerce;"), ("StartTypeSendData", "Once"), ("StartTypeGetData", "Disabled"), ("ObjectsGroupsIDList", ",1,") };

		private static string Tag() => Guid.NewGuid().ToString("N").Substring(0, 8);

		/// <summary>
		/// Joins each cell of a row with spaces and the rows with '; ', writing numbers in
		/// invariant form; two rows of IDs 5 and 6 give "5; 6", and no rows give an empty string.
		/// </summary>
		private static string Rows(string sql, params object[] parameters) {
			using (var db = Warehouse.Open())
				return string.Join("; ", db.ExecuteDataset(sql, parameters).Tables[0].Rows.Cast<DataRow>()
					.Select(r => string.Join(" ", r.ItemArray.Select(v => Convert.ToString(v, CultureInfo.InvariantCulture)))));
		}

		[Fact]
		public void GroupsAndGoodsBecomeCategoriesAndProductsWhosePricesAndStockFollow() {
			var shop = new Shop();
			string tag = Tag();
			// The shop already has a category of the group's name and a product of the good's SKU: they are taken, not doubled.
			int drinks = (int)shop.Call("POST", "products/categories", new { name = "Drinks " + tag })["id"];
			int water = (int)shop.Call("POST", "products", new { name = "Water", sku = "W" + tag })["id"];
			string groups;
			using (var db = Warehouse.Open()) {
				// WCAAAA extends the code WCA by one level, which makes Juices a child of Drinks
				// in the shop.
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('WCA', ?), ('WCAAAA', ?)", "Drinks " + tag, "Juices " + tag);
				// Turns the IDs of the two tagged groups into a list such as ",5,6,".
				groups = "," + Rows("SELECT ID FROM goodsgroups WHERE Name LIKE ?", "%" + tag).Replace("; ", ",") + ",";
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, Measure1, PriceOut1, TaxGroup, GroupID) SELECT ?, 'Water', 'Water', 'pcs', 2.5, 1, ID FROM goodsgroups WHERE Code = 'WCA'", "W" + tag);
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, Measure1, PriceOut1, TaxGroup, GroupID) SELECT ?, 'Apple juice', 'Apple juice', 'pcs', 3.2, 1, ID FROM goodsgroups WHERE Code = 'WCAAAA'", "A" + tag);
				db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) SELECT 1, ID, 1, CASE Name WHEN 'Water' THEN 5 ELSE 7 END FROM goods WHERE Code IN (?, ?)", "W" + tag, "A" + tag);
			}
			var settings = Export.Concat(new[] { ("GoodsGroupsIDList", groups), ("DocumentTypesList", "Categories;Products;ProductPrice;ProductQuantity;") }).ToArray();

			Warehouse.Run(shop, settings);
			JArray categories = (JArray)shop.Call("GET", "products/categories?per_page=100");
			// Drinks keeps its id with no parent, and Juices is new, with Drinks as its parent.
			Assert.Equal(new[] { $"{drinks} Drinks {tag} 0", $"{drinks + 2} Juices {tag} {drinks}" }, categories.Select(c => $"{c["id"]} {c["name"]} {c["parent"]}"));
			JArray products = (JArray)shop.Call("GET", "products?per_page=100");
			// The existing Water product is matched by SKU, and this first run leaves its price,
			// stock and categories empty, which TrimEnd drops; Apple juice is created with price
			// 3.2, stock 7 and the Juices category.
			Assert.Equal(new[] { $"W{tag} Water", $"A{tag} Apple juice 3.2 7 {drinks + 2}" },
				products.Select(p => $"{p["sku"]} {p["name"]} {p["regular_price"]} {p["stock_quantity"]} {string.Join(",", p["categories"].Select(c => c["id"]))}".TrimEnd()));

			using (var db = Warehouse.Open()) {
				db.ExecuteNonQuery("UPDATE store SET Qtty = 3 WHERE GoodID = (SELECT ID FROM goods WHERE Code = ?)", "A" + tag);
				db.ExecuteNonQuery("UPDATE goods SET PriceOut1 = 2.75 WHERE Code = ?", "W" + tag);
			}
			Warehouse.Run(shop, settings);
			products = (JArray)shop.Call("GET", "products?per_page=100");
			// The second run keeps Water's id and sets its new price 2.75 and its stock of 5, and
			// Apple juice's stock follows the store down to 3.
			Assert.Equal(new[] { $"{water} W{tag} 2.75 5", $"A{tag} 3.2 3" }, products.Select(p => $"{((int)p["id"] == water ? water + " " : "")}{p["sku"]} {p["regular_price"]} {p["stock_quantity"]}"));
		}

		[Fact]
		public void TheShopsCatalogueComesInWithItsStockAndItsVariationsTakeTheWarehouseStock() {
			var shop = new Shop();
			string tag = Tag();
			int tea = (int)shop.Call("POST", "products/categories", new { name = "Tea " + tag })["id"];
			int green = (int)shop.Call("POST", "products/categories", new { name = "Green " + tag, parent = tea })["id"];
			// 25 products fill the first page of 25, so the mug with variations is on the second.
			for (int i = 0; i < 25; i++)
				shop.Call("POST", "products", new { name = "Sencha " + i, sku = $"S{tag}-{i}", regular_price = "4", categories = new[] { new { id = green } } });
			int mug = (int)shop.Call("POST", "products", new { name = "Mug", type = "variable", sku = "M" + tag, categories = new[] { new { id = tea } } })["id"];
			foreach (var (colour, stock) in new[] { ("Red", 2), ("Blue", 0) })
				shop.Call("POST", $"products/{mug}/variations", new { sku = $"M{tag}-{colour}", regular_price = "9.5", manage_stock = true, stock_quantity = stock, attributes = new[] { new { option = colour } } });
			// With YZZ taken, the next free three-letter code is ZAA, and Green, a child, gets ZAA
			// followed by AAA.
			using (var db = Warehouse.Open()) db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('YZZ', 'Last')");

			Warehouse.Run(shop, ("OptionList2", "WooCommerce => Telbebex;"), ("StartTypeSendData", "Once"), ("StartTypeGetData", "Disabled"), ("ServerName", "Shop makeorder"));
			// New groups take the next free codes of their level, after YZZ.
			Assert.Equal($"ZAA Tea {tag}; ZAAAAA Green {tag}", Rows("SELECT Code, Name FROM goodsgroups WHERE Name LIKE ? ORDER BY Code", "%" + tag));
			// Each variation becomes a good coded by its SKU, named by the product and its option,
			// and placed in the group of the product's category; Sencha 24 from the first page and
			// the mug from the second show that both pages were read.
			Assert.Equal($"M{tag}-Blue Mug Blue ZAA; M{tag}-Red Mug Red ZAA; S{tag}-24 Sencha 24 ZAAAAA", Rows("SELECT g.Code, g.Name, gg.Code FROM goods g " +
				"JOIN goodsgroups gg ON gg.ID = g.GroupID WHERE g.Code IN (?, ?, ?) ORDER BY g.Name", $"M{tag}-Red", $"M{tag}-Blue", $"S{tag}-24"));
			// The shop's stock comes in as an order of the warehouse.
			Assert.Equal("Mug Red 2 9.5", Rows("SELECT g.Name, o.Qtty, o.PriceOut FROM operations o JOIN goods g ON g.ID = o.GoodID WHERE o.OperType = 19 AND o.Note = 'WooCommerce Stock Import' AND g.Code LIKE ?", $"M{tag}%"));

			string groups = "," + Rows("SELECT ID FROM goodsgroups WHERE Name LIKE ?", "%" + tag).Replace("; ", ",") + ",";
			using (var db = Warehouse.Open()) db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) SELECT 1, ID, 1, 6 FROM goods WHERE Code = ?", $"M{tag}-Blue");
			Warehouse.Run(shop, Export.Concat(new[] { ("GoodsGroupsIDList", groups), ("DocumentTypesList", "ProductQuantity;") }).ToArray());
			// The export sets each variation's stock from the warehouse: Blue gets the 6 just
			// stored and Red drops to 0.
			Assert.Equal(new[] { "Red 0", "Blue 6" }, shop.Call("GET", $"products/{mug}/variations").Select(v => $"{v["attributes"][0]["option"]} {v["stock_quantity"]}"));
		}

		[Fact]
		public void PendingOrdersBecomeSalesWithTheirDiscountsAndShippingAndAreCompleted() {
			var shop = new Shop();
			string tag = Tag(), email = tag + "@example.com";
			int coffee = (int)shop.Call("POST", "products", new { name = "Coffee", sku = "K" + tag, regular_price = "6" })["id"];
			int cup = (int)shop.Call("POST", "products", new { name = "Cup " + tag, sku = "U" + tag, regular_price = "2.5" })["id"];
			// Only Coffee exists in the warehouse; the Cup good is made by the import, as its
			// tagged name in the sale shows.
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Measure1, TaxGroup, GroupID) VALUES (?, 'Coffee', 'pcs', 1, 1)", "K" + tag);
			var billing = new { first_name = "Ann", last_name = "Lee", company = "", address_1 = "1 Main St", address_2 = "", city = "Sofia", state = "", postcode = "1000", email, phone = "0888" };
			// Cup's line price of 2.25 comes after a 10 percent discount; the sale keeps the
			// original 2.5 with a discount of 10.
			var discount = new { key = "_discount", value = new { Details = new[] { new { DiscountType = "percent", DiscountValue = "10" } }, OriginalPrice = 2.5 } };
			var order = shop.Call("POST", "orders", new { billing, shipping_lines = new[] { new { total = "4.50" } }, line_items = new object[] {
				new { product_id = coffee, quantity = 2 }, new { product_id = cup, quantity = 1, price = 2.25, meta_data = new[] { discount } } } });
			// This order is already completed, and the import leaves it out, as checked below.
			var done = shop.Call("POST", "orders", new { billing, status = "completed", line_items = new[] { new { product_id = coffee, quantity = 9 } } });
			string location = Rows("SELECT Name FROM objects WHERE ID = 1");

			Warehouse.Run(shop, ("StartTypeGetData", "Once"), ("StartTypeSendData", "Disabled"), ("OptionList", "Pending;"), ("DocumentType", "Sale"),
				("ServerObject", location), ("BoolOption4", "True"));
			// The rows come in order: the two items, then shipping as one unit of 4.5, each
			// charged to a partner named from the billing first and last names.
			Assert.Equal($"Coffee 2 6 0 Ann Lee; Cup {tag} 1 2.5 10 Ann Lee; shipping 1 4.5 0 Ann Lee", Rows("SELECT g.Name, o.Qtty, o.PriceOut, o.Discount, p.Company " +
				"FROM operations o JOIN goods g ON g.ID = o.GoodID JOIN partners p ON p.ID = o.PartnerID WHERE o.OperType = 2 AND o.Note = ? ORDER BY o.ID", "WooCommerce Order #" + order["number"]));
			Assert.Equal("WooCommerce", Rows("SELECT pg.Name FROM partners p JOIN partnersgroups pg ON pg.ID = p.GroupID WHERE p.eMail = ?", email));
			Assert.Equal("", Rows("SELECT ID FROM operations WHERE Note = ?", "WooCommerce Order #" + done["number"]));
			// After the import, the pending order is marked completed in the shop.
			Assert.Equal("completed", (string)shop.Call("GET", "orders/" + order["id"])["status"]);
		}
	}
}
