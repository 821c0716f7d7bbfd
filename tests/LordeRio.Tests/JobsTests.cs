/*
 * Runs the communicator's jobs against the Vsdc server helper and the warehouse: device
 * initialisation, import approval, purchase approval, stock movements and branch records. Each
 * test opens with Vsdc.Connect for a fresh taxpayer TIN, then drives view models and wrappers that
 * need no WPF, then calls the API clients held in SD. Data the server would hold is seeded through
 * Vsdc.Put, and what it kept is read back through Vsdc.Taxpayer. Warehouse rows are written either
 * by the warehouse operations or by direct SQL through Vsdc.Open.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Dto;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheCustomers;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheInsurances;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheUsers;
using LordeRio.Infrastructure.Models.JSON.Imports.UpdateImportItems;
using LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;
using LordeRio.Models.Dto.SaveBranchCustomer;
using LordeRio.Models.Dto.SaveBranchInsurance;
using LordeRio.Models.Dto.SaveBranchUser;
using LordeRio.Models.Dto.SaveStockItems;
using LordeRio.Models.WrapModel.SaveBranchCustomer;
using LordeRio.Models.WrapModel.SaveBranchInsurance;
using LordeRio.Models.WrapModel.SaveBranchUser;
using LordeRio.Models.WrapModel.SaveStockItems;
using LordeRio.Models.WrapModel.SelectPurchases;
using LordeRio.Models.Wrapper.SaveBranchCustomer;
using LordeRio.Models.Wrapper.SaveBranchInsurance;
using LordeRio.Models.Wrapper.SaveBranchUser;
using LordeRio.Models.Wrapper.SaveStockItems;
using LordeRio.ViewModels;
using LordeRio.ViewModels.Wrapper.NewPurchase;
using Telbebex.Data;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using Xunit;
using static Telbebex.Common.CommonModule;

namespace LordeRio.Tests {
	/// <summary>
	/// Each job of the communicator through the code it runs on that needs no WPF: the lists and
	/// forms it starts from, the warehouse and the clients of the country's controller (the
	/// VSDC stand-in).
	/// </summary>
	public class JobsTests {
		[Fact]
		public async Task TheControllerTakesTheDeviceOnceThenKnowsItAndRefusesAnother() {
			// The Utility Center passes over the server where its WPF window can't be loaded (Mono).
			ServerHost.FindServerTypes(AppDomain.CurrentDomain.BaseDirectory);
			// The log file records the device server type found in the base directory.
			Assert.Contains("LordeRio.BRIREVAN_VSDC_DeviceServer", File.ReadAllText(TelbebexUtilityCenter.Managers.Logger.LogFileName));
			string tin = await Vsdc.Connect();
			// A second init with the device already taken answers "902" and returns the same TIN.
			var again = await SD.InitializationApiClient.SelectInitInfoAsync(new InitInfoRequest { Tin = tin, BranchId = "00", DvcSrlNo = "DVC" + tin });
			Assert.Equal(("902", tin), (again.ResultCode, again.Data.Info.Tin));
			var zambia = new InitializationApiClientZM(new HttpApiService(new HttpClient()), new JsonSerializerService(), Vsdc.Url);
			// A client built for another country but pointed at the same URL is answered "901" for
			// a different serial number.
			Assert.Equal("901", (await zambia.SelectInitInfoAsync(new InitInfoRequest { Tin = tin, BranchId = "00", DvcSrlNo = "another" })).ResultCode);
			// Each request path is written to Communication_log.txt in the working directory.
			Assert.Contains("initializer/selectInitInfo", File.ReadAllText("Communication_log.txt"));
			// No controller at the address: the start's catch gets the reason.
			var none = new InitializationApiClientKE(new HttpApiService(new HttpClient()), new JsonSerializerService(), "http://127.0.0.1:9/");
			// Port 9 on loopback has no listener, so the call throws rather than returning a
			// result code.
			await Assert.ThrowsAnyAsync<Exception>(() => none.SelectInitInfoAsync(new InitInfoRequest { Tin = tin, BranchId = "00", DvcSrlNo = "DVC" + tin }));
		}

		[Fact]
		public async Task AnImportedItemIsListedTakenInByADeliveryOfANewGoodAndApproved() {
			string tin = await Vsdc.Connect();
			// One import is seeded in the server's loose JSON; task, sequence and package reappear
			// in the list below.
			Vsdc.Put(tin, "imports", "[{taskCd:'4711', dclDe:'20261201', itemSeq:1, hsCd:'09011100', itemNm:'Coffee beans', pkg:10, imptItemSttsCd:'2'}]");
			Vsdc.Put(tin, "itemClasses", "[{itemClsCd:'5020230100', itemClsNm:'Coffee'}]");
			var imports = new ImportItemsViewModel();
			await imports.LoadAsync();
			SelectImportItemsDto item = Assert.Single(imports.ImportItems);
			Assert.Equal(("4711", 1u, 10m), (item.TaskCode, item.ItemSequence.Value, item.Package.Value));
			// Item classes show as code and name; the warehouse objects and operators must include
			// ID 1, which the delivery below uses.
			Assert.Equal("5020230100 Coffee", string.Join(";", imports.ItemClasses.Select(c => c.ItemCode + " " + c.ItemName)));
			Assert.Contains(imports.WhObjects, o => o.Id == 1);
			Assert.Contains(imports.Operators, o => o.Id == 1);

			// The new good and its delivery as the approval writes them (AddDeliveryToDB).
			WarehousePro wh = GlobalData.WHPro;
			// GroupID −1 and VAT group 1 are the values this test writes for the new good.
			wh.goods.Good = new TGood { Name = item.ItemName, Measure1 = "pcs", Type = GoodType.gtNormal, VATGroupID = 1, GroupID = -1, PriceOut2 = 12.5 };
			Assert.True(wh.goods.Validate());
			wh.goods.Add(true);
			int good = wh.goods.Good.ID;
			// The catalog code holds the good ID padded to seven digits between dash-separated
			// parts; the approval below splits it apart again.
			SD.WhDataService.UpdateGoodsCatalog1(good, $"RW-2-NT-U-{good:0000000}-5020230100");
			var delivery = new DeliveryOperation(wh);
			delivery.baseOperation.PartnerID = 1;
			delivery.baseOperation.ObjectID = 1;
			// The delivery of 4 at 12.5 goes to partner 1 and object 1, and the store then holds
			// 4.
			Assert.True(delivery.AddByID(good, 4, 12.5, 0, 12.5) && delivery.Save());
			using (Database db = Vsdc.Open())
				Assert.Equal("4 12.5 12.5 4", string.Join(" ", db.ExecuteDataset("SELECT o.Qtty, o.PriceIn, o.PriceOut, s.Qtty FROM operations o " +
					"JOIN store s ON s.GoodID = o.GoodID WHERE o.OperType = 1 AND o.GoodID = ?", good).Tables[0].Rows[0].ItemArray));

			// With the catalog split at '-', the first five parts, concatenated, form the item
			// code and the sixth is the classification code.
			string[] catalog = SD.WhDataService.GetGoodsById(good).Catalog1.Split('-');
			var approval = await SD.ImportsApiClient.UpdateImportItemsAsync(new UpdateImportItemRequest {
				Tin = tin, BranchId = "00", TaskCode = item.TaskCode, DeclarationDate = item.DeclarationDate, HSCode = item.HSCode, ItemSequence = 1,
				ImportItemStatusCode = ImportItemStatusValueObject.Approved.Code, ItemCode = string.Join("", catalog.Take(5)), ItemClassificationCode = catalog[5],
				ModifierId = SD.ModifierID, ModifierName = SD.ModifierName });
			Assert.Equal("000", approval.ResultCode);
			var declared = Vsdc.Taxpayer(tin)["imports"][0];
			// The server keeps the import with status "3", the code that Approved sent, the item
			// code with the dashes removed, and the class code.
			Assert.Equal(("3", $"RW2NTU{good:0000000}", "5020230100"), ((string)declared["imptItemSttsCd"], (string)declared["itemCd"], (string)declared["itemClsCd"]));
		}

		[Fact]
		public async Task ASuppliersSaleToTheTaxpayerIsListedWithItsWarehouseDeliveryAndSentAsApprovedPurchase() {
			string tin = await Vsdc.Connect(), supplier = Vsdc.NewTin();
			// The supplier's sale to the taxpayer as the server holds it: invoice 77, one line of
			// 2 × 50 with 18 tax on a taxable 100.
			Vsdc.Put(supplier, "sales", $"[{{tin:'{supplier}', bhfId:'00', invcNo:77, custTin:'{tin}', rcptTyCd:'1', pmtTyCd:'1', salesDt:'20261201', totItemCnt:1, " +
				"taxblAmtB:100, taxRtB:18, taxAmtB:18, totTaxblAmt:100, totTaxAmt:18, totAmt:100, receipt:{trdeNm:'Supplier Ltd'}, itemList:[{itemSeq:1, " +
				"itemCd:'RW2NTU0000001', itemClsCd:'5020230100', itemNm:'Coffee', pkgUnitCd:'NT', pkg:1, qtyUnitCd:'U', qty:2, prc:50, splyAmt:100, dcRt:0, " +
				"dcAmt:0, taxTyCd:'B', taxblAmt:100, taxAmt:18, totAmt:100}]}]");
			int acct;
			using (Database db = Vsdc.Open()) {
				db.ExecuteNonQuery("INSERT INTO partners (Company, Bulstat) VALUES ('Supplier Ltd', ?)", supplier);
				int partner = Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM partners"));
				// The next free operation number, 1 when the table is empty, becomes the
				// delivery's Acct.
				acct = Convert.ToInt32(db.ExecuteScalar("SELECT COALESCE(MAX(Acct), 0) + 1 FROM operations"));
				db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty) VALUES (1, ?, 1, ?, 1, 2)", acct, partner);
				// The documents row with invoice number 77 is what ties the warehouse delivery to
				// the supplier's invoice 77.
				db.ExecuteNonQuery("INSERT INTO documents (Acct, OperType, InvoiceNumber) VALUES (?, 1, '77')", acct);
			}
			var purchases = new PurchasesViewModel();
			await purchases.LoadAsync();
			SelectPurchases purchase = Assert.Single(purchases.Purchases);
			// The purchase is found stored in the warehouse under that Acct and not yet approved.
			Assert.Equal(("Supplier Ltd", 77L, (long?)acct, true, false), (purchase.SupplierName, purchase.SupplierInvoiceNumber, purchase.Acct, purchase.IsStored, purchase.IsApproved));

			NewPurchaseRWWrapper approval = purchases.ToNewPurchase(purchase);
			Assert.True(approval.IsValid);
			// The approval takes the warehouse Acct as its invoice number and tax type B with 18
			// tax from the supplier's sale.
			Assert.Equal(((long?)acct, "B", 18m), (approval.InvoiceNumber, approval.ItemList[0].TaxationType.Code, approval.TaxAmtB.Value));
			var sent = await SD.TransactionsPurchaseApiClient.SavePurchaseAsync(new SavePurchaseRequest {
				Tin = tin, BranchId = "00", InvoiceNumber = approval.InvoiceNumber.Value, SupplierTin = supplier, SupplierInvoiceNumber = 77,
				PurchaseStatusCode = approval.PurchaseStatus.Code, TotalAmount = approval.TotalAmount });
			Assert.Equal("000", sent.ResultCode);
			// The server stores the purchase status as "2".
			Assert.Equal("2", (string)Vsdc.Taxpayer(tin)["purchases"][0]["pchsSttsCd"]);
			// The approval's receipt row, as the view model writes it, shows the purchase approved.
			using (Database db = Vsdc.Open())
				db.ExecuteNonQuery("INSERT INTO ecrreceipts (OperType, Acct, ReceiptID, ReceiptType, ECRID, Description) VALUES (1, ?, '77', 11, ?, 'Approved Purchase')", acct, supplier);
			await purchases.LoadAsync();
			Assert.True(purchases.Purchases.Single().IsApproved);
		}

		[Fact]
		public async Task AStockMovementAddsUpItsItemsAndIsSent() {
			string tin = await Vsdc.Connect();
			var movement = new SaveStockItemsRWWrapper(new SaveStockItemsRWWrapModel(new SaveStockItemsDto {
				Tin = SD.TIN, BranchId = SD.BranchID, RegistrantId = SD.RegistrantID, RegistrantName = SD.RegistrantName,
				ModifierId = SD.ModifierID, ModifierName = SD.ModifierName, ItemList = new List<SaveStockItemInformationDto>() }));
			var item = new SaveStockItemInfoRWWrapper(new SaveStockItemInfoRWWrapModel(new SaveStockItemInformationDto { ItemSequence = 1 }));
			movement.ItemList.Add(item);
			item.UnitQuantity = 3;
			item.UnitPrice = 100;
			item.TaxationType = TaxTypeRWValueObject.B;
			movement.RecalcTotalValues();
			// 3 × 100 = 300 taxable; type B tax is 54, 18% of 300; the total stays 300, so the tax
			// is not added on top.
			Assert.Equal((300m, 54m, 300m), (movement.TotalTaxableAmount.Value, movement.TotalTaxAmount.Value, movement.TotalAmount.Value));
			// Totals alone do not make the movement valid; the item and header fields set below
			// are also needed.
			Assert.False(movement.IsValid);
			item.ItemClassificationCode = "5020230100";
			item.ItemName = "Coffee";
			item.PackagingUnit = PackagingUnitCodeValueObject.Create(PackagingUnitCode.NT);
			item.PackageQuantity = 1;
			item.QuantityUnit = UnitOfQuantityCodeValueObject.Create("U");
			item.DiscountAmount = 0;
			// Both numbers are set to the same value.
			movement.StoredAndReleasedNumber = movement.OriginalStoredAndReleasedNumber = 5;
			movement.RegistrationType = RegistrationTypeValueObject.Manual;
			movement.StoredAndReleasedType = StockInOutTypeValueObject.Create(StockInOutType.AdjustmentOut);
			movement.OccurredDate = new DateTime(2026, 12, 1);
			Assert.True(movement.IsValid);

			var sent = await SD.StockApiClient.SaveStockItemsAsync(new SaveStockRequest {
				Tin = movement.Tin, BranchId = movement.BranchId, StoredAndReleasedNumber = movement.StoredAndReleasedNumber,
				StoredAndReleasedTypeCode = movement.StoredAndReleasedType.Code, TotalAmount = movement.TotalAmount,
				ItemList = new List<SaveStockItemInformation> { new SaveStockItemInformation { ItemName = item.ItemName, TaxationTypeCode = item.TaxationType.Code, TaxAmount = item.TaxAmount } } });
			Assert.Equal("000", sent.ResultCode);
			var kept = Vsdc.Taxpayer(tin)["stockMovements"][0];
			// AdjustmentOut is kept as "16", with the total and the item's tax type and tax
			// carried through.
			Assert.Equal(("16", 300m, "B", 54m), ((string)kept["sarTyCd"], (decimal)kept["totAmt"], (string)kept["itemList"][0]["taxTyCd"], (decimal)kept["itemList"][0]["taxAmt"]));
		}

		[Fact]
		public async Task ABranchUserInsuranceAndCustomerAreSentOnceTheirFormsAreValid() {
			string tin = await Vsdc.Connect();
			var user = new SaveBranchUserWrapper(new SaveBranchUserWrapModel(new SaveBranchUserDto { Tin = tin, BranchId = "00", UsedYesNo = "Y" }));
			var insurance = new SaveBranchInsuranceWrapper(new SaveBranchInsuranceWrapModel(new SaveBranchInsuranceDto { Tin = tin, BranchId = "00", UsedYesNo = "Y" }));
			var customer = new SaveBranchCustomerWrapper(new SaveBranchCustomerWrapModel(new SaveBranchCustomerDto { Tin = tin, BranchId = "00", UsedYesNo = "Y" }));
			// With only TIN, branch and the used flag set, none of the three forms is valid.
			Assert.False(user.IsValid || insurance.IsValid || customer.IsValid);
			(user.UserId, user.UserName, user.Password) = ("cashier", "Ann", "secret");
			(insurance.InsuranceCode, insurance.InsuranceName, insurance.PremiumRate) = ("RSSB", "Health", 10u);
			(customer.CustomerNumber, customer.CustomerTin, customer.CustomerName) = ("C1", "123456789", "Buyer Ltd");
			Assert.True(user.IsValid && insurance.IsValid && customer.IsValid);
			// A TIN one digit short makes the customer form invalid with the nine-digit message;
			// it is restored before sending.
			customer.Tin = tin.Substring(1);
			Assert.Equal((false, "Please enter a valid TIN that is 9 digits long"), (customer.IsValid, customer.GetErrors("Tin").Cast<string>().Single()));
			customer.Tin = tin;

			// UsedYesNo is a bool on the wrapper and is sent as "Y" or "N".
			Assert.Equal("000", (await SD.BranchesApiClient.SaveBrancheUsersAsync(new SaveBranchUserRequest { Tin = user.Tin, BranchId = user.BranchId, UserID = user.UserId, UserName = user.UserName, Password = user.Password, UsedYesNo = user.UsedYesNo ? "Y" : "N" })).ResultCode);
			Assert.Equal("000", (await SD.BranchesApiClient.SaveBrancheInsurancesAsync(new SaveBranchInsuranceRequest { Tin = insurance.Tin, BranchId = insurance.BranchId, InsuranceCode = insurance.InsuranceCode, PremiumRate = insurance.PremiumRate })).ResultCode);
			Assert.Equal("000", (await SD.BranchesApiClient.SaveBrancheCustomersAsync(new SaveBranchCustomerRequest { Tin = customer.Tin, BranchId = customer.BranchId, CustomerNumber = customer.CustomerNumber, CustomerTIN = customer.CustomerTin })).ResultCode);
			var kept = Vsdc.Taxpayer(tin);
			// The server kept the user ID, the "Y" flag, the rate of 10 and the customer TIN.
			Assert.Equal(("cashier", "Y", 10, "123456789"), ((string)kept["users"][0]["userId"], (string)kept["users"][0]["useYn"], (int)kept["insurances"][0]["isrcRt"], (string)kept["customers"][0]["custTin"]));
		}
	}
}
