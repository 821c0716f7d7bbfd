using System;
using System.Collections.Generic;
using System.Linq;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using Xunit;

namespace InvoiceKazakhstan.Tests {
	/// <summary>The manager's jobs on the warehouse database, up to and after their tax-service calls.</summary>
	public class ManagerTests {
		[Fact]
		public void TheSalesOfTheDayLoadWithMergedSalesAsOneEntry() {
			int good = Warehouse.Good(Warehouse.Unique("Tea"), 12), partner = Warehouse.Partner(Warehouse.Unique("Shop"), "990000000001");
			int single = Warehouse.Sale(partner, (good, 2, 50));
			int first = Warehouse.Sale(partner, (good, 1, 50)), second = Warehouse.Sale(partner, (good, 3, 50));
			using (var db = Warehouse.Open())
				foreach (int src in new[] { first, second })
					db.ExecuteNonQuery("INSERT INTO invoicekzoperationsinfo (AcctID, SrcAcctID, OperType, Date) VALUES (?, ?, 2, ?)", second, src, DateTime.Now);
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			Warehouse.Call(manager, "LoadSaleList");
			Warehouse.Call(manager, "LoadMergedSales");
			var sales = Warehouse.Field<List<MyOperationInfo>>(manager, "sourceSaleList").Where(s => s.Acct >= single).ToList();
			Assert.Equal(new[] { (single, 1, 100.0), (second, 2, 200.0) }, sales.Select(s => (s.Acct, s.OperationRows.Count, s.TotalAmount)).OrderBy(s => s.Acct));
		}

		[Fact]
		public void TheDeliveriesOfTheDayLoad() {
			int good = Warehouse.Good(Warehouse.Unique("Salt"), 12), partner = Warehouse.Partner(Warehouse.Unique("Mill"), "990000000002");
			int acct = Warehouse.Operation(new DeliveryOperation(GlobalData.WHPro), partner, (good, 10, 7));
			InvoiceKZManagerViewModel manager = Warehouse.Manager();
			Warehouse.Call(manager, "LoadDeliveryList");
			MyOperationInfo delivery = Assert.Single(Warehouse.Field<List<MyOperationInfo>>(manager, "sourceDeliveryList"), d => d.Acct == acct);
			Assert.Equal((partner, 70.0), (delivery.PartnerRow.Id, delivery.TotalAmount));
		}
	}
}
