using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Reflection;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.SntWebService;
using InvoiceKazakhstan.TaxpayerStoreWebService;
using InvoiceKazakhstan.UFormWebService;
using InvoiceKazakhstan.VstoreBalanceWebService;
using Telbebex.Data;
using TelbebexUtilityCenter;
using Xunit;

namespace InvoiceKazakhstan.Services.Tests {
	public class ServicesTests {
		/// <summary>Waits up to 10 s for the command's work (its closing message box needs WPF, which Mono lacks).</summary>
		private static void Await(Func<bool> done) {
			for (int i = 0; i < 100 && !done(); i++)
				System.Threading.Thread.Sleep(100);
			Assert.True(done());
		}

		/// <summary>The seller's invoice to the customer, signed and sent by the invoice window's send command; its id.</summary>
		private static long SendInvoice(string num, ProductV2 product = null, string deliveryDocNum = null) {
			var invoice = new InvoiceV2 { num = num, date = DateTime.Today.ToString("dd.MM.yyyy"), invoiceType = ENUMs.InvoiceType.ORDINARY_INVOICE, deliveryDocNum = deliveryDocNum };
			invoice.sellers[0].tin = Esf.Seller;
			invoice.customers[0].tin = Esf.Customer;
			invoice.productSet.products.Add(product ?? new ProductV2 { description = "Мука", quantity = "2", priceWithTax = 224, ndsRate = 12, ndsAmount = 24 });
			Esf.LogIn(Esf.Seller);
			var window = new InvoiceViewModel(new MyInvoiceInfo { invoice = invoice, invoiceStatus = InvoiceStatus.DRAFT }, new InvoiceService.Criteria());
			window.CreateInvoiceCommand.Execute(null);
			Await(() => window.InvoiceId != 0);
			Assert.Equal(InvoiceStatus.CREATED, window.InvoiceInfo.invoiceStatus);
			return window.InvoiceId;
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
			var window = new InvoiceViewModel(new MyInvoiceInfo { invoiceStatus = InvoiceStatus.CREATED }, new InvoiceService.Criteria()) { InvoiceId = id };
			window.ConfirmInvoiceCommand.Execute(null);
			Await(() => window.InvoiceInfo.invoiceStatus == InvoiceStatus.DELIVERED);
			Assert.Equal(InvoiceStatus.DELIVERED, Query(id).invoiceStatus);
		}

		/// <summary>The customer declines the invoice with its reason, signed (the decline command's work after its reason dialog).</summary>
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

		/// <summary>The seller revokes its invoice with its reason, signed (the revoke command's work after its reason dialog).</summary>
		[Fact]
		public void RevokeWithASignedReason() {
			long id = SendInvoice("0000000005");
			SessionDataManagerFacade.setReason("Ошибка");
			SessionDataManagerFacade.setInvoiceSignatureIdWithReason(Esf.Sign(ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService())));
			Assert.True(InvoiceServiceOperationsFacade.RevokeInvoiceById());
			Assert.Equal(InvoiceStatus.REVOKED, Query(id).invoiceStatus);
		}
	
		/// <summary>The seller's SNT of a good to the customer, sent by the SNT editor's send command (signed there).</summary>
		private static SntUploadAccepted SendSnt(string number, string good, double quantity) {
			var snt = new SntV1 { number = number, date = DateTime.Today.ToString("dd.MM.yyyy"), sntType = SntType.PRIMARY_SNT };
			snt.seller.tin = Esf.Seller;
			snt.customer.tin = Esf.Customer;
			snt.productSet.whProducts.Add(new WhProduct { productName = good, tnvedCode = "1101001000", measureCode = "166", quantity = quantity, priceWithTax = 112 * quantity });
			Esf.LogIn(Esf.Seller);
			var editor = new SntViewModel(new MySntInfo(snt) { IsNewSnt = true }, false);
			editor.SendSntCommand.Execute(null);
			// The command ends with a message box, which Mono lacks: the SNT is sent when it has its id.
			for (int i = 0; i < 100 && editor.SelectedSnt.sntId == 0; i++)
				System.Threading.Thread.Sleep(100);
			Assert.NotEqual(0, editor.SelectedSnt.sntId);
			return new SntUploadAccepted { id = editor.SelectedSnt.sntId, registrationNumber = editor.SelectedSnt.registrationNumber };
		}

		/// <summary>A sent SNT is registered, read back by its id, and loaded by the customer as inbound.</summary>
		[Fact]
		public void SignAndSendSntThenLoadIt() {
			SntUploadAccepted accepted = SendSnt("000000000110", "Сахар", 3);
			QuerySntResponse byId;
			Assert.True(SntWebServiceOperationFacade.QuerySntById(out byId, new[] { accepted.id }));
			Assert.Equal(accepted.registrationNumber, byId.sntInfoList.Single().registrationNumber);
			Esf.LogIn(Esf.Customer);
			SntQueryUpdatesResponse updates;
			Assert.True(SntWebServiceOperationFacade.queryUpdate(out updates, DateTime.Today, Direction.INBOUND));
			SntInfo info = updates.sntInfoList.Single(s => s.sntId == accepted.id);
			Assert.Equal("000000000110", ParsingManager.getSntFromBodyString(info.documentInfo.sntBody).number);
			Assert.True(SntWebServiceOperationFacade.queryUpdate(out updates, DateTime.Today, Direction.OUTBOUND));
			Assert.DoesNotContain(updates.sntInfoList ?? new SntInfo[0], s => s.sntId == accepted.id);
		}

		/// <summary>The journal of universal forms holds the form the taxpayer sent, with its body.</summary>
		[Fact]
		public void LoadUForms() {
			Esf.LogIn(Esf.Seller);
			var uform = new UFormV1 { number = "UF-1", date = DateTime.Today.ToString("dd.MM.yyyy"), type = euFormType.WRITE_OFF, senderTin = Esf.Seller };
			// Sent by the module's UForm client (no job of the module sends one).
			var client = (UFormWebServiceClient)typeof(UFormWebServiceOperationsFacade).GetMethod("getServiceClient", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
			UploadUFormResponse uploaded = client.uploadUForm(new UploadUFormRequest { sessionId = SessionDataManagerFacade.getSessionId(), x509Certificate = SessionDataManagerFacade.getX509SignCertificate(),
				uFormInfoList = new[] { new UFormUploadInfo { uFormBody = ParsingManager.ToXml(uform), signature = Esf.Sign(ParsingManager.ToXml(uform)) } } });
			UFormQueryUpdatesResponse response;
			Assert.True(UFormWebServiceOperationsFacade.queryUpdates(out response, DateTime.Today, 0, 1000));
			UFormInfo info = response.uFormInfoList.Single(u => u.uFormId == uploaded.acceptedList.Single().id);
			Assert.Equal("UF-1", ParsingManager.getUFormFromBodyString(info.uFormBody).number);
		}

		/// <summary>
		/// The virtual warehouse: the taxpayer's store holds the goods that came in by SNT, with
		/// their balance, and the income is among the balance updates.
		/// </summary>
		[Fact]
		public void VirtualWarehouseStoresBalancesAndUpdates() {
			string good = "Рис " + Guid.NewGuid().ToString("N").Substring(0, 6);
			string registrationNumber = SendSnt("000000000310", good, 5).registrationNumber;
			Esf.LogIn(Esf.Customer);
			SessionDataManagerFacade.refreshStores();
			TaxpayerStore[] stores = SessionDataManagerFacade.getStores();
			var collection = new ObservableCollection<TaxpayerStore>();
			SessionDataManagerFacade.getAllStores(stores, collection);
			Assert.Equal(5, collection.Single().products.Single(p => p.name == good).quantity);
			BalanceQueryUpdatesResponse updates;
			Assert.True(VstoreBalanceWebServiceOperationFacade.QueryUpdates(out updates, 0, 100, DateTime.Today, BalanceUpdatesDirection.INCOME));
			Assert.Equal(registrationNumber, updates.updates.Single(u => u.name == good).movementDoc);
		}

		/// <summary>The documents the manager loads for its period and direction (LoadInvoices, LoadSnts).</summary>
		private static List<T> Load<T>(InvoiceKZManagerViewModel manager, string method) =>
			(List<T>)typeof(InvoiceKZManagerViewModel).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(manager, null);

		/// <summary>
		/// The declaration balances: the declared lines of an ESF come in (a new balance, then
		/// added to), and an ESF of a sale without SNT ("NON SNT") writes them off; another ESF does not.
		/// </summary>
		[Fact]
		public void DeclarationBalancesComeInByEsfAndAreWrittenOffByAnEsfWithoutSnt() {
			string good = "Кофе " + Guid.NewGuid().ToString("N").Substring(0, 6), declaration = Guid.NewGuid().ToString("N").Substring(0, 12);
			ProductV2 Line(string quantity) => new ProductV2 { description = good, quantity = quantity, priceWithTax = 100, productDeclaration = declaration, productNumberInDeclaration = "1" };
			long bought = SendInvoice("0000000006", Line("10.5")), sold = SendInvoice("0000000007", Line("4"), "NON SNT");
			GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2) VALUES (?, ?, ?)", good, good, good);
			GlobalData.WHPro.goods.Load(true);
			string balance = SessionDataManagerFacade.getGoodIdByName(good) + " ";
			string Balance() {
				using (var db = new Database(Esf.Server, "root", "telbebex", Esf.Name, Database.DatabaseTypes.MSSQL))
					return string.Join("; ", db.ExecuteDataset("SELECT GoodID, Qtty FROM invoicekzdeclarationsinfo WHERE DeclarationNumberForSnt = ?", declaration).Tables[0].Rows.Cast<DataRow>().Select(r => r[0] + " " + r[1]));
			}
			InvoiceKZManagerViewModel manager = Esf.Manager(Esf.Customer);
			manager.Direction = ENUMs.Direction.INBOUND;
			// Each command ends in a message box (WPF's, not to be had here), which leaves it loading.
			void Run(long id, RelayCommand command) {
				manager.IsLoading = false;
				manager.SelectedInvoice = Load<MyInvoiceInfo2>(manager, "LoadInvoices").Single(i => i.invoiceId == id);
				manager.SelectedInvoice.whNumber = "1"; // linked to its delivery or sale
				Assert.True(command.CanExecute(null));
				command.Execute(null);
			}
			Run(bought, manager.AddDeclarationInfoCommand);
			Await(() => Balance() == balance + "10.5");
			Run(bought, manager.AddDeclarationInfoCommand);
			Await(() => Balance() == balance + "21");
			Run(bought, manager.WriteOffDeclarationInfoCommand);
			Assert.False(manager.IsLoading);
			Esf.LogIn(Esf.Seller);
			manager.Direction = ENUMs.Direction.OUTBOUND;
			Run(sold, manager.WriteOffDeclarationInfoCommand);
			Await(() => Balance() == balance + "17");
		}

		/// <summary>The ESF of an SNT the seller sent: the SNT queried by its id, the invoice built from it, numbered after it.</summary>
		[Fact]
		public void AnEsfIsBuiltFromTheSntTheSellerSent() {
			SntUploadAccepted sent = SendSnt("000000000510", "Гречка", 4);
			InvoiceKZManagerViewModel manager = Esf.Manager(Esf.Seller);
			manager.SelectedSnt = Load<MySntInfo>(manager, "LoadSnts").Single(s => s.sntId == sent.id);
			manager.CreateInvoiceOnSntCommand2.Execute(null);
			Await(() => SessionDataManagerFacade.getSelectedMyInvoiceInfo() != null);
			InvoiceV2 esf = SessionDataManagerFacade.getSelectedMyInvoiceInfo().Invoice;
			Assert.Equal(("00000000051011", sent.registrationNumber, Esf.Seller, Esf.Customer), (esf.num, esf.deliveryDocNum, esf.sellers[0].tin, esf.customers[0].tin));
			WhProduct line = esf.productSet.whProducts.Single();
			Assert.Equal(("Гречка", 4.0, 448.0), (line.productName, line.quantity, line.priceWithTax));
		}

		/// <summary>The seller's invoice as the seller's manager loads it back, with the manager.</summary>
		private static (InvoiceKZManagerViewModel, MyInvoiceInfo2) Loaded(string num) {
			long id = SendInvoice(num);
			InvoiceKZManagerViewModel manager = Esf.Manager(Esf.Seller);
			manager.Direction = ENUMs.Direction.OUTBOUND;
			return (manager, Load<MyInvoiceInfo2>(manager, "LoadInvoices").Single(i => i.invoiceId == id));
		}

		/// <summary>A loaded ESF holds the one seller and customer it was sent with, and its customer's warehouse partner is found by TIN.</summary>
		[Fact]
		public void ALoadedEsfHoldsItsPartiesAndFindsItsPartnerByTin() {
			MyInvoiceInfo2 esf = Loaded("0000000008").Item2;
			GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO partners (Company, Company2, Bulstat, Address, GroupID, UserID, UserRealTime) VALUES ('Покупатель', 'Покупатель', ?, '', 1, 1, ?)", Esf.Customer, DateTime.Now);
			SessionDataManagerFacade.FillPartner(esf);
			Assert.Equal((Esf.Seller, Esf.Customer, true), (esf.Invoice.sellers.Single().tin, esf.Invoice.customers.Single().tin, esf.Partner.Id > 0));
		}

		/// <summary>The fixed ESF of a loaded one, sent by its editor's send command, is registered for its seller and gets its status.</summary>
		[Fact]
		public void AFixedEsfOfALoadedOneIsRegisteredForItsSeller() {
			var (manager, esf) = Loaded("0000000009");
			manager.SelectedInvoice = esf;
			esf.whNumber = "1"; // linked to its sale
			manager.IsLoading = false;
			manager.CreateFixedInvoiceCommand.Execute(null);
			// The editor is made as the manager makes it on its dispatcher (not reached under Mono).
			Await(() => esf.registrationNumber == "");
			new InvoiceViewModel2(esf).SendInvoiceCommand.Execute(null);
			Await(() => esf.invoiceStatus == InvoiceStatus.CREATED && !esf.IsNewInvoice);
			Assert.Equal(Esf.Seller, ParsingManager.getInvoiceFromBodyString(Query(esf.invoiceId).invoiceBody).sellers.Single().tin);
		}

		/// <summary>The mirror tables are synchronised at login for a taxpayer that has sent nothing (no outbound documents).</summary>
		[Fact]
		public void TheMirrorSyncCompletesWithAnEmptyDirection() {
			InvoiceKZManagerViewModel manager = Esf.Manager(Esf.Customer);
			Assert.True(manager.SntSourceInfoTable_UpdateComplete && manager.EsfSourceInfoTable_UpdateComplete && manager.UFormSourceInfoTable_UpdateComplete);
		}
	}
}
