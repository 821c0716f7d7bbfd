/*
 * Checks the arithmetic and parsing the manager relies on. VAT is taken out of the gross amount
 * and excise out of what remains, and set totals count only contained, non-ignored lines. Invoice
 * and SNT bodies are turned into manager rows through the manager's private GetMyInvoiceInfo2 and
 * GetMySntInfo, which are reached through Warehouse.Call. No service is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.SntWebService;
using Xunit;

namespace InvoiceKazakhstan.Tests {
	/// <summary>The rules the jobs rest on: the tax amounts of a line, the totals sent, the reading of document bodies.</summary>
	public class RulesTests {
		/// <summary>
		/// Only the net price is rounded, to two places; the other amounts are compared as the
		/// products compute them.
		/// </summary>
		private static (double, double, double, double) Amounts(WhProduct p) => (p.priceWithTax, p.ndsAmount, p.exciseAmount, Math.Round(p.priceWithoutTax, 2));

		[Fact]
		public void VatAndExciseComeOutOfTheGrossAndTheTotalsCountOnlyTheGoodsSent() {
			WhProduct general = new SntProductDetailsViewModel(new WhProduct(), true).TempProduct;
			general.ndsRate = 12; general.exciseRate = 5; general.priceOut = 100; general.quantity = 2;
			// Gross 100 × 2 = 200; VAT 200×12/112 = 21.43; excise (200−21.43)×5/105 = 8.50; net
			// 178.57 − 8.50 = 170.07.
			Assert.Equal((200.0, 21.43, 8.5, 170.07), Amounts(general));
			// The quantity of 99 given to the constructor does not enter the result: the tobacco
			// gross comes from packs × price, 2 × 560 = 1120.
			WhProduct tobacco = new SntTobaccoProductDetailsViewModel(new WhProduct { quantity = 99 }, true).TempProduct;
			tobacco.ndsRate = 12; tobacco.exciseRate = 10; tobacco.priceOut = 560; tobacco.numberOfPacks = 2;
			// VAT 1120×12/112 = 120; excise 1000×10/110 = 90.91; net 909.09.
			Assert.Equal((1120.0, 120.0, 90.91, 909.09), Amounts(tobacco));
			WhProduct line = new InvoiceProductDetailsViewModel(new WhProduct(), true).TempProduct;
			line.ndsRate = 12; line.exciseRate = 10; line.priceOut = 100; line.quantity = 2;
			// Same gross and VAT as the general line, with excise at 10%: 178.57×10/110 = 16.23,
			// net 162.34.
			Assert.Equal((200.0, 21.43, 16.23, 162.34), Amounts(line));
			ProductV2 esfLine = new InvoiceProductV2DetailsViewModel(new ProductV2(), true).TempProduct;
			esfLine.ndsRate = 12; esfLine.unitPrice = 50; esfLine.quantity = "3";
			// The unreadable quantity "3x" leaves the amounts computed from "3" in place: 50 × 3 =
			// 150, VAT 16.07, turnover 133.93.
			esfLine.quantity = "3x";
			Assert.Equal((150.0, 16.07, 133.93), (esfLine.priceWithTax, esfLine.ndsAmount, Math.Round(esfLine.turnoverSize, 2)));

			var set = new ProductSetV2();
			general.IsContained = line.IsContained = tobacco.IsContained = true;
			tobacco.IsIgnored = true;
			// The ignored tobacco line and the uncontained 1000 line must not count.
			foreach (WhProduct p in new[] { general, tobacco, line, new WhProduct { priceWithTax = 1000, IsContained = false } })
				set.whProducts.Add(p);
			set.RecalcWhAmounts();
			// Only the general and invoice lines add up: 200+200 = 400, VAT 42.86, excise
			// 8.5+16.23 = 24.73, net 332.41, turnover 400 − 42.86 = 357.14.
			Assert.Equal((400.0, 42.86, 24.73, 332.41, 357.14), (set.totalPriceWithTax, set.totalNdsAmount, set.totalExciseAmount, set.totalPriceWithoutTax, set.totalTurnoverSize));
		}

		private static string Invoice(string type, string truId) =>
			$"<invoice xmlns=\"v2.esf\"><num>42</num><date>01.12.2026</date><invoiceType>{type}</invoiceType><productSet><products><ProductV2><description>Tea</description>" +
			$"<catalogTruId>{truId}</catalogTruId></ProductV2></products></productSet></invoice>";

		[Fact]
		public void InvoiceAndSntBodiesBecomeTheManagersRowsWithWhatCanBeMadeOfThem() {
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			string registration = Warehouse.Unique("ESF").Replace(" ", "-");
			// A link row with warehouse number 555 under the registration number that invoice 1
			// gets, so only that invoice picks up "555".
			InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, 2, 555, "1", registration, "42", false, false, false, false, false, DateTime.Now, Warehouse.Tin, false));
			// One argument array is reused: slot 0 is swapped for each document, and slot 1 is the
			// list the method appends its rows to.
			var args = new object[] { null, new List<MyInvoiceInfo2>() };
			// The fourth body has no type and no product set, and no row is added for it, so three
			// rows come out.
			foreach (var (id, body, status) in new[] { (1L, Invoice("ORDINARY_INVOICE", "1"), InvoiceStatus.CREATED), (2L, Invoice("ADDITIONAL_INVOICE", "2"), InvoiceStatus.DELIVERED),
				(3L, Invoice("ORDINARY_INVOICE", "2"), InvoiceStatus.REVOKED), (4L, "<invoice xmlns=\"v2.esf\"><num>43</num></invoice>", InvoiceStatus.CREATED) }) {
				args[0] = new InvoiceInfo { invoiceId = id, invoiceBody = body, invoiceStatus = status, registrationNumber = id == 1 ? registration : "R" + id };
				Warehouse.Call(manager, "GetMyInvoiceInfo2", args);
			}
			// Rows from truId "2" come out on an SNT. Only invoice 1, which is CREATED and not on
			// an SNT, may have a fixed or additional ESF, and it takes the linked warehouse
			// number.
			Assert.Equal(new[] { (1L, "42", false, true, true, "555"), (2L, "42", true, false, false, ""), (3L, "42", true, false, false, "") },
				((List<MyInvoiceInfo2>)args[1]).Select(i => (i.invoiceId, i.Invoice.num, i.IsOnSnt, i.CanCreateFixedInvoice, i.CanCreateAdditionalInvoice, i.whNumber)));

			string snt = "<snt xmlns=\"v1.snt\"><number>7</number><date>01.12.2026</date><productSet><totalPriceWithTax>100</totalPriceWithTax></productSet>" +
				"<tobaccoSet><totalPriceWithTax>20.5</totalPriceWithTax></tobaccoSet><alcoholSet><ethanolProductSet><totalPriceWithTax>1</totalPriceWithTax></ethanolProductSet></alcoholSet></snt>";
			args[1] = new List<MySntInfo>();
			foreach (SntStatus status in new[] { SntStatus.DELIVERED, SntStatus.CREATED }) {
				args[0] = new SntInfo { sntId = 9, registrationNumber = "S9", status = status, lastUpdateDate = new DateTime(2026, 3, 5, 14, 0, 0), documentInfo = new SntDocumentInfo { sntBody = snt } };
				Warehouse.Call(manager, "GetMySntInfo", args);
			}
			// Both statuses give the same number, total, direction and date written
			// day.month.year; only the DELIVERED copy may get a fixed SNT.
			Assert.Equal(new[] { ("7", 121.5, SntDirection.OUTBOUND, "05.03.2026", true), ("7", 121.5, SntDirection.OUTBOUND, "05.03.2026", false) },
				((List<MySntInfo>)args[1]).Select(s => (s.Snt.number, s.totalSum, s.direction, s.lastUpdateDate, s.CanCreateFixedSnt)));
		}
	}
}
