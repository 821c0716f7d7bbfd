/*
 * Runs the delta export once at program start over the seeded December sale, delivery and
 * payments, then reads the files it leaves in a new folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using Xunit;

namespace TelbebexUtilityCenter.Tests {
	public class ExportDeltaProTests {
		private const string Type = "ExportDeltaPro.ExportDeltaPro";

		/// <summary>
		/// The period covers December 2026, the date of every seeded operation and payment.
		/// </summary>
		private static (string, string)[] Settings(string folder, string startType) => new[] {
			("AutoStart", "True"), ("GlobalExchangeFolder", folder), ("StartTypeGetData", startType),
			("OptionList", "Продажби;Доставки;Плащания;"), ("OptionList1", "Стандартен;"),
			("StartDate", "12/01/2026 00:00:00"), ("EndDate", "12/31/2026 00:00:00"),
			("StringOption0", "401"), ("StringOption1", "411"), ("StringOption3", "501"), ("StringOption8", "4531"), ("StringOption9", "4532"),
			("GoodsIDField", "Catalog1"), ("GoodsIDField1", "Catalog1"),
		};

		[Fact]
		public void StartedWithTheProgramItWritesSalesPurchasesAndPayments() {
			string folder = Warehouse.NewFolder();
			Warehouse.NewSettingsFile(Warehouse.ServerSection("1", Type, Settings(folder, "OnlyOnce")));
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();

			string[] files = Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(f => f).ToArray();
			Assert.Equal(new[] { "Доставки", "Плащания", "Продажби" }, files.Select(f => f.Substring(0, f.IndexOf('_'))));
			XNamespace ns = "urn:Transfer";
			// files[2] is the sales file, because sorting puts Продажби last. Its 36.00 is 3 × (10
			// + 2 VAT).
			XElement sale = XDocument.Load(Path.Combine(folder, files[2])).Root.Descendants(ns + "Accounting").Single();
			Assert.Equal("Client Ltd", sale.Element(ns + "Company").Attribute("Name").Value);
			Assert.Contains(sale.Descendants(ns + "AccountingDetail"), d => d.Attribute("Amount").Value == "36.00");
			// OnlyOnce leaves the server stopped once the export is done.
			Assert.False(ServerHost.Servers[0].Started);
		}
	}
}
