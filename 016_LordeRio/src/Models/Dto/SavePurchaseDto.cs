using System.Collections.Generic;

namespace LordeRio.Models.Dto
{
    /// <summary>
    /// 매입 저장 요청(DTO)
    /// </summary>
    public class SavePurchaseDto
    {
        /// <summary>
        /// Raw purchase request. Codes and dates are kept as text here and are only parsed into
        /// types when NewPurchase is built from this object.
        /// </summary>
        public string Tin { get; set; }
        public string BranchId { get; set; }
        public long? InvoiceNumber { get; set; }
        public long? OriginalInvoiceNumber { get; set; }

        public string SupplierTin { get; set; }
        public string SupplierBranchId { get; set; }
        public string SupplierName { get; set; }

        public long? SupplierInvoiceNumber { get; set; }

        /// <summary>
        /// These code strings are matched by Enum.TryParse in NewPurchase, which is case-sensitive.
        /// A different spelling ends up as null there rather than raising an error.
        /// </summary>
        public string RegistrationTypeCode { get; set; }
        public string PurchaseTypeCode { get; set; }
        public string ReceiptTypeCode { get; set; }
        public string PaymentTypeCode { get; set; }
        /// <summary>
        /// The value is parsed into a TransactionProgress. The listed states only describe the
        /// intent, and nothing here enforces them.
        /// </summary>
        public string PurchaseStatusCode { get; set; }                 // 확인/입고/취소/반품/전송대기/성공/실패

        /// <summary>
        /// All date strings below are read with DateTime.TryParse in the current culture. Only
        /// PurchaseDate is also tried against an exact pattern.
        /// </summary>
        public string ValidatedDate { get; set; }

        /// <summary>
        /// NewPurchase first tries this exact eight-digit pattern and then a general parse.
        /// </summary>
        public string PurchaseDate { get; set; }               // yyyyMMdd

        public string WarehousingDate { get; set; }
        public string CancelReqeuestedDate { get; set; }
        public string CanceledDate { get; set; }
        public string RefundedDate { get; set; }
        /// <summary>
        /// This count is copied as given and is never checked against the number of entries in
        /// ItemList.
        /// </summary>
        public uint? TotalItemCount { get; set; }

        /// <summary>
        /// The A to D fields hold one taxable amount, rate and tax amount per tax type. They are
        /// copied as they are and are never summed or checked against the totals.
        /// </summary>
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

        public string RegistrantName { get; set; }
        public string RegistrantId { get; set; }
        public string ModifierName { get; set; }
        public string ModifierId { get; set; }

        /// <summary>
        /// NewPurchase calls Select on this list directly, so a null list throws an
        /// ArgumentNullException there. An empty list gives an empty item list.
        /// </summary>
        public List<SavePurchaseItemInfoDto> ItemList { get; set; }
    }
    /// <summary>
    /// Raw purchase line item. Its code and date strings are parsed by NewPurchaseItemInfoRW.
    /// </summary>
    public class SavePurchaseItemInfoDto
    {
        /// <summary>
        /// 항목 일련번호
        /// </summary>
        public uint? ItemSequenceNumber { get; set; }         // 1,2,3,... 순서대로
        /// <summary>
        /// 항목코드
        /// 실제 판매되었던 항목 코드
        /// 표준시스템에서 부여한 항목 코드
        /// </summary>
        public string ItemCode { get; set; }          // 항목코드
        /// <summary>
        /// 항목분류코드
        /// </summary>
        public string ItemClassificationCode { get; set; } // 항목분류코드
        /// <summary>
        /// 항목명칭
        /// </summary>
        public string ItemName { get; set; }         // 항목명칭
        /// <summary>
        /// 바코드
        /// </summary>
        public string Barcode { get; set; }          // 바코드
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
        public string PackagingUnitCode { get; set; }
        /// <summary>
        /// 포장
        /// </summary>
        public decimal? Package { get; set; }
        /// <summary>
        /// 수량단위
        /// </summary>
        public string QuantityUnitCode { get; set; }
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
        public decimal? SupplyAmount { get; set; }   // 항목가액
        /// <summary>
        /// 할인율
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
        public decimal? TaxableAmount { get; set; }   // 항목가액
        /// <summary>
        /// 과세유형
        /// 보유코드 : WH.CD.TXN.CL000949
        /// [A/B/C/D]
        /// </summary>
        public string TaxationTypeCode { get; set; }      // 항목과세구분코드
        /// <summary>
        /// 세금액(항목)
        /// 과세대상금액- 할인금액
        /// 원단위 금액
        /// </summary>
        public decimal? TaxAmount { get; set; }     // 항목세액
        /// <summary>
        /// 합계금액(항목)
        /// 원단위 금액
        /// (공급가액(합계) + 세금(합계) - (항목)할인(합계)
        /// </summary>
        public decimal? TotalAmount { get; set; }    // 항목합계가액
        /// <summary>
        /// 제품 만료일자
        /// YYYYMMDD
        /// </summary>
        public string ItemExpiredDate { get; set; }
    }
}
