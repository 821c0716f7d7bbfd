/*
 * Lists the sales suppliers reported for this taxpayer and branch and matches each one with the
 * warehouse's own records. LoadAsync, run by LoadCommand, asks the controller for the sales and
 * turns each into a SelectPurchases through ToDto. It then asks the warehouse data service, by
 * supplier TIN and invoice number, for the delivery account and the approval state. ToNewPurchase
 * turns a listed sale into the purchase form that the main window hands to the incoming purchase
 * approval. Results and failures alike end in Message.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SelectTransactionsPurchaseSales;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using LordeRio.Models.WrapModel.NewPurchase;
using LordeRio.Models.WrapModel.SelectPurchases;
using LordeRio.ViewModels.Wrapper.NewPurchase;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// The sales that suppliers reported to the taxpayer, as the controller lists them, each with
    /// the warehouse's delivery of it (Acct) when it is entered and whether it is approved.
    /// </summary>
    public class PurchasesViewModel : BaseViewModel
    {
        private SelectPurchases selectedPurchase;
        /// <summary>
        /// Starts empty rather than null, so a bound text shows nothing before the first load.
        /// </summary>
        private string message = string.Empty;

        public PurchasesViewModel()
        {
            // LoadAsync catches its own exceptions, so a failed read ends in Message and does not
            // escape the command.
            LoadCommand = new DelegateCommand(async o => await LoadAsync());
        }

        public ICommand LoadCommand { get; }

        /// <summary>
        /// One instance, refilled in place, so bindings to it stay attached across loads.
        /// </summary>
        public ObservableCollection<SelectPurchases> Purchases { get; } = new ObservableCollection<SelectPurchases>();

        public SelectPurchases SelectedPurchase
        {
            get { return selectedPurchase; }
            set { SetProperty(ref selectedPurchase, value); }
        }

        public string Message
        {
            get { return message; }
            set { SetProperty(ref message, value); }
        }

        /// <summary>
        /// For n sales, one load makes one controller request and 2n warehouse lookups, one after
        /// another; 10 sales mean 20 lookups.
        /// </summary>
        public async Task LoadAsync()
        {
            try
            {
                // Asked from the shared earliest date, so each load fetches the whole list again,
                // not only what changed since the last load.
                var response = await SD.TransactionsPurchaseApiClient.SelectTransactionsPurchaseSalesAsync(new TransactionsPurchaseSalesRequest
                {
                    Tin = SD.TIN,
                    BranchId = SD.BranchID,
                    LastRequestDate = ImportItemsViewModel.FirstRequestDate,
                });
                // Cleared only after the response is in; if the request throws, the previous list
                // stays.
                Purchases.Clear();
                // A response without Data or a sale list gives an empty page. If a lookup throws
                // midway, only the sales added before it remain, and Message shows the error.
                foreach (var sale in response.Data?.SaleList ?? new List<TransactionsPurchaseSalesInformation>())
                {
                    var purchase = new SelectPurchases(ToDto(sale));
                    // Converted to text once, and that text keys both warehouse lookups together
                    // with the supplier TIN.
                    string invoiceNumber = purchase.SupplierInvoiceNumber.ToString();
                    // Null when the warehouse holds no delivery for this supplier and invoice;
                    // ToNewPurchase uses it as the invoice number.
                    purchase.Acct = SD.WhDataService.GetAcctByIncomingPurchase(purchase.SupplierTin, invoiceNumber);
                    purchase.IsStored = purchase.Acct != null;
                    // Looked up apart from Acct, so stored and approved are two separate flags on
                    // each row.
                    purchase.IsApproved = SD.WhDataService.IsIncomingPurchaseApproved(purchase.SupplierTin, invoiceNumber);
                    Purchases.Add(purchase);
                }
                // Only the controller's result text goes into Message; the warehouse lookups add
                // nothing to it.
                Message = response.ResultMessage;
            }
            catch (Exception e)
            {
                Message = "Error: " + e.Message;
            }
        }

        /// <summary>
        /// The purchase that approves a supplier's sale: numbered as the warehouse's delivery of it,
        /// with the sale's items and amounts.
        /// </summary>
        public NewPurchaseRWWrapper ToNewPurchase(SelectPurchases purchase)
        {
            // InvoiceNumber is the warehouse delivery, null for a sale not yet stored, and
            // OriginalInvoiceNumber is 0. Registration type is automatic, purchase type normal and
            // status approved, whatever the sale says; receipt and payment types, tax rates and
            // amounts are copied as they are. PurchaseDate is the sale date as yyyyMMdd, or null
            // without one. Each item's supplier classification, code and name repeat its own, and
            // a missing unit or taxation type gives a null code.
            return new NewPurchaseRWWrapper(new NewPurchase(new SavePurchaseDto
            {
                Tin = SD.TIN,
                BranchId = SD.BranchID,
                InvoiceNumber = purchase.Acct,
                OriginalInvoiceNumber = 0,
                SupplierTin = purchase.SupplierTin,
                SupplierBranchId = purchase.SupplierBranchId,
                SupplierName = purchase.SupplierName,
                SupplierInvoiceNumber = purchase.SupplierInvoiceNumber,
                RegistrationTypeCode = RegistrationTypeValueObject.Create(RegistrationType.Automatic).Code,
                PurchaseTypeCode = TransactionTypeValueObject.Create(TransactionType.Normal).Code,
                ReceiptTypeCode = purchase.ReceiptTypeCode,
                PaymentTypeCode = purchase.PaymentTypeCode,
                PurchaseStatusCode = TransactionProgressValueObject.Create(TransactionProgress.Approved).Code,
                PurchaseDate = purchase.SaleDate?.ToString("yyyyMMdd"),
                TotalItemCount = purchase.TotalItemCount,
                TaxableAmountA = purchase.TaxableAmountA,
                TaxableAmountB = purchase.TaxableAmountB,
                TaxableAmountC = purchase.TaxableAmountC,
                TaxableAmountD = purchase.TaxableAmountD,
                TaxRateA = purchase.TaxRateA,
                TaxRateB = purchase.TaxRateB,
                TaxRateC = purchase.TaxRateC,
                TaxRateD = purchase.TaxRateD,
                TaxAmtA = purchase.TaxAmtA,
                TaxAmtB = purchase.TaxAmtB,
                TaxAmtC = purchase.TaxAmtC,
                TaxAmtD = purchase.TaxAmtD,
                TotalTaxableAmount = purchase.TotalTaxableAmount,
                TotalTaxAmount = purchase.TotalTaxAmount,
                TotalAmount = purchase.TotalAmount,
                Remark = purchase.Remark,
                RegistrantId = SD.RegistrantID,
                RegistrantName = SD.RegistrantName,
                ModifierId = SD.ModifierID,
                ModifierName = SD.ModifierName,
                ItemList = purchase.ItemList.Select(i => new SavePurchaseItemInfoDto
                {
                    ItemSequenceNumber = i.ItemSequenceNumber,
                    ItemCode = i.ItemCode,
                    ItemClassificationCode = i.ItemClassificationCode,
                    ItemName = i.ItemName,
                    Barcode = i.Barcode,
                    SupplierItemClassificationCode = i.ItemClassificationCode,
                    SupplierItemCode = i.ItemCode,
                    SupplierItemName = i.ItemName,
                    PackagingUnitCode = i.PackagingUnit?.Code,
                    Package = i.Package,
                    QuantityUnitCode = i.QuantityUnit?.Code,
                    Quantity = i.Quantity,
                    UnitPrice = i.UnitPrice,
                    SupplyAmount = i.SupplyAmount,
                    DiscountRate = i.DiscountRate,
                    DiscountAmount = i.DiscountAmount,
                    TaxableAmount = i.TaxableAmount,
                    TaxationTypeCode = i.TaxationType?.Code,
                    TaxAmount = i.TaxAmount,
                    TotalAmount = i.TotalAmount,
                }).ToList(),
            }));
        }

        /// <summary>
        /// Copies the controller's sale field by field into the DTO that SelectPurchases wraps; a
        /// sale without an item list gets an empty one rather than null. Unit and taxation values
        /// are kept as codes here, while ToNewPurchase reads them back from the wrapper as
        /// PackagingUnit, QuantityUnit and TaxationType objects.
        /// </summary>
        private static SelectPurchasesDto ToDto(TransactionsPurchaseSalesInformation sale)
        {
            return new SelectPurchasesDto
            {
                SupplierTin = sale.SupplierTin,
                SupplierName = sale.SupplierName,
                SupplierBranchId = sale.SupplierBranchId,
                SupplierInvoiceNumber = sale.SupplierInvoiceNumber,
                SpplrSdcId = sale.SpplrSdcId,
                SpplrMrcNo = sale.SpplrMrcNo,
                ReceiptTypeCode = sale.ReceiptTypeCode,
                PaymentTypeCode = sale.PaymentTypeCode,
                ValidatedDate = sale.ValidatedDate,
                SaleDate = sale.SaleDate,
                StockReleasedDate = sale.StockReleasedDate,
                TotalItemCount = sale.TotalItemCount,
                TaxableAmountA = sale.TaxableAmountA,
                TaxableAmountB = sale.TaxableAmountB,
                TaxableAmountC = sale.TaxableAmountC,
                TaxableAmountD = sale.TaxableAmountD,
                TaxRateA = sale.TaxRateA,
                TaxRateB = sale.TaxRateB,
                TaxRateC = sale.TaxRateC,
                TaxRateD = sale.TaxRateD,
                TaxAmtA = sale.TaxAmtA,
                TaxAmtB = sale.TaxAmtB,
                TaxAmtC = sale.TaxAmtC,
                TaxAmtD = sale.TaxAmtD,
                TotalTaxableAmount = sale.TotalTaxableAmount,
                TotalTaxAmount = sale.TotalTaxAmount,
                TotalAmount = sale.TotalAmount,
                Remark = sale.Remark,
                ItemList = (sale.ItemList ?? new List<TransactionsPurchaseSalesItemInformation>()).Select(i => new TransactionsPurchaseSalesItemInformationDto
                {
                    ItemSequenceNumber = i.ItemSequenceNumber,
                    ItemCode = i.ItemCode,
                    ItemClassificationCode = i.ItemClassificationCode,
                    ItemName = i.ItemName,
                    Barcode = i.Barcode,
                    PackagingUnitCode = i.PackagingUnitCode,
                    Package = i.Package,
                    QuantityUnitCode = i.QuantityUnitCode,
                    Quantity = i.Quantity,
                    UnitPrice = i.UnitPrice,
                    SupplyAmount = i.SupplyAmount,
                    DiscountRate = i.DiscountRate,
                    DiscountAmount = i.DiscountAmount,
                    TaxationTypeCode = i.TaxationTypeCode,
                    TaxableAmount = i.TaxableAmount,
                    TaxAmount = i.TaxAmount,
                    TotalAmount = i.TotalAmount,
                }).ToList(),
            };
        }
    }
}
