/*
 * Checks the goods dictionary and the product card against the test warehouse's database, using
 * the Warehouse helpers to insert rows, call private methods and read rows back as text. The first
 * test builds a three-level group tree, puts one good on each level, and checks the tree, the
 * goods gathered under the top group, and the search. The second test edits a new good's card and
 * checks what saving writes to goods and invoicekzgoodsinfo.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using Xunit;

namespace InvoiceKazakhstan.Tests {
	/// <summary>The goods dictionary: the group tree by code levels, the goods of a group and its subgroups, the search.</summary>
	public class GoodsTests {
		[Fact]
		public void TheDictionaryShowsTheGroupTreeTheGoodsUnderAGroupAndFindsGoods() {
			// A random three-character code makes the levels code, code+"001" and code+"001001",
			// 3, 6 and 9 characters long.
			string code = Guid.NewGuid().ToString("N").Substring(0, 3), drinks = Warehouse.Unique("Drinks");
			var ids = new List<int>();
			using (var db = Warehouse.Open())
				foreach (string level in new[] { code, code + "001", code + "001001" }) {
					// Each name ends with its code's length, so the top group is drinks+3 and the
					// deepest is drinks+9.
					db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES (?, ?)", level, drinks + level.Length);
					ids.Add(db.Identity("goodsgroups"));
				}
			string apple = Warehouse.Unique("Apple");
			int water = Warehouse.Good(Warehouse.Unique("Water"), 12, group: ids[0]), juice = Warehouse.Good(Warehouse.Unique("Juice"), 12, group: ids[1]),
				appleJuice = Warehouse.Good(apple, 12, group: ids[2]);
			var dictionary = new SelectGoodViewModel2(true);
			Assert.Equal(1, dictionary.GoodGroups[0].Id);
			GoodGroup top = Assert.Single(dictionary.GoodGroups, g => g.Name == drinks + 3);
			Assert.Equal(drinks + 9, Assert.Single(Assert.Single(top.GoodGr).GoodGr).Name);
			var args = new object[] { top, new List<GoodRow>() };
			Warehouse.Call(dictionary, "GetInnerGoods", args);
			// The top group yields the goods of all three levels, in this order.
			Assert.Equal(new[] { water, juice, appleJuice }, ((List<GoodRow>)args[1]).Select(g => g.Id));
			// What the search box runs (the page shown is set on the window's dispatcher).
			Assert.Equal(appleJuice, Assert.Single(GoodRow.LoadGoodRowsByString(apple.Substring(6))).Id);
		}

		[Fact]
		public void TheProductCardKeepsItsBarcodesAndProfilesWithTheChosenDefault() {
			string name = Warehouse.Unique("Cola");
			int id = Warehouse.Good(name, 12);
			var card = new GoodRowDetailsViewModel(Assert.Single(GoodRow.LoadGoodRowsByString(name)));
			Assert.Equal((name, 1), (Assert.Single(card.Profiles).Name, card.Profiles[0].IsDefault));
			card.AddNewProfileCommand.Execute(null);
			card.SelectedProfile = card.Profiles[1];
			// The added second profile becomes the default, so the first is expected with
			// IsDefault 0 and the "(1)" one with 1.
			card.SetAsDefaultCommand.Execute(null);
			foreach (string code in new[] { "A1", "B2", "C3", "D4" }) {
				card.AddBarcodeCommand.Execute(null);
				card.Barcodes.Last().Code = code;
			}
			Warehouse.Call(card, "SaveChanges");
			// Four barcodes fill three columns: the fourth is expected comma-joined to the third.
			Assert.Equal("A1 B2 C3,D4", Warehouse.Rows("SELECT BarCode1, BarCode2, BarCode3 FROM goods WHERE ID = ?", id));
			Assert.Equal($"{name} 0; {name}(1) 1", Warehouse.Rows("SELECT Name, IsDefault FROM invoicekzgoodsinfo WHERE GoodID = ? AND IsDeleted = 0 ORDER BY ID", id));
		}
	}
}
