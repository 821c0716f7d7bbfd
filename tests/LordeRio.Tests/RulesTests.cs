/*
 * Checks model rules without a server or database: the line and total VAT sums of purchases and
 * sales, the change tracking of the form wrappers and how an item code is put together. The
 * private helper builds a purchase wrapper and appends one item wrapper per given line. Each test
 * builds its own objects, so the tests share no state.
 */
using System.Collections.Generic;
using System.Linq;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models;
using LordeRio.Models.Dto;
using LordeRio.Models.Dto.SaveSale;
using LordeRio.Models.Dto.SaveStockItems;
using LordeRio.Models.WrapModel.NewPurchase;
using LordeRio.Models.WrapModel.NewSale;
using LordeRio.Models.WrapModel.SaveStockItems;
using LordeRio.Models.Wrapper.NewSale;
using LordeRio.Models.Wrapper.SaveStockItems;
using LordeRio.ViewModels.Wrapper.NewPurchase;
using Xunit;

namespace LordeRio.Tests {
	/// <summary>The rules the jobs rest on: the VAT totals, the change tracking of the forms and the item codes.</summary>
	public class RulesTests {
		/// <summary>
		/// Each item's sequence number is the list count before the add plus one, so lines are
		/// numbered 1, 2, 3 in the order given.
		/// </summary>
		private static NewPurchaseRWWrapper Purchase(params (TaxTypeRWValueObject tax, decimal quantity, decimal price)[] lines) {
			var purchase = new NewPurchaseRWWrapper(new NewPurchase(new SavePurchaseDto { Tin = "123456789", BranchId = "00", ItemList = new List<SavePurchaseItemInfoDto>() }));
			foreach (var (tax, quantity, price) in lines) {
				var item = new NewPurchaseItemInfoRWWrapper(new NewPurchaseItemInfoRW(new SavePurchaseItemInfoDto { ItemSequenceNumber = (uint)purchase.ItemList.Count + 1 }));
				purchase.ItemList.Add(item);
				(item.Quantity, item.UnitPrice, item.TaxationType) = (quantity, price, tax);
			}
			return purchase;
		}

		[Fact]
		public void AnItemsTaxIsItsAmountAtItsRateAndThePurchaseTotalsAddUpVatOfClassBAt18Percent() {
			NewPurchaseRWWrapper purchase = Purchase((TaxTypeRWValueObject.B, 2, 50), (TaxTypeRWValueObject.A, 1, 30), (TaxTypeRWValueObject.B, 1, 10.55m));
			Assert.Equal((100m, 18m, 100m), (purchase.ItemList[0].TaxableAmount.Value, purchase.ItemList[0].TaxAmount.Value, purchase.ItemList[0].TotalAmount.Value));
			Assert.Equal(0m, purchase.ItemList[1].TaxAmount);
			// Line amounts follow each set value, but the purchase totals are only filled in by
			// this call.
			purchase.RecalcTotalValues();
			Assert.Equal((3u, 30m, 110.55m, 18m, 19.899m, 140.55m, 19.899m, 140.55m),
				(purchase.TotalItemCount.Value, purchase.TaxableAmountA.Value, purchase.TaxableAmountB.Value, purchase.TaxRateB.Value, purchase.TaxAmtB.Value,
				 purchase.TotalTaxableAmount.Value, purchase.TotalTaxAmount.Value, purchase.TotalAmount.Value));
			// A tax type built apart is the same tax type.
			Assert.True(TaxTypeRWValueObject.Create(Infrastructure.Models.Enums.TaxTypeRW.B) == TaxTypeRWValueObject.B);
		}

		[Fact]
		public void ADiscountComesOffTheTaxableAmountAndTheTotalOfAPurchaseOrSaleLine() {
			// Both kinds of line get a 10% discount on 2 × 50. Taxable and total become 90, and
			// tax is 18% of 90 = 16.2.
			NewPurchaseItemInfoRWWrapper purchase = Purchase((TaxTypeRWValueObject.B, 2, 50)).ItemList[0];
			var sale = new NewSaleItemInfoRWWrapper(new NewSaleItemInfoRW(new SaveSaleItemInfoDto()));
			(sale.Quantity, sale.UnitPrice, sale.TaxationType) = (2, 50, TaxTypeRWValueObject.B);
			purchase.DiscountRate = sale.DiscountRate = 10;
			Assert.Equal((90m, 16.2m, 90m), (purchase.TaxableAmount.Value, purchase.TaxAmount.Value, purchase.TotalAmount.Value));
			Assert.Equal((90m, 16.2m, 90m), (sale.TaxableAmount.Value, sale.TaxAmount.Value, sale.TotalAmount.Value));
		}

		[Fact]
		public void AFormKnowsItsOriginalValuesTakesThemBackAndKeepsTheChangesItAccepts() {
			// The form tracks each property against its original value, the one given at
			// construction or last accepted.
			var item = new SaveStockItemInfoRWWrapper(new SaveStockItemInfoRWWrapModel(new SaveStockItemInformationDto { ItemName = "Tea" }));
			Assert.False(item.IsChanged);
			item.ItemName = "Coffee";
			// The new value is written through to the model at once, while the original stays
			// readable.
			Assert.Equal((true, true, "Tea", "Coffee"), (item.IsChanged, item.ItemNameIsChanged, item.ItemNameOriginal, item.Model.ItemName));
			item.ItemName = "Tea";
			// Setting the original value back clears the change, since it compares values rather
			// than counting writes.
			Assert.False(item.IsChanged);
			item.ItemName = "Coffee";
			item.RejectChanges();
			Assert.Equal(("Tea", false), (item.ItemName, item.IsChanged));
			item.ItemName = "Coffee";
			item.AcceptChanges();
			Assert.Equal(("Coffee", false), (item.ItemNameOriginal, item.IsChanged));

			// A purchase changes with its items' list and is valid only while its items are.
			NewPurchaseRWWrapper purchase = Purchase();
			Assert.False(purchase.IsChanged);
			purchase.ItemList.Add(new NewPurchaseItemInfoRWWrapper(new NewPurchaseItemInfoRW(new SavePurchaseItemInfoDto())));
			// Adding a line marks the purchase changed and adds it to the model's list too. The
			// blank line makes the list invalid.
			Assert.Equal((true, 1, false), (purchase.IsChanged, purchase.Model.ItemList.Count, purchase.ItemList.IsValid));
			// Rejecting also removes the added line from the model's list.
			purchase.RejectChanges();
			Assert.Equal((false, 0), (purchase.IsChanged, purchase.Model.ItemList.Count));
		}

		[Fact]
		public void AnItemCodeIsOriginTypePackagingUnitAndTheSevenDigitNumberOnceAllAreChosen() {
			// Increment is padded to seven digits in the code.
			var item = new ItemDetailsModel { Increment = "42" };
			item.SelectedOriginPlace = CountryCodes.Codes["RW"];
			item.SelectedProductType = ProductTypeCodes.Codes["2"];
			item.SelectedPackagingUnit = PackagingUnitCodes.Codes.Values.Single(c => c.Code == "NT");
			// The code stays empty until all four parts are chosen.
			Assert.Equal("", item.ItemCode);
			item.SelectedUnitOfQuantityCode = UnitOfQuantityCodes.Codes["U"];
			// "RW" + "2" + "NT" + "U" + "42" padded to "0000042" gives "RW2NTU0000042".
			Assert.Equal("RW2NTU0000042", item.ItemCode);
			item.SelectedProductType = null;
			Assert.Equal("", item.ItemCode);
		}
	}
}
