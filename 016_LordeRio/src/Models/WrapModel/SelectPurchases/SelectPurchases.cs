/*
 * Builds a purchase record from its DTO. Supplier identity and invoice number are copied, receipt
 * and payment type codes become value objects, and three dates are parsed. The per-band A to D
 * taxable amounts, rates and tax amounts, along with the totals, are copied, and every item DTO is
 * wrapped as a SelectPurchasesItemInformation. Computed properties turn the value objects and sale
 * date back into strings, falling back to fixed text when a value is null. Acct, IsStored and
 * IsApproved are not filled from the DTO and keep their defaults of null, false and false until
 * assigned.
 */
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace LordeRio.Models.WrapModel.SelectPurchases
{
    public class SelectPurchases
    {
        public SelectPurchases(SelectPurchasesDto dto)
        {
            SupplierTin = dto.SupplierTin;
            SupplierBranchId = dto.SupplierBranchId;
            SupplierName = dto.SupplierName;
            SupplierInvoiceNumber = dto.SupplierInvoiceNumber;
            SpplrSdcId = dto.SpplrSdcId;
            SpplrMrcNo = dto.SpplrMrcNo;
            // A null code, or one that matches no member name or number of the enum, leaves
            // ReceiptType null; ReceiptTypeCode then reports an empty string.
            ReceiptType = Enum.TryParse(dto.ReceiptTypeCode, out PurchaseReceiptType receiptType) ? PurchaseReceiptTypeValueObject.Create(receiptType) : null;
            PaymentType = Enum.TryParse(dto.PaymentTypeCode, out PaymentMethod paymentType) ? PaymentMethodValueObject.Create(paymentType) : null;
            // Parsed loosely with the current culture's rules; failure or null text gives a null
            // ValidatedDate, and StockReleasedDate below works the same way.
            ValidatedDate = DateTime.TryParse(dto.ValidatedDate, out DateTime validatedDate) ? (DateTime?)validatedDate : null;
            // Unlike the other dates, SaleDate must be exactly eight digits in year, month, day
            // order with no separators. Anything else, including a valid date written with dashes,
            // gives null.
            SaleDate = DateTime.TryParseExact(dto.SaleDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime saleDate) ? (DateTime?)saleDate : null;
            StockReleasedDate = DateTime.TryParse(dto.StockReleasedDate, out DateTime stockReleasedDate) ? (DateTime?)stockReleasedDate : null;
            TotalItemCount = dto.TotalItemCount;
            TaxableAmountA = dto.TaxableAmountA;
            TaxableAmountB = dto.TaxableAmountB;
            TaxableAmountC = dto.TaxableAmountC;
            TaxableAmountD = dto.TaxableAmountD;
            TaxRateA = dto.TaxRateA;
            TaxRateB = dto.TaxRateB;
            TaxRateC = dto.TaxRateC;
            TaxRateD = dto.TaxRateD;
            TaxAmtA = dto.TaxAmtA;
            TaxAmtB = dto.TaxAmtB;
            TaxAmtC = dto.TaxAmtC;
            TaxAmtD = dto.TaxAmtD;
            TotalTaxableAmount = dto.TotalTaxableAmount;
            TotalTaxAmount = dto.TotalTaxAmount;
            TotalAmount = dto.TotalAmount;
            Remark = dto.Remark;
            // Select throws ArgumentNullException if the DTO's ItemList is null; items keep their
            // DTO order.
            ItemList =  dto.ItemList.Select(i => new SelectPurchasesItemInformation(i)).ToList();
        }

        public string SupplierTin { get; set; }

        public string SupplierName { get; set; }

        public string SupplierBranchId { get; set; }

        public long SupplierInvoiceNumber { get; set; }

        public string SpplrSdcId { get; set; }

        public string SpplrMrcNo { get; set; }

        public PurchaseReceiptTypeValueObject ReceiptType { get; set; }

        /// <summary>
        /// Falls back to an empty string, so consumers always get a string even when the receipt
        /// type code did not parse.
        /// </summary>
        public string ReceiptTypeCode => ReceiptType != null ? ReceiptType.Code : "";

        public PaymentMethodValueObject PaymentType { get; set; }

        public string PaymentTypeCode => PaymentType != null ? PaymentType.Code : "";

        public DateTime? ValidatedDate { get; set; }

        public DateTime? SaleDate { get; set; }

        /// <summary>
        /// Returns "---" when SaleDate is null. Day comes first, so the fifth day of the third
        /// month prints as 05/03/ followed by the year. The "/" in the format is the current
        /// culture's date separator, so a culture with another separator prints that one instead.
        /// </summary>
        public string SaleDateString => SaleDate != null ? SaleDate.Value.ToString("dd/MM/yyyy") : "---";

        public DateTime? StockReleasedDate { get; set; }

        public uint? TotalItemCount { get; set; }

        public decimal? TaxableAmountA { get; set; }

        public decimal? TaxableAmountB { get; set; }

        public decimal? TaxableAmountC { get; set; }

        public decimal? TaxableAmountD { get; set; }

        public decimal? TaxRateA { get; set; }

        public decimal? TaxRateB { get; set; }

        public decimal? TaxRateC { get; set; }

        public decimal? TaxRateD { get; set; }

        public decimal? TaxAmtA { get; set; }

        public decimal? TaxAmtB { get; set; }

        public decimal? TaxAmtC { get; set; }

        public decimal? TaxAmtD { get; set; }

        public decimal? TotalTaxableAmount { get; set; }

        public decimal? TotalTaxAmount { get; set; }

        public decimal? TotalAmount { get; set; }

        public string Remark { get; set; }

        public List<SelectPurchasesItemInformation> ItemList { get; set; }

        public long? Acct { get; set; }

        public bool IsStored { get; set; }

        public bool IsApproved { get; set; }
    }

    /// <summary>
    /// An item line of a purchase, built from the shared purchase/sales item DTO. Apart from the
    /// extra DiscountRate and the Package/Quantity names, its conversions match the stock item
    /// model: enum codes become value objects, with null when a parse fails.
    /// </summary>
    public class SelectPurchasesItemInformation
    {
        public SelectPurchasesItemInformation(TransactionsPurchaseSalesItemInformationDto dto)
        {
            ItemSequenceNumber = dto.ItemSequenceNumber;
            ItemCode = dto.ItemCode;
            ItemClassificationCode = dto.ItemClassificationCode;
            ItemName = dto.ItemName;
            Barcode = dto.Barcode;
            PackagingUnit = Enum.TryParse(dto.PackagingUnitCode, out PackagingUnitCode packagingUnit) ? PackagingUnitCodeValueObject.Create(packagingUnit) : null;
            Package = dto.Package;
            try
            {
                // When the code is null or empty, Create is never called and QuantityUnit keeps
                // its default null. Any exception from Create is swallowed below with the same
                // result.
                if (!string.IsNullOrEmpty(dto.QuantityUnitCode))
                    QuantityUnit = UnitOfQuantityCodeValueObject.Create(dto.QuantityUnitCode);
            }
            catch (Exception)
            {
                QuantityUnit = null;
            }
            Quantity = dto.Quantity;
            UnitPrice = dto.UnitPrice;
            SupplyAmount = dto.SupplyAmount;
            DiscountRate = dto.DiscountRate;
            DiscountAmount = dto.DiscountAmount;
            // Parsed the same way as PackagingUnit: a null or non-matching code gives null, not an
            // exception.
            TaxationType = Enum.TryParse(dto.TaxationTypeCode, out TaxTypeRW taxationType) ? TaxTypeRWValueObject.Create(taxationType) : null;
            TaxableAmount = dto.TaxableAmount;
            TaxAmount = dto.TaxAmount;
            TotalAmount = dto.TotalAmount;
        }

        public uint? ItemSequenceNumber { get; set; }

        public string ItemCode { get; set; }

        public string ItemClassificationCode { get; set; }

        public string ItemName { get; set; }

        public string Barcode { get; set; }

        public PackagingUnitCodeValueObject PackagingUnit { get; set; }

        public decimal? Package { get; set; }

        public UnitOfQuantityCodeValueObject QuantityUnit { get; set; }

        public decimal? Quantity { get; set; }

        public decimal? UnitPrice { get; set; }

        public decimal? SupplyAmount { get; set; }

        public decimal? DiscountRate { get; set; }

        public decimal? DiscountAmount { get; set; }

        public TaxTypeRWValueObject TaxationType { get; set; }

        public decimal? TaxableAmount { get; set; }

        public decimal? TaxAmount { get; set; }

        public decimal? TotalAmount { get; set; }
    }
}
