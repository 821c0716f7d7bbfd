/*
 * Describes one stock movement for the controller: a header with party, type, date and totals, and
 * ItemList with one SaveStockItemInformation per line, both serialized to JSON through their
 * DataMember names. Nothing here computes the totals or checks them against the lines, so the
 * caller must set TotalItemCount and the three total amounts to match ItemList. Every number is
 * nullable, so any field left unset stays null.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems
{
    /// <summary>
    /// A stock movement in or out.
    /// </summary>
    [DataContract]
    public class SaveStockRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        /// <summary>
        /// A long? rather than a string; OriginalStoredAndReleasedNumber below has the same type,
        /// so values can be copied between the two without conversion.
        /// </summary>
        [DataMember(Name = "sarNo")]
        public long? StoredAndReleasedNumber { get; set; }

        [DataMember(Name = "orgSarNo")]
        public long? OriginalStoredAndReleasedNumber { get; set; }

        [DataMember(Name = "regTyCd")]
        public string RegistrationTypeCode { get; set; }

        [DataMember(Name = "custTin")]
        public string CustomerTin { get; set; }

        [DataMember(Name = "custNm")]
        public string CustomerName { get; set; }

        [DataMember(Name = "custBhfId")]
        public string CustomerBranchOfficeId { get; set; }

        [DataMember(Name = "sarTyCd")]
        public string StoredAndReleasedTypeCode { get; set; }

        [DataMember(Name = "ocrnDt")]
        public string OccurredDate { get; set; }

        /// <summary>
        /// As a uint?, the count cannot be negative, and it is not taken from ItemList.Count here.
        /// </summary>
        [DataMember(Name = "totItemCnt")]
        public uint? TotalItemCount { get; set; }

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
        public List<SaveStockItemInformation> ItemList { get; set; }
    }

    /// <summary>
    /// One line of a movement. ItemSequence is a plain settable value, not taken from the line's
    /// position in ItemList.
    /// </summary>
    [DataContract]
    public class SaveStockItemInformation
    {
        [DataMember(Name = "itemSeq")]
        public uint? ItemSequence { get; set; }

        [DataMember(Name = "itemCd")]
        public string ItemCode { get; set; }

        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemNm")]
        public string ItemName { get; set; }

        /// <summary>
        /// The JSON key here is "barcode", while SaveItemRequest sends its Barcode under "bcd";
        /// changing either Name changes what the controller receives for that message.
        /// </summary>
        [DataMember(Name = "barcode")]
        public string Barcode { get; set; }

        [DataMember(Name = "pkgUnitCd")]
        public string PackagingUnitCode { get; set; }

        /// <summary>
        /// PackageQuantity (pkg) and UnitQuantity (qty) are separate fields, each with its own unit
        /// code, PackagingUnitCode and QuantityUnitCode; neither is derived from the other here.
        /// </summary>
        [DataMember(Name = "pkg")]
        public decimal? PackageQuantity { get; set; }

        [DataMember(Name = "qtyUnitCd")]
        public string QuantityUnitCode { get; set; }

        [DataMember(Name = "qty")]
        public decimal? UnitQuantity { get; set; }

        [DataMember(Name = "itemExprDt")]
        public string ItemExpiredDate { get; set; }

        [DataMember(Name = "prc")]
        public decimal? UnitPrice { get; set; }

        [DataMember(Name = "splyAmt")]
        public decimal? SupplyAmount { get; set; }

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
    }
}
