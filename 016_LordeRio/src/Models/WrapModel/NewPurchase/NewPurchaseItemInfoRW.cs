using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using System;

namespace LordeRio.Models.WrapModel.NewPurchase
{
    /// <summary>
    /// Typed form of one purchase line item. Code fields that cannot be parsed are left null
    /// instead of failing the whole purchase.
    /// </summary>
    public class NewPurchaseItemInfoRW
    {
        /// <summary>
        /// The transfer object must not be null. Amounts are copied without being recomputed, so
        /// the line totals are only as consistent as the input.
        /// </summary>
        public NewPurchaseItemInfoRW(SavePurchaseItemInfoDto dto)
        {
            this.ItemSequenceNumber=dto.ItemSequenceNumber;
            this.ItemCode=dto.ItemCode;
            this.ItemClassificationCode=dto.ItemClassificationCode;
            this.ItemName=dto.ItemName;
            this.Barcode=dto.Barcode;
            this.SupplierItemClassificationCode=dto.SupplierItemClassificationCode;
            this.SupplierItemCode=dto.SupplierItemCode;
            this.SupplierItemName=dto.SupplierItemName;
            // Enum.TryParse is case-sensitive here and also accepts numeric text. A number that is
            // not a defined member still parses, so a value such as "99" gives a value object
            // rather than null. Null or empty text gives null.
            this.PackagingUnit=Enum.TryParse(dto.PackagingUnitCode, out PackagingUnitCode packagingUnit) ? PackagingUnitCodeValueObject.Create(packagingUnit) : null;
            this.Package=dto.Package;
            // Create may throw for a code it does not accept. Any exception is caught so that one
            // bad unit code leaves QuantityUnit null instead of stopping the conversion.
            try
            {
                // Null or empty codes skip Create entirely, so QuantityUnit keeps its default of
                // null.
                if(!string.IsNullOrEmpty(dto.QuantityUnitCode))
                    this.QuantityUnit=UnitOfQuantityCodeValueObject.Create(dto.QuantityUnitCode);
            }
            catch(Exception)
            {
                this.QuantityUnit=null;
            }
            this.Quantity=dto.Quantity;
            this.UnitPrice=dto.UnitPrice;
            this.SupplyAmount=dto.SupplyAmount;
            this.DiscountRate=dto.DiscountRate;
            this.DiscountAmount=dto.DiscountAmount;
            this.TaxableAmount=dto.TaxableAmount;
            // Uses the same TryParse rule as the packaging unit. Text that is neither a member
            // name nor a number leaves TaxationType null.
            this.TaxationType=Enum.TryParse(dto.TaxationTypeCode, out TaxTypeRW code) ? TaxTypeRWValueObject.Create(code) : null;
            this.TaxAmount=dto.TaxAmount;
            this.TotalAmount=dto.TotalAmount;

            // DateTime.TryParse follows the current culture's formats, so the same text can parse
            // on one machine and not on another. On failure ItemExpiredDate stays null.
            if(DateTime.TryParse(dto.ItemExpiredDate, out DateTime itemExpiredDate))
                this.ItemExpiredDate=itemExpiredDate;
        }

        /// <summary>
        /// 항목 일련번호
        /// </summary>
        public uint? ItemSequenceNumber { get; set; }
        /// <summary>
        /// 항목코드
        /// 실제 판매되었던 항목 코드
        /// 표준시스템에서 부여한 항목 코드
        /// </summary>
        public string ItemCode { get; set; }
        /// <summary>
        /// 항목분류코드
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
        /// 공급자 항목분류코드
        /// </summary>
        public string SupplierItemClassificationCode { get; set; }
        /// <summary>
        /// 공급자 품목코드
        /// 도매상 등 공급자의 매출신고용 송품자에게 전송한 인보이스의 품목코드
        /// 선택입력(계산서 발급자의 품목코드가 있는 경우만 보낸다)
        /// </summary>
        public string SupplierItemCode { get; set; }
        /// <summary>
        /// 공급자 품목명칭
        /// 도매상 등 공급자의 매출신고용 송품자에게 전송한 인보이스의 품목명칭
        /// 선택입력(계산서 발급자의 품목명칭(한글)이 있는 경우만 보낸다)
        /// </summary>
        public string SupplierItemName { get; set; }

        /// <summary>
        /// 포장단위
        /// 보유코드:WH.CD.GDS.CL000405 (보유코드에 상세내역 확인가능)
        /// </summary>
        public PackagingUnitCodeValueObject PackagingUnit { get; set; }
        /// <summary>
        /// 포장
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
        /// 과세가액을 수량으로 나눈 금액을 원 단위 아래(11자리 이하)로 계산하여 소수점 이하 4자리까지 표시
        /// </summary>
        public decimal? UnitPrice { get; set; }
        /// <summary>
        /// 공급가액
        /// 단가 X 수량
        /// 원단위 금액
        /// </summary>
        public decimal? SupplyAmount { get; set; }
        /// <summary>
        /// 할인율
        /// FLOATNUM13.10
        /// 백분율로 표시
        /// 예) 50.5% = 50.5
        /// </summary>
        public decimal? DiscountRate { get; set; }
        /// <summary>
        /// 할인액
        /// 할인이 없으면 기본값은 0이다.
        /// 원단위의 금액
        /// </summary>
        public decimal? DiscountAmount { get; set; }
        /// <summary>
        /// 과세대상금액(항목)
        /// 공급가액 - 할인액
        /// 원단위 금액
        /// </summary>
        public decimal? TaxableAmount { get; set; }

        /// <summary>
        /// 과세유형
        /// [A/B/C/D]
        /// 보유코드 : WH.CD.TXN.CL000949
        /// </summary>
        public TaxTypeRWValueObject TaxationType { get; set; }
        /// <summary>
        /// 세금액(항목)
        /// (과세대상금액 -할인액)×0.18
        /// 원단위 금액
        /// </summary>
        public decimal? TaxAmount { get; set; }
        /// <summary>
        /// 합계금액(항목)
        /// 원단위 금액
        /// (공급가액(합계) + 세금(합계))-(항목)할인(합계)
        /// </summary>
        public decimal? TotalAmount { get; set; }
        /// <summary>
        /// 제품 만료일자
        /// YYYYMMDD
        /// </summary>
        public DateTime? ItemExpiredDate { get; set; }
    }
}
