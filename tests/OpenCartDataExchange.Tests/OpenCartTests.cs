using System;
using System.Linq;
using Telbebex.Data;
using Xunit;

namespace OpenCartDataExchange.Tests {
	/// <summary>The OpenCart server against the bridge stand-in: goods of a group of their own, with lots in stock.</summary>
	public class OpenCartTests {
		/// <summary>
		/// Each ID is read back with MAX(ID) right after its insert. Test parallelization is off,
		/// so no other test can insert in between.
		/// </summary>
		private readonly int group, apple, pear;

		public OpenCartTests() {
			using (Database db = Warehouse.Open()) {
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('oc', 'Shop')");
				group = Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM goodsgroups"));
				apple = Good(db, "Apple");
				pear = Good(db, "Pear");
				int first = Lot(db, "L1", "S1"), second = Lot(db, "L2", "S2");
				// Apple has two rows in the first lot, 3 + 2 = 5, and 4 in the second, 9 in all.
				// Pear has 1 in the second lot.
				Stock(db, apple, first, 3);
				Stock(db, apple, first, 2);
				Stock(db, apple, second, 4);
				Stock(db, pear, second, 1);
			}
			// The 99 lets the tests see that a run overwrites product stock with the warehouse
			// totals.
			Warehouse.Shop("DELETE FROM oc_language", "DELETE FROM oc_product", "DELETE FROM `oc_option`", "DELETE FROM oc_option_description", "DELETE FROM oc_option_value",
				"DELETE FROM oc_option_value_description", "DELETE FROM oc_product_option", "DELETE FROM oc_product_option_value",
				"INSERT INTO oc_language (language_id, name, code) VALUES (1, 'English', 'en-gb'), (2, 'Bulgarian', 'bg-bg')",
				$"INSERT INTO oc_product (product_id, quantity) VALUES ({apple}, 99), ({pear}, 99)");
		}

		[Fact]
		public void LotAndSerialNumberGoToTheShopAsOneOptionWithTheStockOfEachValue() {
			// Lot and serial are joined into one option. The group list is written with commas
			// around the ID.
			Warehouse.Run(("GoodsGroupsIDList", $",{group},"), ("StringOption1", "3.0.3.8"), ("Option1", "Lot"), ("Option2", "Serial"));
			Assert.Equal(new[] { "111 select", }, Warehouse.ShopRows("SELECT option_id, type FROM `oc_option`"));
			Assert.Equal(new[] { "1 Lot-Serial", "2 Lot-Serial" }, Warehouse.ShopRows("SELECT language_id, name FROM oc_option_description WHERE option_id = 111 ORDER BY language_id"));
			// Values are read in language 2 to show they are written for every language. Stock is
			// summed per lot-serial pair: apple L1-S1 is 3 + 2 = 5.
			Assert.Equal(new[] { $"{apple} L1-S1 5", $"{apple} L2-S2 4", $"{pear} L2-S2 1" }, Warehouse.ShopRows("SELECT v.product_id, d.name, v.quantity FROM oc_product_option_value v " +
				"JOIN oc_option_value_description d ON d.option_value_id = v.option_value_id AND d.language_id = 2 JOIN oc_product_option o ON o.product_option_id = v.product_option_id " +
				"WHERE o.product_id = v.product_id AND o.option_id = 111 AND o.value = 'Lot-SerialNo' ORDER BY v.product_id, d.name"));
			// The 99 is replaced by each good's whole stock.
			Assert.Equal(new[] { $"{apple} 9", $"{pear} 1" }, Warehouse.ShopRows("SELECT product_id, quantity FROM oc_product ORDER BY product_id"));
		}

		[Fact]
		public void IndependentOptionsAreOneShopOptionEachAndTheProductKeepsItsWholeStock() {
			// With BoolOption0 set, lot and serial become separate options, 111 and 1111.
			Warehouse.Run(("GoodsGroupsIDList", $",{group},"), ("StringOption1", "3.0.3.8"), ("Option1", "Lot"), ("Option2", "Serial"), ("BoolOption0", "True"));
			Assert.Equal(new[] { "111 Lot", "1111 Serial" }, Warehouse.ShopRows("SELECT option_id, name FROM oc_option_description WHERE language_id = 1 ORDER BY option_id"));
			// Each option splits apple's whole stock of 9 its own way: 5 + 4 by lot and 5 + 4 by
			// serial.
			Assert.Equal(new[] { "111 L1 5", "111 L2 4", "1111 S1 5", "1111 S2 4" }, Warehouse.ShopRows("SELECT v.option_id, d.name, v.quantity FROM oc_product_option_value v " +
				$"JOIN oc_option_value_description d ON d.option_value_id = v.option_value_id AND d.language_id = 1 WHERE v.product_id = {apple} ORDER BY v.option_id, d.name"));
			Assert.Equal(new[] { $"{apple} 9", $"{pear} 1" }, Warehouse.ShopRows("SELECT product_id, quantity FROM oc_product ORDER BY product_id"));
		}

		[Fact]
		public void AnUpdateOnlyOrNewProductsRunKeepsTheShopsRowsAndSetsTheirStock() {
			(string, string)[] settings = { ("GoodsGroupsIDList", $",{group},"), ("Option1", "Lot") };
			Warehouse.Run(settings);
			// The IDs and option values from the first run, to compare after the later runs.
			string[] before = Warehouse.ShopRows($"SELECT product_option_value_id, option_value FROM oc_product_option_value v JOIN oc_product_option o ON o.product_option_id = v.product_option_id WHERE v.product_id = {apple} ORDER BY 1");
			using (Database db = Warehouse.Open())
				db.ExecuteNonQuery("UPDATE store SET Qtty = 7 WHERE GoodID = ? AND Qtty = 4", apple);
			Warehouse.Run(settings.Concat(new[] { ("BoolOption1", "True") }).ToArray());
			// The BoolOption1 run reuses the existing option value rows instead of adding new
			// ones.
			Assert.Equal(before, Warehouse.ShopRows($"SELECT product_option_value_id, option_value FROM oc_product_option_value v JOIN oc_product_option o ON o.product_option_id = v.product_option_id WHERE v.product_id = {apple} ORDER BY 1"));
			Assert.Equal(new[] { "L1 5", "L2 7" }, Warehouse.ShopRows($"SELECT d.name, v.quantity FROM oc_product_option_value v JOIN oc_option_value_description d ON d.option_value_id = v.option_value_id AND d.language_id = 1 WHERE v.product_id = {apple} ORDER BY d.name"));
			// The stock is refreshed: L2 is now 7, so apple totals 5 + 7 = 12.
			Assert.Equal(new[] { $"{apple} 12", $"{pear} 1" }, Warehouse.ShopRows("SELECT product_id, quantity FROM oc_product ORDER BY product_id"));
			Warehouse.Run(settings.Concat(new[] { ("BoolOption2", "True") }).ToArray());
			// The BoolOption2 run leaves the values as the previous run set them.
			Assert.Equal(new[] { "L1 5", "L2 7" }, Warehouse.ShopRows($"SELECT d.name, v.quantity FROM oc_product_option_value v JOIN oc_option_value_description d ON d.option_value_id = v.option_value_id AND d.language_id = 1 WHERE v.product_id = {apple} ORDER BY d.name"));
		}

		private int Good(Database db, string name) {
			// The name doubles as the code, and every good goes into this test's group.
			db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Measure1, TaxGroup, GroupID) VALUES (?, ?, 'pcs', 1, ?)", name, name, group);
			return Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM goods"));
		}

		private static int Lot(Database db, string lot, string serial) {
			db.ExecuteNonQuery("INSERT INTO lots (Lot, SerialNo, Location) VALUES (?, ?, '')", lot, serial);
			return Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM lots"));
		}

		/// <summary>
		/// Each call adds a separate row, so two calls for the same good and lot add up in the
		/// shop.
		/// </summary>
		private static void Stock(Database db, int good, int lot, double qtty) =>
			db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, ?, ?)", good, lot, qtty);
	}
}
