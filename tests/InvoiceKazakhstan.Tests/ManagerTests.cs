/*
 * Drives the manager's view model and the warehouse database through the static Warehouse helpers,
 * and asserts what lands in the manager's lists, in the document objects and in the
 * invoicekzdocumentsinfo rows. Every test builds its own goods, partners and sales under unique
 * names, or filters by its own numbers, because all of them share one database. Commands that hand
 * their work to another thread are run through Make, which polls a condition that marks the end of
 * that work. Private load steps are reached by reflection through Call and Field. The tax service
 * never answers, so each command is followed only as far as its service call.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.SntWebService;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using Xunit;
using InvoiceType = InvoiceKazakhstan.ENUMs.InvoiceType;

namespace InvoiceKazakhstan.Tests {
	/// <summary>
	/// The manager's jobs on the warehouse database, up to and after their tax-service calls (no
	/// service answers here). Steps whose command needs WPF at run time (the dispatcher's
	/// Invoke(Action), Visibility, windows) are run as the command runs them.
	/// </summary>
	public class ManagerTests {
		/// <summary>Two sales of a partner merged in the summary window (the other sales of the day taken out of its tab) load as one entry.</summary>
		[Fact]
		public void TheSalesOfTheDayLoadWithMergedSalesAsOneEntry() {
			// The unique names let the test pick out its own rows in the shared database; the
			// good's VAT rate is 12.
			int good = Warehouse.Good(Warehouse.Unique("Tea"), 12), partner = Warehouse.Partner(Warehouse.Unique("Shop"), "990000000001");
			// This sale comes before the two that are merged, so its number is the lower bound the
			// loaded list is filtered by below.
			int single = Warehouse.Sale(partner, (good, 2, 50));
			int first = Warehouse.Sale(partner, (good, 1, 50)), second = Warehouse.Sale(partner, (good, 3, 50));
			// The range covers the whole of today, from 00:00 to 23:59, so it includes the three
			// sales just saved.
			var range = new SelectSalesByDateTimeRangeViewModel { DateFrom = DateTime.Today, DateTo = DateTime.Today, HoursFrom = 0, HoursTo = 23, MinutesTo = 59 };
			range.SearchCommand.Execute(null);
			// The tab is found by one of the merged sales; the other sales listed in it come from
			// earlier tests.
			var tab = range.Tabs.Single(t => t.Content.source.Any(s => s.Acct == first)).Content;
			// Every other sale in the tab is selected so that RemoveSaleCommand takes it out,
			// which leaves only first and second for MergeCommand.
			tab.selectedItems = new ObservableCollection<MyOperationInfo>(tab.filtredItems.Where(s => s.Acct != first && s.Acct != second));
			tab.RemoveSaleCommand.Execute(null);
			// The merge reaches its closing message box, so whatever it stores is already saved
			// when the manager loads.
			Warehouse.EndsInMessage(() => tab.MergeCommand.Execute(null));
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			Warehouse.Call(manager, "LoadSaleList");
			Warehouse.Call(manager, "LoadMergedSales");
			// Sales with a lower number belong to earlier tests; filtering them out keeps the
			// comparison exact.
			var sales = Warehouse.Field<List<MyOperationInfo>>(manager, "sourceSaleList").Where(s => s.Acct >= single).ToList();
			// The merged entry carries the number of second with both rows: 1×50 + 3×50 = 200. The
			// single sale keeps its one row of 2×50 = 100, and first no longer appears on its own.
			Assert.Equal(new[] { (single, 1, 100.0), (second, 2, 200.0) }, sales.Select(s => (s.Acct, s.OperationRows.Count, s.TotalAmount)).OrderBy(s => s.Acct));
		}

		[Fact]
		public void TheDeliveriesOfTheDayLoad() {
			// Same pattern as the sale test, but with a delivery built by Warehouse.Operation.
			int good = Warehouse.Good(Warehouse.Unique("Salt"), 12), partner = Warehouse.Partner(Warehouse.Unique("Mill"), "990000000002");
			int acct = Warehouse.Operation(new DeliveryOperation(GlobalData.WHPro), partner, (good, 10, 7));
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			Warehouse.Call(manager, "LoadDeliveryList");
			MyOperationInfo delivery = Assert.Single(Warehouse.Field<List<MyOperationInfo>>(manager, "sourceDeliveryList"), d => d.Acct == acct);
			// The total is quantity times price, 10 × 7 = 70, and the entry carries the delivery's
			// partner.
			Assert.Equal((partner, 70.0), (delivery.PartnerRow.Id, delivery.TotalAmount));
		}

		/// <summary>A new SNT (as one built from a sale) kept as a draft comes back as a new outbound SNT, until removed.</summary>
		[Fact]
		public void AnSntDraftIsKeptAndRemovedByItsNumber() {
			// Unique adds a space and a random tail, and Replace removes the space, so no two runs
			// share the draft's number. The "10" is appended as a suffix.
			var snt = new MySntInfo(new SntV1 { number = Warehouse.Unique("0000000123").Replace(" ", "") + "10" }) { whNumber = "123" };
			snt.Partner.Id = 4;
			snt.Snt.productSet.totalPriceWithTax = 100;
			// The two sets add up to the draft's total, 100 + 20.5 = 120.5, as the assertion below
			// expects.
			snt.Snt.tobaccoSet.totalPriceWithTax = 20.5;
			SessionDataManagerFacade.SaveSntDraft(snt);
			MySntInfo draft = Assert.Single(SessionDataManagerFacade.LoadSntDrafts(), d => d.Snt.number == snt.Snt.number);
			// The stored draft comes back typed as a primary outbound SNT in DRAFT status, marked
			// new, with its warehouse number and partner kept.
			Assert.Equal(("123", 4, 120.5, SntType.PRIMARY_SNT, SntDirection.OUTBOUND, SntStatus.DRAFT, true),
				(draft.whNumber, draft.Partner.Id, draft.totalSum, draft.Snt.sntType, draft.direction, draft.status, draft.IsNewSnt));
			// Removal goes by the SNT number alone.
			SessionDataManagerFacade.RemoveSntDraft(snt.Snt.number);
			Assert.DoesNotContain(SessionDataManagerFacade.LoadSntDrafts(), d => d.Snt.number == snt.Snt.number);
		}

		/// <summary>The ESF of an SNT up to the query of the SNT (a service): the SNT's goods and partner found in the warehouse.</summary>
		[Fact]
		public void AnSntIsMatchedToTheWarehouseBeforeItsEsfIsMade() {
			string name = Warehouse.Unique("Flour");
			int good = Warehouse.Good(name, 12), partner = Warehouse.Partner(Warehouse.Unique("Bakery"), "990000000004");
			// The goods list is reloaded so the freshly inserted good is in the cached list the
			// SNT is matched against.
			GlobalData.WHPro.goods.Load(true);
			// One line names the new good and one names a good that does not exist; the customer
			// TIN is the partner's.
			MySntInfo snt = Warehouse.Snt("000000012310", SntDirection.OUTBOUND, Warehouse.Tin, "990000000004", (name, 2, 100), (Warehouse.Unique("Unknown"), 1, 5));
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			manager.SelectedSnt = snt;
			manager.CreateInvoiceOnSntCommand2.Execute(null);
			// The known line gets the good's ID and is marked contained; the unknown line stays at
			// ID 0 and is not contained.
			Assert.Equal(new[] { (good, true), (0, false) }, snt.Snt.productSet.whProducts.Select(p => (p.goodId, p.IsContained)));
			// The partner is found through the customer TIN, and the SNT is then marked as
			// detailed.
			Assert.Equal((partner, true), (snt.Partner.Id, snt.IsDetalized));
		}

		/// <summary>
		/// Builds a delivered outbound ESF with the given number, a registration number derived
		/// from it, its warehouse number and whether it is on an SNT, with both a fixed and an
		/// additional ESF allowed.
		/// </summary>
		private static MyInvoiceInfo2 Invoice(string num, string whNumber, bool onSnt) {
			var invoice = new MyInvoiceInfo2 { Invoice = new InvoiceV2 { num = num, date = "01.12.2026" }, registrationNumber = "ESF-" + num, inputDate = new DateTime(2026, 12, 1),
				IsOnSnt = onSnt, whNumber = whNumber, direction = InvoiceDirection.OUTBOUND, invoiceStatus = InvoiceStatus.DELIVERED,
				CanCreateFixedInvoice = true, CanCreateAdditionalInvoice = true };
			// The customer TIN is set on the first customer the new InvoiceV2 already holds.
			invoice.Invoice.customers[0].tin = "990000000005";
			return invoice;
		}

		/// <summary>Runs a command on the document until it is handed to its editor (a window).</summary>
		private static void Make(InvoiceKZManagerViewModel manager, RelayCommand command, Func<bool> made) {
			// IsLoading is cleared first and CanExecute is then asserted. Await polls `made` until
			// the command's own thread has reset the document for editing.
			manager.IsLoading = false;
			Assert.True(command.CanExecute(null));
			command.Execute(null);
			Assert.True(Warehouse.Await(made));
		}

		[Fact]
		public void FixedAndAdditionalEsfRelateToTheirSourceAndAreNumberedAfterIt() {
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			MyInvoiceInfo2 invoice = manager.SelectedInvoice = Invoice("000000012311", "123", true);
			// The cleared registration number is the sign the command is done, since the command
			// turns the selected invoice into the new document in place.
			Make(manager, manager.CreateFixedInvoiceCommand, () => invoice.registrationNumber == "");
			// The fixed ESF on an SNT takes the source number with "13" appended, is marked new,
			// and keeps the source's registration number, number and date as its related invoice.
			Assert.Equal(("00000001231113", InvoiceType.FIXED_INVOICE, "ESF-000000012311", "000000012311", "01.12.2026", true),
				(invoice.Invoice.num, invoice.Invoice.invoiceType, invoice.Invoice.relatedInvoice.registrationNumber, invoice.Invoice.relatedInvoice.num, invoice.Invoice.relatedInvoice.date, invoice.IsNewInvoice));
			invoice = manager.SelectedInvoice = Invoice("9876", "9876", false);
			// Off an SNT the suffix is "03": "9876" becomes "987603".
			Make(manager, manager.CreateFixedInvoiceCommand, () => invoice.registrationNumber == "");
			Assert.Equal("987603", invoice.Invoice.num);

			// A random warehouse number keeps these numbers from clashing with rows left by other
			// tests in the shared database.
			int wh = new Random().Next(100000, 999999);
			invoice = manager.SelectedInvoice = Invoice("A1", wh.ToString(), false);
			Make(manager, manager.CreateAdditionalInvoiceCommand, () => invoice.registrationNumber == "");
			// The additional number is the warehouse number padded to ten digits plus "02". For wh
			// = 123456 that gives "000012345602".
			Assert.Equal((wh.ToString("D10") + "02", InvoiceType.ADDITIONAL_INVOICE, "ESF-A1"), (invoice.Invoice.num, invoice.Invoice.invoiceType, invoice.Invoice.relatedInvoice.registrationNumber));
			// Three ESFs recorded as sent: the one just made, wh+1 with "02", and wh+5 with "12".
			// The last flag is true only for the "12" one.
			foreach (string sent in new[] { invoice.Invoice.num, (wh + 1).ToString("D10") + "02", (wh + 5).ToString("D10") + "12" })
				InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, 2, wh, "1", "R" + sent, sent, false, true, false, false, false, DateTime.Now, Warehouse.Tin, sent.EndsWith("12")));
			invoice = manager.SelectedInvoice = Invoice("A2", wh.ToString(), false);
			Make(manager, manager.CreateAdditionalInvoiceCommand, () => invoice.registrationNumber == "");
			// The next additional ESF off an SNT continues after the highest sent "02" number,
			// wh+1, so it becomes wh+2; the "12" row does not count here.
			Assert.Equal((wh + 2).ToString("D10") + "02", invoice.Invoice.num);
			invoice = manager.SelectedInvoice = Invoice("A3", wh.ToString(), true);
			Make(manager, manager.CreateAdditionalInvoiceCommand, () => invoice.registrationNumber == "");
			// On an SNT the count runs over the "12" numbers, so it continues from wh+5 to wh+6.
			Assert.Equal((wh + 6).ToString("D10") + "12", invoice.Invoice.num);
		}

		[Fact]
		public void FixedAndReturnedSntRelateToTheirSourceAndAReturnGoesBackToTheSeller() {
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			MySntInfo snt = manager.SelectedSnt = Warehouse.Snt("000000012310", SntDirection.OUTBOUND, Warehouse.Tin, "990000000006");
			string registration = snt.registrationNumber;
			// The command's end is seen when the number has grown to 14 characters and the SNT is
			// marked new again.
			Make(manager, manager.CreateFixedSntCommand, () => snt.Snt.number.Length == 14 && snt.IsNewSnt);
			// The fixed SNT appends "30" to the source number and points back to the source's
			// registration number.
			Assert.Equal(("00000001231030", SntType.FIXED_SNT, registration), (snt.Snt.number, snt.Snt.sntType, snt.Snt.relatedRegistrationNumber));

			snt = manager.SelectedSnt = Warehouse.Snt("000000045610", SntDirection.OUTBOUND, Warehouse.Tin, "990000000007");
			// A returned SNT cannot be made from an outbound SNT; the direction is switched to
			// inbound before the command is run.
			Assert.False(manager.CreateReturnedSntCommand.CanExecute(null));
			snt.direction = SntDirection.INBOUND;
			registration = snt.registrationNumber;
			// The returned SNT appends "20", and the command turns its direction to outbound.
			Make(manager, manager.CreateReturnedSntCommand, () => snt.direction == SntDirection.OUTBOUND);
			Assert.Equal(("00000004561020", SntType.RETURNED_SNT, registration), (snt.Snt.number, snt.Snt.sntType, snt.Snt.relatedRegistrationNumber));
			// The parties are swapped: own TIN as customer and consignee, the former sender as
			// seller, and no consignor.
			Assert.Equal((Warehouse.Tin, "990000000007", Warehouse.Tin, null), (snt.Snt.customer.tin, snt.Snt.seller.tin, snt.Snt.consignee.tin, snt.Snt.consignor));
		}

		[Fact]
		public void AnSntOrEsfIsLinkedToTheSaleItsNumberNamesAndUnlinked() {
			int good = Warehouse.Good(Warehouse.Unique("Oil"), 12), partner = Warehouse.Partner(Warehouse.Unique("Cafe"), "990000000008");
			int acct = Warehouse.Sale(partner, (good, 1, 10));
			// The sale's number sits as ten zero-padded digits after a six-digit prefix, followed
			// by "10"; the link finds the sale from these digits.
			string number = "123456" + acct.ToString("D10") + "10";
			MySntInfo snt = Warehouse.Snt(number, SntDirection.OUTBOUND, Warehouse.Tin, "990000000008");
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			manager.SelectedSnt = snt;
			// Reads the link row of this SNT as space-separated columns. If a second row ever
			// appeared, Rows would join it with "; ", so the assertions would fail.
			string Row() => Warehouse.Rows("SELECT OperType, WhNumber, DocumentID, Number, IsDeleted FROM invoicekzdocumentsinfo WHERE RegistrationNumber = ?", snt.registrationNumber);
			// Linking twice shows that a document unlinked once can be linked again and still
			// leaves a single row.
			for (int i = 0; i < 2; i++) {
				Make(manager, manager.LinkSntToSaleCommand, () => !manager.IsLoading);
				// The row holds OperType 2, the sale's number, the SNT's ID 77 (set by
				// Warehouse.Snt), the SNT number and IsDeleted 0. The sale itself reports the SNT
				// number.
				Assert.Equal((acct.ToString(), $"2 {acct} 77 {number} 0", number), (snt.whNumber, Row(), new MyOperationInfo(acct, 2).SntNumber));
				// While the link stands, the link command is disabled.
				Assert.False(manager.LinkSntToSaleCommand.CanExecute(null));
				manager.UnlinkSntFromSaleCommand.Execute(null);
				// Unlinking keeps the row but marks it deleted, and clears the number on both the
				// SNT and the sale.
				Assert.Equal(("", $"2 {acct} 77 {number} 1", ""), (snt.whNumber, Row(), new MyOperationInfo(acct, 2).SntNumber));
			}
			// An SNT whose number names no sale links nothing, and the manager is free again.
			MySntInfo unnamed = manager.SelectedSnt = Warehouse.Snt("KZ-" + acct, SntDirection.OUTBOUND, Warehouse.Tin, "990000000008");
			Make(manager, manager.LinkSntToSaleCommand, () => !manager.IsLoading);
			// No warehouse number is set and no row is written.
			Assert.Equal((null, 0), (unnamed.whNumber, Convert.ToInt32(Warehouse.Rows("SELECT COUNT(*) FROM invoicekzdocumentsinfo WHERE RegistrationNumber = ?", unnamed.registrationNumber))));
			// An ESF numbered on the portal: its leading digits name the sale.
			MyInvoiceInfo2 invoice = manager.SelectedInvoice = Invoice(acct + "-K", "", false);
			// The invoice ID becomes the DocumentID of the link row.
			invoice.invoiceId = 88;
			// The ADDITIONAL type is what makes the row corrective (IsCorrective 1).
			invoice.Invoice.invoiceType = InvoiceType.ADDITIONAL_INVOICE;
			Make(manager, manager.LinkEsfToSaleCommand, () => !manager.IsLoading);
			string esf() => Warehouse.Rows("SELECT OperType, WhNumber, DocumentID, IsCorrective, IsDeleted FROM invoicekzdocumentsinfo WHERE RegistrationNumber = ?", invoice.registrationNumber);
			// "acct-K" starts with the sale's number, so the ESF links to that sale.
			Assert.Equal((acct.ToString(), $"2 {acct} 88 1 0"), (invoice.whNumber, esf()));
			manager.UnlinkEsfFromSaleCommand.Execute(null);
			// As with the SNT, unlinking keeps the row and only sets IsDeleted.
			Assert.Equal(("", $"2 {acct} 88 1 1"), (invoice.whNumber, esf()));
		}

		[Fact]
		public void TheMirrorTablesAreMadeAndResumeFromTheLastRowOfTheirDirectionAndTaxpayer() {
			// Building the manager creates the mirror tables; each COUNT query below fails if its
			// table is missing.
			Warehouse.Manager();
			foreach (string table in new[] { "InvoiceKZBalanceUpdates", "InvoiceKZSntSourceInfo", "InvoiceKZEsfSourceInfo", "InvoiceKZUFormSourceInfo" })
				Assert.Equal("0", Warehouse.Rows("SELECT COUNT(*) FROM " + table + " WHERE ID < 0"));
			InvoiceKZSntSourceInfoRow start = InvoiceKZSntSourceInfoRow.GetLastUpdateRow("INBOUND");
			// With no rows stored, the resume point is the fixed starting value with SNT ID 0.
			Assert.Equal((new DateTime(2018, 11, 4), 0L), (start.LastUpdateDate, start.SntId));
			var day = new DateTime(2026, 12, 1, 10, 0, 0);
			// Two inbound rows of the taxpayer, an outbound row and an inbound row of another TIN,
			// each an hour apart.
			foreach (var row in new[] { (5L, day, "INBOUND", Warehouse.Tin), (6L, day.AddHours(1), "INBOUND", Warehouse.Tin), (9L, day.AddHours(2), "OUTBOUND", Warehouse.Tin), (8L, day.AddHours(3), "INBOUND", "990000000009") })
				InvoiceKZSntSourceInfoRow.InsertSntSourceInfoRow(new InvoiceKZSntSourceInfoRow(0, row.Item1, "R" + row.Item1, row.Item2, row.Item2, row.Item3, row.Item4));
			InvoiceKZSntSourceInfoRow last = InvoiceKZSntSourceInfoRow.GetLastUpdateRow("INBOUND");
			// The resume point is the latest inbound row of this taxpayer (ID 6). The later
			// outbound row and the other TIN's row are ignored.
			Assert.Equal((day.AddHours(1), 6L), (last.LastUpdateDate, last.SntId));
			Assert.True(InvoiceKZSntSourceInfoRow.HasSntSourceInfoRow(day, 5, "INBOUND", Warehouse.Tin));
			// The lookup matches on direction as well as on date, ID and TIN.
			Assert.False(InvoiceKZSntSourceInfoRow.HasSntSourceInfoRow(day, 5, "OUTBOUND", Warehouse.Tin));
		}
	}
}
