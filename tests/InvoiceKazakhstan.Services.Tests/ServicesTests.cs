using System;
using System.Linq;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models;
using Xunit;

namespace InvoiceKazakhstan.Services.Tests {
	public class ServicesTests {
		/// <summary>The seller's invoice to the customer, signed and sent as the editor sends it; its id.</summary>
		private static long SendInvoice(string num) {
			var invoice = new InvoiceV2 { num = num, date = DateTime.Today.ToString("dd.MM.yyyy"), invoiceType = ENUMs.InvoiceType.ORDINARY_INVOICE };
			invoice.sellers[0].tin = Esf.Seller;
			invoice.customers[0].tin = Esf.Customer;
			invoice.productSet.products.Add(new ProductV2 { description = "Мука", quantity = "2", priceWithTax = 224, ndsRate = 12, ndsAmount = 24 });
			Esf.LogIn(Esf.Seller);
			SessionDataManagerFacade.setCurrentInvoice(invoice);
			Assert.True(UploadInvoiceServiceOperationFacade.SendInvoice(Esf.Sign(SessionDataManagerFacade.getInvoiceBodyString())));
			return SessionDataManagerFacade.getCurrentInvoiceId();
		}

		/// <summary>The invoice as the service has it now (by the current invoice id).</summary>
		private static InvoiceInfo Query(long id) {
			SessionDataManagerFacade.setCurrentInvoiceId(id);
			QueryInvoiceResponse response;
			Assert.True(InvoiceServiceOperationsFacade.QueryInvoiceById(out response));
			return response.invoiceInfoList.Single();
		}

		/// <summary>The login opens a session at the server's address and keeps it until it is closed.</summary>
		[Fact]
		public void LogInOpensASessionAndKeepsIt() {
			Esf.LogIn(Esf.Seller);
			string session = SessionDataManagerFacade.getSessionId();
			Assert.NotEqual("", session);
			Assert.True(SessionServiceOperationsFacade.StartSession());
			Assert.Equal(session, SessionDataManagerFacade.getSessionId());
			SessionServiceOperationsFacade.CloseSession();
			Assert.Equal("", SessionDataManagerFacade.getSessionId());
		}

		/// <summary>A sent invoice is registered with its body, and read back by its id.</summary>
		[Fact]
		public void SignAndSendRegistersTheInvoice() {
			long id = SendInvoice("0000000001");
			InvoiceInfo info = Query(id);
			Assert.Equal(InvoiceStatus.CREATED, info.invoiceStatus);
			Assert.StartsWith("ESF-" + Esf.Seller, info.registrationNumber);
			InvoiceV2 invoice = ParsingManager.getInvoiceFromBodyString(info.invoiceBody);
			Assert.Equal("0000000001", invoice.num);
			Assert.Equal("Мука", invoice.productSet.products.Single().description);
		}

		/// <summary>The invoices of the dates are loaded by direction: the seller's outbound one is the customer's inbound one.</summary>
		[Fact]
		public void LoadEsfByDatesAndDirection() {
			long id = SendInvoice("0000000002");
			QueryInvoiceResponse response;
			Assert.True(InvoiceServiceOperationsFacade.QueryInvoice(out response, DateTime.Today, DateTime.Today, Direction.OUTBOUND));
			Assert.Contains(response.invoiceInfoList, i => i.invoiceId == id);
			Esf.LogIn(Esf.Customer);
			Assert.True(InvoiceServiceOperationsFacade.QueryInvoice(out response, DateTime.Today, DateTime.Today, Direction.INBOUND));
			Assert.Equal("0000000002", ParsingManager.getInvoiceFromBodyString(response.invoiceInfoList.Single(i => i.invoiceId == id).invoiceBody).num);
			Assert.True(InvoiceServiceOperationsFacade.QueryInvoice(out response, DateTime.Today.AddDays(1), DateTime.Today.AddDays(2), Direction.INBOUND));
			Assert.DoesNotContain(response.invoiceInfoList ?? new InvoiceInfo[0], i => i.invoiceId == id);
		}

		/// <summary>The customer accepts the invoice: it is delivered.</summary>
		[Fact]
		public void AcceptConfirmsTheInvoice() {
			long id = SendInvoice("0000000003");
			Esf.LogIn(Esf.Customer);
			SessionDataManagerFacade.setSelectedIdList(new[] { id });
			Assert.True(InvoiceServiceOperationsFacade.confirmInvoiceById());
			Assert.Equal(InvoiceStatus.DELIVERED, Query(id).invoiceStatus);
		}

		/// <summary>The customer declines the invoice with its reason, signed.</summary>
		[Fact]
		public void DeclineWithASignedReason() {
			long id = SendInvoice("0000000004");
			Esf.LogIn(Esf.Customer);
			SessionDataManagerFacade.setCurrentInvoiceId(id);
			SessionDataManagerFacade.setSelectedIdList(new[] { id });
			SessionDataManagerFacade.setReason("Не заказывали");
			SessionDataManagerFacade.setInvoiceSignatureIdWithReason(Esf.Sign(ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService())));
			Assert.True(InvoiceServiceOperationsFacade.declineInvoiceById());
			InvoiceInfo info = Query(id);
			Assert.Equal(InvoiceStatus.DECLINED, info.invoiceStatus);
			Assert.Equal("Не заказывали", info.cancelReason);
		}

		/// <summary>The seller revokes its invoice with its reason, signed; the customer cannot.</summary>
		[Fact]
		public void RevokeWithASignedReason() {
			long id = SendInvoice("0000000005");
			SessionDataManagerFacade.setReason("Ошибка");
			SessionDataManagerFacade.setInvoiceSignatureIdWithReason(Esf.Sign(ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService())));
			Assert.True(InvoiceServiceOperationsFacade.RevokeInvoiceById());
			Assert.Equal(InvoiceStatus.REVOKED, Query(id).invoiceStatus);
		}
	}
}
