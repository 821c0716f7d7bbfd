using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto.SaveSale;
using System;

namespace LordeRio.Models.WrapModel.NewSale
{
    /// <summary>
    /// Typed form of one sale line item. The parsing rules match the purchase item, and insurance
    /// fields are carried in place of supplier fields.
    /// </summary>
    public class NewSaleItemInfoRW
    {
        /// <summary>
        /// The transfer object must not be null. Amounts and insurance values are copied without
        /// being checked against each other.
        /// </summary>
        public NewSaleItemInfoRW(SaveSaleItemInfoDto dto)
        {
            this.ItemSequenceNumber=dto.ItemSequenceNumber;
            this.ItemCode=dto.ItemCode;
            this.ItemClassificationCode=dto.ItemClassificationCode;
            this.ItemName=dto.ItemName;
            this.Barcode=dto.Barcode;
            // A name or numeric text parses, including numbers that are not defined members.
            // Anything else, including null, leaves PackagingUnit null.
            this.PackagingUnit=
                Enum.TryParse(dto.PackagingUnitCode, out PackagingUnitCode packagingUnit) ? PackagingUnitCodeValueObject.Create(packagingUnit) : null;
            this.Package=dto.Package;
            // Any exception from Create is swallowed and the unit is left null, so a bad unit code
            // never aborts the sale.
            try
            {
                if(!string.IsNullOrEmpty(dto.QuantityUnitCode))
                    this.QuantityUnit=UnitOfQuantityCodeValueObject.Create(dto.QuantityUnitCode);
            }
            catch(Exception)
            {
                this.QuantityUnit=null;
            }
            this.Quantity=dto.Quantity;
            this.UnitPrice=dto.UnitPrice;
            // The amount is taken as given and is not recomputed from UnitPrice times Quantity.
            this.SupplyAmount=dto.SupplyAmount;  // 합계금액 기준
            this.DiscountRate=dto.DiscountRate;
            this.DiscountAmount=dto.DiscountAmount;
            // Insurance fields pass straight through. InsuranceRate stays an int? and is not
            // converted.
            this.InsuranceCompanyCode=dto.InsuranceCompanyCode;
            this.InsuranceCompanyName=dto.InsuranceCompanyName;
            this.InsuranceRate=dto.InsuranceRate;
            this.InsuranceAmount=dto.InsuranceAmount;
            // An unparsable tax code gives null TaxationType while the tax amounts are still
            // copied, so the amounts can be present without a type.
            this.TaxationType=Enum.TryParse(dto.TaxationTypeCode, out TaxTypeRW txnCode) ? TaxTypeRWValueObject.Create(txnCode) : null;
            this.TaxableAmount=dto.TaxableAmount;  // 합계금액 기준
            this.TaxAmount=dto.TaxAmount;
            this.TotalAmount=dto.TotalAmount;
        }
        /// <summary>
        /// 항목 일련번호
        /// </summary>
        public uint? ItemSequenceNumber { get; set; }
        /// <summary>
        /// 항목코드
        /// 판매 당시 사용된 항목 코드를 입력
        /// </summary>
        public string ItemCode { get; set; }
        /// <summary>
        /// 표준시스템에서 부여한 항목분류코드
        /// </summary>
        public string ItemClassificationCode { get; set; }
        /// <summary>
        /// 항목명칭
        /// </summary>
        public string ItemName { get; set; }
        /// <summary>
        /// 바코드
        /// </summary>
        public string Barcode { get; set; }
        /// <summary>
        /// 포장단위
        /// </summary>
        public PackagingUnitCodeValueObject PackagingUnit { get; set; }
        /// <summary>
        /// 포장
        /// 포장수량
        /// </summary>
        public decimal? Package { get; set; }
        /// <summary>
        /// 수량단위
        /// </summary>
        public UnitOfQuantityCodeValueObject QuantityUnit { get; set; }
        /// <summary>
        /// 수량
        /// </summary>
        public decimal? Quantity { get; set; }
        /// <summary>
        /// 단가
        /// 원 단위의 금액(소수점 포함)을 입력하며 부가세를 포함한 금액
        /// 세액이 발생하는 면세의약품은 부가세를 포함한 금액을 입력해야 한다.
        /// </summary>
        public decimal? UnitPrice { get; set; }
        /// <summary>
        /// 공급가액
        /// (단가 × 수량) 금액을 원 단위로 반올림
        /// 보건소에서 공급하는 면세의약품에 대해서는 공급가액으로 입력
        /// 합계금액 기준
        /// </summary>
        public decimal? SupplyAmount { get; set; }
        /// <summary>
        /// 할인율
        /// 할인율(%)
        /// </summary>
        public decimal? DiscountRate { get; set; }
        /// <summary>
        /// 할인액
        /// 할인이 없으면 기본값은 0이다.
        /// </summary>
        public decimal? DiscountAmount { get; set; }

        /// <summary>
        /// Insurance company code
        /// NHIF 보험사 코드
        /// </summary>
        public string InsuranceCompanyCode { get; set; }

        /// <summary>
        /// Insurance company name
        /// 보험사 이름
        /// </summary>
        public string InsuranceCompanyName { get; set; }

        /// <summary>
        /// Insurance rate
        /// 보험금율
        /// </summary>
        public int? InsuranceRate { get; set; }

        /// <summary>
        /// Insurance amount
        /// 할인이 적용되는 천장가격(최대지불액)
        /// </summary>
        public decimal? InsuranceAmount { get; set; }

        /// <summary>
        /// 과세유형
        /// RRAPI-DATACODE(Y024) | Taxation Codes
        /// 각 상품의 과세유형을 나누는 코드 참조
        /// </summary>
        public TaxTypeRWValueObject TaxationType { get; set; }
        /// <summary>
        /// 과세대상금액(항목)
        /// 원 단위 금액
        /// 합계금액 기준
        /// </summary>
        public decimal? TaxableAmount { get; set; }
        /// <summary>
        /// 세금액
        /// 원 단위 금액
        /// </summary>
        public decimal? TaxAmount { get; set; }
        /// <summary>
        /// 합계금액(항목)
        /// 원 단위 금액
        /// </summary>
        public decimal? TotalAmount { get; set; }
    }
}
