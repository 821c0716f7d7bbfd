/*
 * Requests and reads the sales that suppliers reported to this Tin and BranchId after
 * LastRequestDate. The reply nests the list two levels deep: a reader goes from
 * TransactionsPurchaseSalesResponse to Data, then to SaleList, and each sale holds its lines in
 * ItemList. The header and line fields mostly share their keys with SavePurchaseRequest and its
 * lines, so matching fields can be copied across one to one.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SelectTransactionsPurchaseSales
{
    /// <summary>
    /// Sales that suppliers reported to the taxpayer since the last request.
    /// </summary>
    [DataContract]
    public class TransactionsPurchaseSalesRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }

    [DataContract]
    public class TransactionsPurchaseSalesResponse : ResponseBase
    {
        /// <summary>
        /// A reply without a "data" key leaves Data null, and the same holds for saleList, so check
        /// both before iterating.
        /// </summary>
        [DataMember(Name = "data")]
        public TransactionsPurchaseSalesResponseData Data { get; set; }
    }

    [DataContract]
    public class TransactionsPurchaseSalesResponseData
    {
        [DataMember(Name = "saleList")]
        public List<TransactionsPurchaseSalesInformation> SaleList { get; set; }
    }

    /// <summary>
    /// A supplier's sale to the taxpayer.
    /// </summary>
    [DataContract]
    public class TransactionsPurchaseSalesInformation
    {
        [DataMember(Name = "spplrTin")]
        public string SupplierTin { get; set; }

        [DataMember(Name = "spplrNm")]
        public string SupplierName { get; set; }

        [DataMember(Name = "spplrBhfId")]
        public string SupplierBranchId { get; set; }

        /// <summary>
        /// A non-nullable long here but a long? in SavePurchaseRequest, so copying it there needs
        /// no conversion, while copying the other way needs a null check.
        /// </summary>
        [DataMember(Name = "spplrInvcNo")]
        public long SupplierInvoiceNumber { get; set; }

        /// <summary>
        /// SpplrSdcId and SpplrMrcNo keep their wire names and pass through as opaque strings.
        /// </summary>
        [DataMember(Name = "spplrSdcId")]
        public string SpplrSdcId { get; set; }

        [DataMember(Name = "spplrMrcNo")]
        public string SpplrMrcNo { get; set; }

        [DataMember(Name = "rcptTyCd")]
        public string ReceiptTypeCode { get; set; }

        [DataMember(Name = "pmtTyCd")]
        public string PaymentTypeCode { get; set; }

        [DataMember(Name = "cfmDt")]
        public string ValidatedDate { get; set; }

        [DataMember(Name = "salesDt")]
        public string SaleDate { get; set; }

        [DataMember(Name = "stockRlsDt")]
        public string StockReleasedDate { get; set; }

        /// <summary>
        /// As a uint?, the count cannot be negative, and a missing key leaves it null.
        /// </summary>
        [DataMember(Name = "totItemCnt")]
        public uint? TotalItemCount { get; set; }

        /// <summary>
        /// The taxable amount, rate and tax for each of the letters A to D, keyed exactly as in
        /// SavePurchaseRequest.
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

        [DataMember(Name = "totTaxblAmt")]
        public decimal? TotalTaxableAmount { get; set; }

        [DataMember(Name = "totTaxAmt")]
        public decimal? TotalTaxAmount { get; set; }

        [DataMember(Name = "totAmt")]
        public decimal? TotalAmount { get; set; }

        [DataMember(Name = "remark")]
        public string Remark { get; set; }

        [DataMember(Name = "itemList")]
        public List<TransactionsPurchaseSalesItemInformation> ItemList { get; set; }
    }

    /// <summary>
    /// One line of a supplier's sale, matching SavePurchaseRequestItemInfo field by field except
    /// that it has no supplier item fields and no expiry date.
    /// </summary>
    [DataContract]
    public class TransactionsPurchaseSalesItemInformation
    {
        [DataMember(Name = "itemSeq")]
        public uint? ItemSequenceNumber { get; set; }

        [DataMember(Name = "itemCd")]
        public string ItemCode { get; set; }

        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemNm")]
        public string ItemName { get; set; }

        /// <summary>
        /// The key here is "barCode" with a capital C, unlike "bcd" in the purchase line and
        /// "barcode" in the stock line; each DataMember Name must match its own message exactly.
        /// </summary>
        [DataMember(Name = "barCode")]
        public string Barcode { get; set; }

        [DataMember(Name = "pkgUnitCd")]
        public string PackagingUnitCode { get; set; }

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
        /// No amount is recomputed or checked against another when a line is read.
        /// </summary>
        [DataMember(Name = "dcRt")]
        public decimal? DiscountRate { get; set; }

        [DataMember(Name = "dcAmt")]
        public decimal? DiscountAmount { get; set; }

        [DataMember(Name = "taxTyCd")]
        public string TaxationTypeCode { get; set; }

        [DataMember(Name = "taxblAmt")]
        public decimal? TaxableAmount { get; set; }

        [DataMember(Name = "taxAmt")]
        public decimal? TaxAmount { get; set; }

        [DataMember(Name = "totAmt")]
        public decimal? TotalAmount { get; set; }
    }
}
