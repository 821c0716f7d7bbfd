/*
 * One item record in the list returned by the item lookup. It holds codes for classification,
 * type, origin, packaging, quantity unit and taxation, along with names, barcode, batch number and
 * registering branch. It also has a default price, five group prices, a safety quantity and three
 * one-character flags. Each property maps to the short JSON key in its DataMember. The
 * DataAnnotations limits take effect only when the model is validated. The type is the element
 * type of ItemResponseData.ItemList.
 */
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Items.SelectItems
{
    /// <summary>
    /// Prices and the safety quantity are nullable decimals, so a missing key leaves null instead
    /// of 0. Required on DefaultUnitPrice fails validation for null, while a price of 0 passes. The
    /// three yes/no flags are Required with a one-character cap: null, empty or whitespace fail, a
    /// single character like Y passes, and Yes fails. The caps are maxima only, so a 21-character
    /// ItemCode fails and a 3-character one passes. RegistBranchOfficeID allows up to 10
    /// characters.
    /// </summary>
    [DataContract]
    public class ItemInformation
    {
        /// <summary>납세자 식별번호</summary>
        [DataMember(Name = "tin")]
        [StringLength(9)]
        public string Tin { get; set; }

        /// <summary>상품코드</summary>
        [DataMember(Name = "itemCd")]
        [StringLength(20)]
        public string ItemCode { get; set; }

        /// <summary>상품분류코드</summary>
        [DataMember(Name = "itemClsCd")]
        [StringLength(10)]
        public string ItemClassificationCode { get; set; }

        /// <summary>상품유형코드</summary>
        [DataMember(Name = "itemTyCd")]
        [StringLength(20)]
        public string ItemTypeCode { get; set; }

        /// <summary>상품명</summary>
        [DataMember(Name = "itemNm")]
        [StringLength(200)]
        public string ItemName { get; set; }

        /// <summary>상품표준명</summary>
        [DataMember(Name = "itemStdNm")]
        [StringLength(200)]
        public string ItemStandartName { get; set; }

        /// <summary>원산지국가코드</summary>
        [DataMember(Name = "orgnNatCd")]
        [StringLength(5)]
        public string OriginPlaceCode { get; set; }

        /// <summary>포장단위코드</summary>
        [DataMember(Name = "pkgUnitCd")]
        [StringLength(5)]
        public string PackagingUnitCode { get; set; }

        /// <summary>수량단위코드</summary>
        [DataMember(Name = "qtyUnitCd")]
        [StringLength(5)]
        public string QuantityUnitCode { get; set; }

        /// <summary>과세유형코드</summary>
        [DataMember(Name = "taxTyCd")]
        [StringLength(5)]
        public string TaxationTypeCode { get; set; }

        /// <summary>배치번호</summary>
        [DataMember(Name = "btchNo")]
        [StringLength(10)]
        public string BatchNumber { get; set; }

        /// <summary>등록지점ID</summary>
        [DataMember(Name = "regBhfId")]
        [StringLength(10)]
        public string RegistBranchOfficeID { get; set; }

        /// <summary>바코드</summary>
        [DataMember(Name = "bcd")]
        [StringLength(20)]
        public string Barcode { get; set; }

        /// <summary>기본 단가</summary>
        [DataMember(Name = "dftPrc")]
        [Required]
        public decimal? DefaultUnitPrice { get; set; }

        /// <summary>그룹1 단가</summary>
        [DataMember(Name = "grpPrcL1")]
        public decimal? Group1UnitPrice { get; set; }

        /// <summary>그룹2 단가</summary>
        [DataMember(Name = "grpPrcL2")]
        public decimal? Group2UnitPrice { get; set; }

        /// <summary>그룹3 단가</summary>
        [DataMember(Name = "grpPrcL3")]
        public decimal? Group3UnitPrice { get; set; }

        /// <summary>그룹4 단가</summary>
        [DataMember(Name = "grpPrcL4")]
        public decimal? Group4UnitPrice { get; set; }

        /// <summary>그룹5 단가</summary>
        [DataMember(Name = "grpPrcL5")]
        public decimal? Group5UnitPrice { get; set; }

        /// <summary>추가정보</summary>
        [DataMember(Name = "addInfo")]
        [StringLength(7)]
        public string AdditionalInformation { get; set; }

        /// <summary>안전재고수량</summary>
        [DataMember(Name = "sftyQty")]
        public decimal? SaftyQuantity { get; set; }

        /// <summary>보험적용여부</summary>
        [DataMember(Name = "isrcAplcbYn")]
        [Required]
        [StringLength(1)]
        public string InsuranceAppicableYesNo { get; set; }

        /// <summary>국세청수정여부</summary>
        [DataMember(Name = "brirevanModYn")]
        [Required]
        [StringLength(1)]
        public string BRIREVANModifyYesNo { get; set; }

        /// <summary>사용여부</summary>
        [DataMember(Name = "useYn")]
        [Required]
        [StringLength(1)]
        public string UsedYesNo { get; set; }
    }
}
