/*
 * Reports one purchase to the controller as JSON. SavePurchaseRequest holds the header and the
 * totals for each tax letter, ItemList holds one SavePurchaseRequestItemInfo per line, and
 * SavePurchaseResponse returns only ResponseBase's result fields. DataMember key strings, not the
 * property names, fix the wire format. No total, rate or count is computed or cross-checked here,
 * so the caller must fill the header fields to agree with the lines.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases
{
    /// <summary>
    /// A purchase reported to the controller.
    /// </summary>
    [DataContract]
    public class SavePurchaseRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        /// <summary>
        /// Unlike the other numbers, InvoiceNumber and OriginalInvoiceNumber are non-nullable long,
        /// so an unset value is 0 rather than null.
        /// </summary>
        [DataMember(Name = "invcNo")]
        public long InvoiceNumber { get; set; }

        [DataMember(Name = "orgInvcNo")]
        public long OriginalInvoiceNumber { get; set; }

        [DataMember(Name = "spplrTin")]
        public string SupplierTin { get; set; }

        [DataMember(Name = "spplrBhfId")]
        public string SupplierBranchId { get; set; }

        [DataMember(Name = "spplrNm")]
        public string SupplierName { get; set; }

        [DataMember(Name = "spplrInvcNo")]
        public long? SupplierInvoiceNumber { get; set; }

        [DataMember(Name = "regTyCd")]
        public string RegistrationTypeCode { get; set; }

        [DataMember(Name = "pchsTyCd")]
        public string PurchaseTypeCode { get; set; }

        [DataMember(Name = "rcptTyCd")]
        public string ReceiptTypeCode { get; set; }

        [DataMember(Name = "pmtTyCd")]
        public string PaymentTypeCode { get; set; }

        [DataMember(Name = "pchsSttsCd")]
        public string PurchaseStatusCode { get; set; }

        /// <summary>
        /// Every date here is a plain string, and this type neither parses nor enforces any format.
        /// </summary>
        [DataMember(Name = "cfmDt")]
        public string ValidatedDate { get; set; }

        [DataMember(Name = "pchsDt")]
        public string PurchaseDate { get; set; }

        [DataMember(Name = "wrhsDt")]
        public string WarehousingDate { get; set; }

        [DataMember(Name = "cnclReqDt")]
        public string CancelReqeuestedDate { get; set; }

        [DataMember(Name = "cnclDt")]
        public string CanceledDate { get; set; }

        [DataMember(Name = "rfdDt")]
        public string RefundedDate { get; set; }

        [DataMember(Name = "totItemCnt")]
        public uint? TotalItemCount { get; set; }

        /// <summary>
        /// The A to D suffixes match the letters of TaxTypeRWValueObject, and each letter has a
        /// taxable amount, a rate and a tax amount, all held independently. A caller that derives
        /// TaxAmtB from TaxableAmountB and TaxTypeRWValueObject.B.Rate gets 1000 × 0.18 = 180 for a
        /// taxable amount of 1000; the type itself derives nothing.
        /// </summary>
        [DataMember(Name = "taxblAmtA")]
        public decimal? TaxableAmountA { get; set; }

        [DataMember(Name = "taxblAmtB")]
        public decimal? TaxableAmountB { get; set; }

        [DataMember(Name = "taxblAmtC")]
        public decimal? TaxableAmountC { get; set; }

        [DataMember(Name = "taxblAmtD")]
        public decimal? TaxableAmountD { get; set; }

        [DataMember(Name = "taxRtA")]
        public decimal? TaxRateA { get; set; }

        [DataMember(Name = "taxRtB")]
        public decimal? TaxRateB { get; set; }

        [DataMember(Name = "taxRtC")]
        public decimal? TaxRateC { get; set; }

        [DataMember(Name = "taxRtD")]
        public decimal? TaxRateD { get; set; }

        [DataMember(Name = "taxAmtA")]
        public decimal? TaxAmtA { get; set; }

        [DataMember(Name = "taxAmtB")]
        public decimal? TaxAmtB { get; set; }

        [DataMember(Name = "taxAmtC")]
        public decimal? TaxAmtC { get; set; }

        [DataMember(Name = "taxAmtD")]
        public decimal? TaxAmtD { get; set; }

        /// <summary>
        /// These totals are stored beside the per-letter fields, and nothing here keeps them equal
        /// to the sums of those fields.
        /// </summary>
        [DataMember(Name = "totTaxblAmt")]
        public decimal? TotalTaxableAmount { get; set; }

        [DataMember(Name = "totTaxAmt")]
        public decimal? TotalTaxAmount { get; set; }

        [DataMember(Name = "totAmt")]
        public decimal? TotalAmount { get; set; }

        [DataMember(Name = "remark")]
        public string Remark { get; set; }

        [DataMember(Name = "regrId")]
        public string RegistrantId { get; set; }

        [DataMember(Name = "regrNm")]
        public string RegistrantName { get; set; }

        [DataMember(Name = "modrId")]
        public string ModifierId { get; set; }

        [DataMember(Name = "modrNm")]
        public string ModifierName { get; set; }

        [DataMember(Name = "itemList")]
        public List<SavePurchaseRequestItemInfo> ItemList { get; set; }
    }

    /// <summary>
    /// One purchased line. Besides ItemCode, ItemClassificationCode and ItemName, it carries
    /// separate Supplier* fields keyed spplrItem*, so one line can hold both sets of identifiers.
    /// </summary>
    [DataContract]
    public class SavePurchaseRequestItemInfo
    {
        [DataMember(Name = "itemSeq")]
        public uint? ItemSequenceNumber { get; set; }

        [DataMember(Name = "itemCd")]
        public string ItemCode { get; set; }

        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemNm")]
        public string ItemName { get; set; }

        [DataMember(Name = "bcd")]
        public string Barcode { get; set; }

        [DataMember(Name = "spplrItemClsCd")]
        public string SupplierItemClassificationCode { get; set; }

        [DataMember(Name = "spplrItemCd")]
        public string SupplierItemCode { get; set; }

        [DataMember(Name = "spplrItemNm")]
        public string SupplierItemName { get; set; }

        [DataMember(Name = "pkgUnitCd")]
        public string PackagingUnitCode { get; set; }

        /// <summary>
        /// Package and Quantity map pkg and qty, each paired with its own unit code field.
        /// </summary>
        [DataMember(Name = "pkg")]
        public decimal? Package { get; set; }

        [DataMember(Name = "qtyUnitCd")]
        public string QuantityUnitCode { get; set; }

        [DataMember(Name = "qty")]
        public decimal? Quantity { get; set; }

        [DataMember(Name = "prc")]
        public decimal? UnitPrice { get; set; }

        [DataMember(Name = "splyAmt")]
        public decimal? SupplyAmount { get; set; }

        /// <summary>
        /// DiscountRate and DiscountAmount are both sent, and neither is derived from the other
        /// here, so a caller that sets one must keep the other consistent.
        /// </summary>
        [DataMember(Name = "dcRt")]
        public decimal? DiscountRate { get; set; }

        [DataMember(Name = "dcAmt")]
        public decimal? DiscountAmount { get; set; }

        [DataMember(Name = "taxblAmt")]
        public decimal? TaxableAmount { get; set; }

        [DataMember(Name = "taxTyCd")]
        public string TaxationTypeCode { get; set; }

        [DataMember(Name = "taxAmt")]
        public decimal? TaxAmount { get; set; }

        [DataMember(Name = "totAmt")]
        public decimal? TotalAmount { get; set; }

        /// <summary>
        /// A string, like the header dates, under the same itemExprDt key as in
        /// SaveStockItemInformation.
        /// </summary>
        [DataMember(Name = "itemExprDt")]
        public string ItemExpiredDate { get; set; }
    }

    [DataContract]
    public class SavePurchaseResponse : ResponseBase
    {
    }
}
