using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Telbebex.Data;
using Xunit;

namespace PrestaShopDataExchange.Tests {
	/// <summary>The PrestaShop server against the web service stand-in.</summary>
	public class PrestaShopTests {
		/// <summary>
		/// Turns on sending only, for one pass.
		/// </summary>
		private static readonly (string, string)[] Export = { ("StartTypeGetData", "Disabled"), ("StartTypeSendData", "OnlyOnce") };
		/// <summary>
		/// Turns on getting only, for one pass. Orders below start in state 10 and are expected at
		/// state 2 after a run.
		/// </summary>
		private static readonly (string, string)[] Import = { ("StartTypeSendData", "Disabled"), ("StartTypeGetData", "OnlyOnce"),
			("OptionList", "Awaiting bank wire payment;"), ("OptionList1", "Payment accepted;") };

		[Fact]
		public void GoodsGoToTheShopWithTheirStockDiscountAndPicture() {
			// "added" is new to the shop, and "sold" is posted beforehand, so the export must both
			// create and update products.
			int added = Warehouse.NewID(), sold = Warehouse.NewID();
			string pictures = Path.Combine(Warehouse.Folder, "pictures" + added);
			Directory.CreateDirectory(pictures);
			// A small file named after the good's ID, in the folder the run is pointed at.
			File.WriteAllBytes(Path.Combine(pictures, added + ".jpg"), new byte[] { 0xFF, 0xD8, 1, 2 });
			using (Database db = Warehouse.Open()) {
				// Price 12.5 and 7 in stock, as read back below.
				Warehouse.Good(db, added, "A" + added, 12.5, 7);
				// A PriceOut10 of 15 reaches the shop as a specific price reduction of 0.15.
				db.ExecuteNonQuery("UPDATE goods SET PriceOut10 = 15 WHERE ID = ?", added);
				Warehouse.Good(db, sold, "S" + sold, 3, 2);
			}
			// The shop's price of 1 must be replaced by the warehouse price of 3.
			Warehouse.Call("POST", "/products", $"<product><id>{sold}</id><price>1</price><reference>S{sold}</reference><associations><categories><category><id>2</id></category></categories></associations></product>");

			Warehouse.Run(Export.Append(("GlobalExchangeFolder", pictures)).ToArray());
			XElement product = Warehouse.Call("GET", "/products/" + added).Element("product");
			// The shop name is the code with "Good " in front, and category 2 is the default.
			Assert.Equal(("A" + added, 12.5m, "Good A" + added, "2"), (product.Element("reference").Value, (decimal)product.Element("price"), product.Element("name").Element("language").Value,
				product.Element("associations").Element("categories").Element("category").Element("id").Value));
			Assert.Equal(3m, (decimal)Warehouse.Call("GET", "/products/" + sold).Element("product").Element("price"));
			Assert.Equal(new[] { 7, 2 }, new[] { added, sold }.Select(id => (int)Warehouse.Call("GET", $"/stock_availables?display=full&filter[id_product]=[{id}]").Descendants("quantity").Single()));
			Assert.Equal(0.15m, (decimal)Warehouse.Call("GET", $"/specific_prices?display=full&filter[id_product]=[{added}]").Descendants("reduction").Single());
			Assert.Equal(added + ".jpg", (string)Warehouse.Call("GET", "/images/products/" + added).Element("image").Attribute("name"));
			// The run leaves no "jpg" subfolder in the pictures folder.
			Assert.False(Directory.Exists(Path.Combine(pictures, "jpg")));
		}

		[Fact]
		public void LotsInStockBecomeCombinationsWithTheirOwnStock() {
			int id = Warehouse.NewID(), group = Warehouse.NewID();
			using (Database db = Warehouse.Open()) {
				// The good itself holds no stock; its stock is only in the two lots below.
				Warehouse.Good(db, id, "L" + id, 4, 0);
				foreach (var (lot, qtty) in new[] { ("R" + id, 3), ("B" + id, 4) }) {
					db.ExecuteNonQuery("INSERT INTO lots (Lot) VALUES (?)", lot);
					// MAX(ID) picks the lot inserted just before.
					db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, ?, (SELECT MAX(ID) FROM lots), ?)", id, qtty);
				}
			}
			// Values named after the lots already exist in the shop, so the export must attach
			// combinations to them.
			XElement values = Warehouse.Call("POST", "/product_option_values", $"<product_option_value><id_attribute_group>{group}</id_attribute_group><name><language id=\"1\">R{id}</language></name></product_option_value>" +
				$"<product_option_value><id_attribute_group>{group}</id_attribute_group><name><language id=\"1\">B{id}</language></name></product_option_value>");

			Warehouse.Run(Export.Append(("Option1", "Lot")).ToArray());
			// Maps each combination's ID to the ID of its one option value.
			var combinations = Warehouse.Call("GET", $"/combinations?display=full&filter[id_product]=[{id}]").Descendants("combination")
				.ToDictionary(c => (string)c.Element("id"), c => (string)c.Descendants("product_option_value").Single().Element("id"));
			var stock = Warehouse.Call("GET", $"/stock_availables?display=full&filter[id_product]=[{id}]").Descendants("stock_available")
				.ToDictionary(s => (string)s.Element("id_product_attribute"), s => (int)s.Element("quantity"));
			var valueIDs = values.Elements().Select(v => (string)v.Element("id")).ToArray();
			// In posted order, R then B, each value's combination must carry its lot's stock of 3
			// and 4.
			Assert.Equal(new[] { 3, 4 }, valueIDs.Select(v => stock[combinations.Single(c => c.Value == v).Key]));
		}

		[Fact]
		public void AnOrderBecomesASalePaidAsItsPaymentModuleSaysAndIsConfirmed() {
			int good = Warehouse.NewID(), customer = Warehouse.NewID(), order = Warehouse.NewID();
			using (Database db = Warehouse.Open())
				Warehouse.Good(db, good, "O" + good, 5, 10);
			// Another order of the run is of a combination; this one's line names a combination
			// the shop no longer has, and the sale takes the good itself.
			int value = Warehouse.NewID(), combination = Warehouse.NewID();
			// The first order below uses this combination. The second names combination 999999,
			// which the shop lacks, so its sale must fall back to the good.
			Warehouse.Call("POST", "/product_option_values", $"<product_option_value><id>{value}</id><name><language id=\"1\">Red</language></name></product_option_value>");
			Warehouse.Call("POST", "/combinations", $"<combination><id>{combination}</id><id_product>{good}</id_product><associations><product_option_values>" +
				$"<product_option_value><id>{value}</id></product_option_value></product_option_values></associations></combination>");
			Order(good, customer, Warehouse.NewID(), $"c{customer}@example.com", "ps_wirepayment", combination);
			Order(good, customer, order, $"c{customer}@example.com", "ps_wirepayment", 999999);

			Warehouse.Run(Import.Append(("DocumentType", "mioInvoice")).Append(("Option1", "Lot")).ToArray());
			using (Database db = Warehouse.Open()) {
				var partner = db.ExecuteDataset("SELECT ID, Code, Company, MOL, Address, City FROM partners WHERE eMail = ?", $"c{customer}@example.com").Tables[0].Rows.Cast<System.Data.DataRow>().Single();
				// Skip(1) leaves out the ID. Code is the customer ID, and company and MOL are both
				// the customer's name because the address has no company.
				Assert.Equal($"{customer} Ann Lee Ann Lee Main St 1 Sofia", string.Join(" ", partner.ItemArray.Skip(1)));
				// The sale is found by the order ID and reference the import writes into Note.
				var sale = db.ExecuteDataset("SELECT GoodID, Qtty, PriceOut, PartnerID, ObjectID, Acct FROM operations WHERE OperType = 2 AND Note = ?", $"ID:{order}#Document:R{order}#").Tables[0].Rows[0];
				// Quantity 2 at the tax-excluded price 5, not the tax-included 6.
				Assert.Equal($"{good} 2 5 {partner["ID"]} 1", string.Join(" ", sale.ItemArray.Take(5)));
				// Payment of 10 = 2 × 5.
				Assert.Equal("10 2", string.Join(" ", db.ExecuteDataset("SELECT Qtty, Type FROM payments WHERE OperType = 2 AND Acct = ?", sale["Acct"]).Tables[0].Rows[0].ItemArray));
			}
			// The import moved the order from state 10 to 2 in the shop.
			Assert.Equal("2", (string)Warehouse.Call("GET", "/orders/" + order).Descendants("current_state").Single());
		}

		[Fact]
		public void AnOrderOfAKnownCustomerEditsThePartnerAndIsBookedOnceAsACustomerOrder() {
			int good = Warehouse.NewID(), customer = Warehouse.NewID(), order = Warehouse.NewID();
			string email = $"k{customer}@example.com";
			using (Database db = Warehouse.Open()) {
				Warehouse.Good(db, good, "K" + good, 5, 10);
				// A partner with this e-mail already exists, so the import must edit it rather
				// than add one.
				db.ExecuteNonQuery("INSERT INTO partners (Code, Company, eMail) VALUES (?, 'Old name', ?)", customer.ToString(), email);
			}
			Order(good, customer, order, email, "ps_checkpayment");
			Warehouse.Run(Import.Append(("DocumentType", "Order")).ToArray());
			// Puts the order back in state 10 so the second run finds it again.
			Warehouse.Call("PUT", "/orders/" + order, Warehouse.Call("GET", "/orders/" + order).Element("order").ToString().Replace("<current_state>2<", "<current_state>10<"));
			Warehouse.Run(Import.Append(("DocumentType", "Order")).ToArray());

			using (Database db = Warehouse.Open()) {
				// The company comes from the address, which has one for ps_checkpayment.
				Assert.Equal("Shop Ltd Main St 1", string.Join(" ", db.ExecuteDataset("SELECT Company, Address FROM partners WHERE eMail = ?", email).Tables[0].Rows.Cast<System.Data.DataRow>().Single().ItemArray));
				// Despite two runs, there is exactly one customer order (type 19).
				Assert.Equal(1, Convert.ToInt32(db.ExecuteScalar("SELECT COUNT(*) FROM operations WHERE OperType = 19 AND Note = ?", $"ID:{order}#Document:R{order}#")));
			}
			Assert.Equal("2", (string)Warehouse.Call("GET", "/orders/" + order).Descendants("current_state").Single());
		}

		[Fact]
		public void ARebuildReplacesTheGoodsAndGroupsByTheShopsProductsAndCategories() {
			int category = Warehouse.NewID(), product = Warehouse.NewID();
			Warehouse.Call("POST", "/categories", $"<category><id>{category}</id><id_parent>2</id_parent><name><language id=\"1\">Fruit {category}</language></name>" +
				"<description><language id=\"1\">Fresh</language></description><meta_description><language id=\"1\"></language></meta_description></category>");
			Warehouse.Call("POST", "/products", $"<product><id>{product}</id><id_category_default>{category}</id_category_default><reference>RB{product}</reference><price>9</price>" +
				$"<name><language id=\"1\">Plum {product}</language></name></product>");

			// With BoolOption1 set, the import rebuilds goods and groups.
			Warehouse.Run(Import.Append(("BoolOption1", "True")).ToArray());
			using (Database db = Warehouse.Open()) {
				// The rebuild leaves no operations at all in the warehouse.
				Assert.Equal(0, Convert.ToInt32(db.ExecuteScalar("SELECT COUNT(*) FROM operations")));
				Assert.Equal($"Fruit {category} 3", string.Join(" ", db.ExecuteDataset("SELECT Name, LEN(Code) FROM goodsgroups WHERE ID = ?", category).Tables[0].Rows[0].ItemArray));
				// Price 9 becomes PriceOut1, and the group ID equals the category ID.
				Assert.Equal($"Plum {product} 9 {category}", string.Join(" ", db.ExecuteDataset("SELECT Name, PriceOut1, GroupID FROM goods WHERE Code = ?", "RB" + product).Tables[0].Rows[0].ItemArray));
			}
		}

		/// <summary>A shop order of two of the good (of a combination when one is given), in the state "Awaiting bank wire payment" (10), of a customer with an address.</summary>
		private static void Order(int good, int customer, int order, string email, string module, int combination = 0) {
			// Posting the product again sets its reference and price 5 in the shop.
			Warehouse.Call("POST", "/products", $"<product><id>{good}</id><reference>X{good}</reference><price>5</price></product>");
			Warehouse.Call("POST", "/customers", $"<customer><id>{customer}</id><email>{email}</email><passwd>secret</passwd><company></company><firstname>Ann</firstname><lastname>Lee</lastname></customer>");
			// The address takes the customer's ID, and it has a company only for ps_checkpayment.
			Warehouse.Call("POST", "/addresses", $"<address><id>{customer}</id><id_customer>{customer}</id_customer><address1>Main St 1</address1><city>Sofia</city>" +
				$"<company>{(module == "ps_checkpayment" ? "Shop Ltd" : "")}</company><firstname>Ann</firstname><lastname>Lee</lastname></address>");
			// One row of two at 5 without tax and 6 with it. Combination 0 means none.
			Warehouse.Call("POST", "/orders", $"<order><id>{order}</id><id_customer>{customer}</id_customer><id_address_delivery>{customer}</id_address_delivery><current_state>10</current_state>" +
				$"<module>{module}</module><reference>R{order}</reference><associations><order_rows><order_row><product_id>{good}</product_id><product_attribute_id>{combination}</product_attribute_id>" +
				"<product_quantity>2</product_quantity><unit_price_tax_incl>6</unit_price_tax_incl><unit_price_tax_excl>5</unit_price_tax_excl></order_row></order_rows></associations></order>");
		}
	}
}
