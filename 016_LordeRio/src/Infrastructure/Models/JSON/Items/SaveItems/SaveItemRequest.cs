/*
 * Carries one item's registration fields to the controller as JSON. Each property is bound to a
 * short key by DataMember, so renaming a property leaves the wire format unchanged, while changing
 * a Name string changes it. Codes travel as plain strings and every amount as a nullable decimal,
 * so an unset price or quantity stays null instead of becoming 0.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Items.SaveItems
{
    /// <summary>
    /// An item registered with the controller.
    /// </summary>
    [DataContract]
    public class SaveItemRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "itemCd")]
        public string ItemCode { get; set; }

        /// <summary>
        /// Uses the same itemClsCd key as ItemClassificationInformation, so a code read from a
        /// classification list can be copied here unchanged.
        /// </summary>
        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemTyCd")]
        public string ItemTypeCode { get; set; }

        [DataMember(Name = "itemNm")]
        public string ItemName { get; set; }

        [DataMember(Name = "itemStdNm")]
        public string ItemStandardName { get; set; }

        [DataMember(Name = "orgnNatCd")]
        public string OriginPlaceCode { get; set; }

        [DataMember(Name = "pkgUnitCd")]
        public string PackagingUnitCode { get; set; }

        [DataMember(Name = "qtyUnitCd")]
        public string QuantityUnitCode { get; set; }

        [DataMember(Name = "taxTyCd")]
        public string TaxationTypeCode { get; set; }

        [DataMember(Name = "btchNo")]
        public string BatchNumber { get; set; }

        [DataMember(Name = "bcd")]
        public string Barcode { get; set; }

        /// <summary>
        /// Group1UnitPrice through Group5UnitPrice map grpPrcL1 to grpPrcL5 in order; each is set
        /// on its own, and none is derived from DefaultUnitPrice here.
        /// </summary>
        [DataMember(Name = "dftPrc")]
        public decimal? DefaultUnitPrice { get; set; }

        [DataMember(Name = "grpPrcL1")]
        public decimal? Group1UnitPrice { get; set; }

        [DataMember(Name = "grpPrcL2")]
        public decimal? Group2UnitPrice { get; set; }

        [DataMember(Name = "grpPrcL3")]
        public decimal? Group3UnitPrice { get; set; }

        [DataMember(Name = "grpPrcL4")]
        public decimal? Group4UnitPrice { get; set; }

        [DataMember(Name = "grpPrcL5")]
        public decimal? Group5UnitPrice { get; set; }

        [DataMember(Name = "addInfo")]
        public string AdditionalInformation { get; set; }

        [DataMember(Name = "sftyQty")]
        public decimal? SaftyQuantity { get; set; }

        /// <summary>
        /// Held as a string, not a bool, like UsedYesNo below; the type does not restrict which
        /// text is sent.
        /// </summary>
        [DataMember(Name = "isrcAplcbYn")]
        public string InsuranceAppicableYesNo { get; set; }

        [DataMember(Name = "useYn")]
        public string UsedYesNo { get; set; }

        [DataMember(Name = "regrId")]
        public string RegistrantID { get; set; }

        [DataMember(Name = "regrNm")]
        public string RegistrantName { get; set; }

        [DataMember(Name = "modrId")]
        public string ModifierID { get; set; }

        [DataMember(Name = "modrNm")]
        public string ModifierName { get; set; }
    }
}
