using System;
using System.Data;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using Xunit;
using static Telbebex.Common.CommonModule;

namespace EldaZo.Tests {
	/// <summary>The MARS EDI server against the MARS stand-in of .ci/services (data in /tmp/warehouse-mars).</summary>
	public class EldaZoTests {
		private const string Type = "EldaZo.Startup.EldaZo";
		private const string Mars = "/tmp/warehouse-mars";

		private static readonly (string, string)[] Account = { ("StringOption1", "testclient"), ("StringOption2", "key"), ("HTTPAddress", "http://127.0.0.1:8098"), ("UserPassword", "token") };

		[Fact]
		public void AnInvoiceOfTheSupplierBecomesADeliveryWithItsGoodsAndStock() {
			// Gives each run its own invoice number (the first 10 hex digits) and supplier VAT
			// number ('BG' and the next 9), so that rows from earlier runs in the shared database
			// and folder don't match the queries.
			string id = Guid.NewGuid().ToString("N"), number = id.Substring(0, 10), vat = "BG" + id.Substring(10, 9);
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Measure1, Catalog3, TaxGroup, GroupID) VALUES (?, 'Chocolate', 'pcs', ?, 1, 1)", "C" + number, "        A" + number.Substring(0, 6));
			// The catalogue lists only the wafer, with EAN '38' plus the number, pack size 12 and
			// supplier code 'B' plus 6 digits. These are the values the new good is asserted to
			// carry.
			File.WriteAllText(Path.Combine(Mars, "catalog.xml"), "<Document-ProductCatalogue><ProductCatalogue-Lines><Line><Line-Item><Deleted>false</Deleted>" +
				$"<EAN>38{number}</EAN><SupplierItemCode>B{number.Substring(0, 6)}</SupplierItemCode><ItemDescription>Wafer</ItemDescription><UnitOfMeasure>pcs</UnitOfMeasure>" +
				"<TaxRate>20</TaxRate><PackDetails><UnitPacksize>12</UnitPacksize></PackDetails><OtherCodes/></Line-Item></Line></ProductCatalogue-Lines></Document-ProductCatalogue>");
			// The invoice is dated two days back and has two lines: chocolate, 10 for 24, and
			// wafer, 4 for 6, totalling 30 with tax. Line derives each line's net unit price.
			File.WriteAllText(Path.Combine(Mars, "invoices", id + ".xml"), "<Message><Version>1</Version><Documents><Invoic><Header>" +
				$"<Invoice_number>{number}</Invoice_number><InvoiceDate>{DateTime.Today.AddDays(-2):yyyy-MM-dd}T00:00:00</InvoiceDate><DocumentType>380</DocumentType><Currency>BGN</Currency>" +
				$"<Buyer><GLN>1</GLN><VAT>BG1</VAT><Name>Shop</Name></Buyer><Seller><GLN>2</GLN><VAT>{vat}</VAT><Name>Supplier {number}</Name></Seller></Header><Lines>" +
				Line(1, "A" + number.Substring(0, 6), "Chocolate", 10, 24) + Line(2, "B" + number.Substring(0, 6), "Wafer", 4, 6) +
				"</Lines><Summary><Lines>2</Lines><TotQty>14</TotQty><TotalIncludingTax>30</TotalIncludingTax></Summary></Invoic></Documents></Message>");

			// Only fetching runs on a schedule; sending is set to None.
			Warehouse.Start(Type, Account.Concat(new[] { ("StartTypeGetData", "RegularTime"), ("StartTypeSendData", "None") }).ToArray());
			using (var db = Warehouse.Open()) {
				// Waits until a delivery document (OperType 1) carries the invoice number.
				Assert.True(Warehouse.Await(() => db.ExecuteScalar("SELECT Acct FROM documents WHERE OperType = 1 AND InvoiceNumber = ?", number) != null));
				int acct = Convert.ToInt32(db.ExecuteScalar("SELECT Acct FROM documents WHERE OperType = 1 AND InvoiceNumber = ?", number));
				var lines = db.ExecuteDataset("SELECT g.Name, o.Qtty, o.PriceIn, s.Qtty AS Stock, p.TaxNo FROM operations o JOIN goods g ON g.ID = o.GoodID " +
					"JOIN store s ON s.GoodID = o.GoodID AND s.ObjectID = o.ObjectID JOIN partners p ON p.ID = o.PartnerID WHERE o.OperType = 1 AND o.Acct = ? ORDER BY g.Name", acct).Tables[0];
				// Prices are read back with tax: 24/10 = 2.4 and 6/4 = 1.5. Stock equals the
				// delivered quantity, and the lines' partner has the invoice's VAT number.
				Assert.Equal(new[] { "Chocolate 10 2.4 10 " + vat, "Wafer 4 1.5 4 " + vat }, lines.Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray)));
				Assert.Equal(30.0, Convert.ToDouble(db.ExecuteScalar("SELECT Qtty FROM payments WHERE OperType = 1 AND Acct = ?", acct)));
				// The new good carries the catalogue's EAN and pack size and the supplier's code.
				Assert.Equal($"38{number} 12         B{number.Substring(0, 6)}", string.Join(" ", db.ExecuteDataset("SELECT BarCode1, Ratio, Catalog3 FROM goods WHERE Name = 'Wafer' AND BarCode1 = ?", "38" + number).Tables[0].Rows[0].ItemArray));
			}
			// The invoice's id must appear as a file under confirmed.
			Assert.True(File.Exists(Path.Combine(Mars, "confirmed", id)));
		}

		[Fact]
		public void TheDaysSalesAreSentAsPaymentsGroupsAndReceiptLines() {
			string name = "Juice " + Guid.NewGuid().ToString("N").Substring(0, 8);
			// Sets up GlobalData.WHPro, through which the goods and sales below are saved.
			GlobalData.WHProInit(true);
			WarehousePro wh = GlobalData.WHPro;
			wh.goods.Good = new TGood { Code = name, Name = name, Measure1 = "pcs", VATGroupID = 1, GroupID = 1 };
			Assert.True(wh.goods.Add(false));
			wh.partners.Find(1);
			wh.objects.Find(1);
			var sale = new SaleOperation(wh);
			sale.Init(wh.partners.Partner, wh.objects.Object);
			// Two pieces at 5.5 each, so the payment checked later is 11.
			sale.AddByID(wh.goods.Good.ID, 2, 5.5);
			Assert.True(sale.Save());
			// A sale of the day before, of another good of the group, in a period of both days.
			wh.goods.Good = new TGood { Code = name + "b", Name = name + "b", Measure1 = "pcs", VATGroupID = 1, GroupID = 1 };
			Assert.True(wh.goods.Add(false));
			var earlier = new SaleOperation(wh);
			earlier.Init(wh.partners.Partner, wh.objects.Object);
			earlier.AddByID(wh.goods.Good.ID, 1, 4);
			Assert.True(earlier.Save());
			// Moves the earlier sale to noon yesterday (today's midnight less 12 hours), so that
			// the period from yesterday to today holds group 1 sales on two days.
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("UPDATE operations SET UserRealTime = ? WHERE OperType = 2 AND Acct = ?", DateTime.Today.AddHours(-12), earlier.DocNumber);

			string received = Path.Combine(Mars, "received");
			// Only sending runs, for goods group 1, over a period given as MM/dd/yyyy.
			Warehouse.Start(Type, Account.Concat(new[] { ("StartTypeGetData", "None"), ("StartTypeSendData", "RegularTime"), ("GoodsGroupsIDList", "1"),
				("StartDate", DateTime.Today.AddDays(-1).ToString("MM/dd/yyyy")), ("EndDate", DateTime.Today.ToString("MM/dd/yyyy")) }).ToArray());
			Assert.True(Warehouse.Await(() => File.Exists(Path.Combine(received, "sales.jsonl")) && File.ReadAllText(Path.Combine(received, "sales.jsonl")).Contains(name)));
			// Each .jsonl file is read as one JSON array per line, and only its last line is
			// checked.
			var payments = JArray.Parse(File.ReadLines(Path.Combine(received, "payments.jsonl")).Last());
			Assert.Contains(payments, p => (int)p["paymentId"] == sale.DocNumber && (double)p["paymentValueGsp"] == 11);
			var line = JArray.Parse(File.ReadLines(Path.Combine(received, "sales.jsonl")).Last()).Single(l => (string)l["articleDescription"] == name);
			Assert.Equal((2.0, DateTime.Today.ToString("dd-MM-yyyy")), ((double)line["quantity"], (string)line["saleDate"]));
			// The group's sales are sent a row a day.
			var group = JArray.Parse(File.ReadLines(Path.Combine(received, "categories.jsonl")).Last()).Where(c => (string)c["categoryId"] == "1");
			// Group 1 must have one row for yesterday, then one for today, in that order.
			Assert.Equal(new[] { DateTime.Today.AddDays(-1), DateTime.Today }.Select(d => d.ToString("dd-MM-yyyy")), group.Select(c => (string)c["saleDate"]));
		}

		[Fact]
		public void BothEdiEcodServersStartWithTheProgram() {
			// Starting the CU server loads the server types. The Romania variant must be among
			// them and the plain ImportExportEDIECODE must not. The single server must be running
			// before it is stopped.
			Warehouse.Start("ImportExportEDIECODECU.ImportExportEDIECODECU");
			Assert.Contains(ServerHost.ServerTypes, t => t.FullName == "ImportExportEDIECODRomania.ImportExportEDIECODRomania");
			Assert.DoesNotContain(ServerHost.ServerTypes, t => t.FullName == "ImportExportEDIECODE.ImportExportEDIECODE");
			Assert.True(ServerHost.Servers.Single().Started);
			ServerHost.Stop(ServerHost.Servers.Single());
		}

		/// <summary>
		/// UnitPrice is the net price at 20% tax, shown to at most four decimals: 24/10/1.2 = 2 and
		/// 6/4/1.2 = 1.25.
		/// </summary>
		private static string Line(int number, string code, string name, double qtty, double total) =>
			$"<Line><LineNumber>{number}</LineNumber><ArticleName>{name}</ArticleName><SupplierItemCode>{code}</SupplierItemCode><QuantityInvoice>{qtty}</QuantityInvoice>" +
			$"<UnitOfMeasure>pcs</UnitOfMeasure><UnitPrice>{total / qtty / 1.2:0.####}</UnitPrice><TaxRate>20</TaxRate><TotalPriceIncludingTax>{total}</TotalPriceIncludingTax></Line>";
	}
}
