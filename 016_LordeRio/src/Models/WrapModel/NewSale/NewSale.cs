using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using LordeRio.Models.Dto.SaveSale;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LordeRio.Models.WrapModel.NewSale
{
    /// <summary>
    /// Typed form of a whole sale. It holds the header fields, the receipt block and the line
    /// items, and parsing failures on codes and dates leave those fields null.
    /// </summary>
    public class NewSale
    {
        /// <summary>
        /// The transfer object, its Receipt and its ItemList must all be non-null, or construction
        /// throws partway through.
        /// </summary>
        public NewSale(SaveSaleDto dto)
        {
            this.Tin=dto.Tin;
            this.BranchId=dto.BranchId;
            this.InvoiceNumber=dto.InvoiceNumber;
            this.OriginalInvoiceNumber=dto.OriginalInvoiceNumber;
            this.CustomerTin=dto.CustomerTin;
            this.PurchaseCode=dto.PurchaseCode;
            this.CustomerName=dto.CustomerName;
            // Each code uses Enum.TryParse, which is case-sensitive and accepts numeric text even
            // when the number is not a defined member. Text that fails to parse sets the field to
            // null, so a bad code is never reported as an error.
            this.SalesType=Enum.TryParse(dto.SalesTypeCode, out TransactionType txnCode) ? TransactionTypeValueObject.Create(txnCode) : null;
            // Sale and purchase use different receipt enumerations, so a code that is valid for
            // one may be null for the other.
            this.ReceiptType=Enum.TryParse(dto.ReceiptTypeCode, out SalesReceiptType code) ? SalesReceiptTypeValueObject.Create(code) : null;
            this.PaymentType=Enum.TryParse(dto.PaymentTypeCode, out PaymentMethod payCode) ? PaymentMethodValueObject.Create(payCode) : null;
            this.InvoiceStatus=Enum.TryParse(dto.InvoiceStatusCode, out TransactionProgress invoiceCode) ? TransactionProgressValueObject.Create(invoiceCode) : null;
            // Each date uses DateTime.TryParse in the current culture. A failed parse leaves the
            // field null, and an empty source string is treated the same as a missing one.
            if(DateTime.TryParse(dto.ValidatedDate, out DateTime vDate))
                this.ValidatedDate=vDate;
            if(DateTime.TryParse(dto.SaleDate, out DateTime sDate))
                this.SaleDate=sDate;
            if(DateTime.TryParse(dto.StockReleasedDate, out DateTime sReleasedDate))
                this.StockReleasedDate=sReleasedDate;
            if(DateTime.TryParse(dto.CancelReqeuestedDate, out DateTime cReqdDate))
                this.CancelReqeuestedDate=cReqdDate;
            if(DateTime.TryParse(dto.CanceledDate, out DateTime cDate))
                this.CanceledDate=cDate;
            if(DateTime.TryParse(dto.RefundedDate, out DateTime rDate))
                this.RefundedDate=rDate;
            // An unparsable or absent refund reason gives null, which is the normal case for a
            // sale that was not refunded.
            this.RefundedReason=Enum.TryParse(dto.RefundedReasonCode, out RefundReasonType code2) ? RefundReasonCodeValueObject.Create(code2) : null;
            // The count is copied as given and is never compared with ItemList.Count.
            this.TotalItemCount=dto.TotalItemCount;
            // Per-type amounts, rates and taxes pass through unchanged. No total is derived from
            // them.
            this.TaxableAmountA=dto.TaxableAmountA;
            this.TaxableAmountB=dto.TaxableAmountB;
            this.TaxableAmountC=dto.TaxableAmountC;
            this.TaxableAmountD=dto.TaxableAmountD;
            this.TaxRateA=dto.TaxRateA;
            this.TaxRateB=dto.TaxRateB;
            this.TaxRateC=dto.TaxRateC;
            this.TaxRateD=dto.TaxRateD;
            this.TaxAmtA=dto.TaxAmtA;
            this.TaxAmtB=dto.TaxAmtB;
            this.TaxAmtC=dto.TaxAmtC;
            this.TaxAmtD=dto.TaxAmtD;
            this.TotalTaxableAmount=dto.TotalTaxableAmount;
            this.TotalTaxAmount=dto.TotalTaxAmount;
            this.TotalAmount=dto.TotalAmount;
            this.Remark=dto.Remark;
            this.RegistrantName=dto.RegistrantName;
            this.RegistrantId=dto.RegistrantId;
            this.ModifierName=dto.ModifierName;
            this.ModifierId=dto.ModifierId;

            // If dto.Receipt is null, the NewSaleReceipt constructor throws a
            // NullReferenceException.
            this.Receipt=new NewSaleReceipt(dto.Receipt);
            // The item order of the source is kept. A null ItemList makes Select throw an
            // ArgumentNullException, and an empty one gives an empty list.
            this.ItemList=dto.ItemList.Select(i => new NewSaleItemInfoRW(i)).ToList();
        }



        /// <summary>
        /// TIN
        /// 공급자 정보 또는 반품업체 정보
        /// </summary>
        public string Tin { get; set; }                      // 또는 SupplierTin
        /// <summary>
        /// 지점 아이디
        /// 남/해 : 00
        /// </summary>
        public string BranchId { get; set; }                 // 또는 SupBhfId
        /// <summary>
        /// 송품자 인보이스 번호; 거래인보이스번호; supplier invoice number
        /// 판매업자가 부여한 인보이스 고유번호
        /// </summary>
        public decimal? InvoiceNumber { get; set; }               // 또는 TrdInvcNo
        /// <summary>
        /// 원계산서 번호
        /// </summary>
        public decimal? OriginalInvoiceNumber { get; set; }       // 또는 OrgTrdInvcNo
        /// <summary>
        /// 구매자 정보(공급받는자 정보)
        /// 구매자 TIN; buyer TIN
        /// </summary>
        public string CustomerTin { get; set; }                 // 또는 BuyerTin
        /// <summary>
        /// 구매검증 코드
        /// : 구매자가 제출하는 고객 PIN
        /// </summary>
        public string PurchaseCode { get; set; }
        /// <summary>
        /// 상품명칭(표시명세서) 구매자 법인(단체) 명칭
        /// 구매자 명칭; buyer name
        /// </summary>
        public string CustomerName { get; set; }             // 또는 BuyerNm
        /// <summary>
        /// 거래유형코드(매출구분코드)
        /// 판매유형
        /// </summary>
        public TransactionTypeValueObject SalesType { get; set; }
        /// <summary>
        /// 영수증 종류 
        /// 영수증 발행유형
        /// </summary>
        public SalesReceiptTypeValueObject ReceiptType { get; set; }
        /// <summary>
        /// 대금결제종류
        /// 결제 형태
        /// 거래금액 결제 수단
        /// 현금/신용카드/현금외수증/모바일결제
        /// </summary>
        public PaymentMethodValueObject PaymentType { get; set; }
        /// <summary>
        /// 영수증상태코드(계산서상태코드)
        /// 확인/입고/취소/반품/전송대기/전송완료/전송실패
        /// 보류
        /// </summary>
        public TransactionProgressValueObject InvoiceStatus { get; set; }
        /// <summary>
        /// 승인일시
        /// 승인 일시
        /// 거래승인일시
        /// </summary>
        public DateTime? ValidatedDate { get; set; }
        /// <summary>
        /// 영수증 발행 일시; 거래일자
        /// 판매자가 탑재되어 있는 POS 등 계산서 전송시스템의 현재 판매 문서의 날짜; 전송일시
        /// 영수증 일시
        /// </summary>
        public DateTime? SaleDate { get; set; }
        /// <summary>
        /// 재고출고결제일자; 반품일자
        /// 재고 출고일
        /// </summary>
        public DateTime? StockReleasedDate { get; set; }
        /// <summary>
        /// 취소요청일자
        /// </summary>
        public DateTime? CancelReqeuestedDate { get; set; }
        /// <summary>
        /// 영수증 취소일시
        /// </summary>
        public DateTime? CanceledDate { get; set; }
        /// <summary>
        /// 반품일자
        /// </summary>
        public DateTime? RefundedDate { get; set; }
        /// <summary>
        /// 반품사유코드
        /// </summary>
        public RefundReasonCodeValueObject RefundedReason { get; set; }
        /// <summary>
        /// 항목갯수
        /// int32
        /// 하위영수증에 대한 항목 배열 명세서의 전체 항목 수에 대한 정수
        /// [카드 취소 또는 반품에는 존재하지 않음]
        /// </summary>
        public uint? TotalItemCount { get; set; }
        /// <summary>
        /// A 과세대상금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxableAmountA { get; set; }
        /// <summary>
        /// B 과세대상금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxableAmountB { get; set; }
        /// <summary>
        /// C 과세대상금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxableAmountC { get; set; }
        /// <summary>
        /// D 과세대상금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxableAmountD { get; set; }
        /// <summary>
        /// TaxRateA
        /// 단계별 세율(%)
        /// number
        /// 단계별 세율(%)
        /// </summary>
        public decimal? TaxRateA { get; set; }
        /// <summary>
        /// B RATE
        /// number
        /// 단계별 세율(%)
        /// </summary>
        public decimal? TaxRateB { get; set; }
        /// <summary>
        /// C rate
        /// number
        /// 단계별 세율(%)
        /// </summary>
        public decimal? TaxRateC { get; set; }
        /// <summary>
        /// D RATE
        /// number
        /// 단계별 세율(%)
        /// </summary>
        public decimal? TaxRateD { get; set; }
        /// <summary>
        /// 세금액
        /// number(16,6)
        /// </summary>
        public decimal? TaxAmtA { get; set; }
        /// <summary>
        /// 세금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxAmtB { get; set; }
        /// <summary>
        /// 세금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxAmtC { get; set; }
        /// <summary>
        /// 세금액
        /// number(16,6)
        /// 원 단위의 금액
        /// </summary>
        public decimal? TaxAmtD { get; set; }
        /// <summary>
        /// 과세대상금액
        /// 이 영수증의 세금계산서 대상 금액 합계
        /// decimal
        /// 원 단위의 금액
        /// </summary>
        public decimal? TotalTaxableAmount { get; set; }
        /// <summary>
        /// 세금액
        /// number(16,6)
        /// 원 단위의 금액
        /// 이영수증세금합계
        /// </summary>
        public decimal? TotalTaxAmount { get; set; }
        /// <summary>
        /// 합계금액
        /// number(16,6)
        /// 원 단위의 금액
        /// 이 영수증의 합계금액(공급가액+세금합계-할인(항목)합계)
        /// </summary>
        public decimal? TotalAmount { get; set; }
        /// <summary>
        /// 구매 수령 여부
        /// Y/N
        /// </summary>
        public bool PurchaseAcceptYesNo { get; set; }
        /// <summary>
        /// 기타 정보(계산서)
        /// max(2000)
        /// </summary>
        public string Remark { get; set; }
        /// <summary>
        /// 영수증등록자#                   [선택]
        /// Receipt Registrant
        /// used to refer to the issuer of the receipt
        /// 영수증등록자
        /// 영수증 발행자에 대해 참조하는 데 사용됩니다.
        /// 
        /// VARCHAR2(56)
        /// </summary>
        public string RegistrantId { get; set; }
        /// <summary>
        /// 영수증등록자이름#                 [선택]
        /// used to refer to the issuer of the receipt
        /// 영수증발행자
        /// 
        /// VARCHAR2(56)
        /// </summary>
        public string RegistrantName { get; set; }
        /// <summary>
        /// 영수증수정자#                   [선택]
        /// used to refer to the new issuer when a receipt is modified and reissued
        /// 영수증을 수정하고 재발행할 때 새 발행자를 참조하는 데 사용
        /// </summary>
        public string ModifierId { get; set; }
        /// <summary>
        /// 영수증수정자이름#                 [선택]
        /// used to refer to the new issuer when a receipt is modified and reissued
        /// 영수증을 수정하고 재발행할 때 새 발행자를 참조하는 데 사용
        /// 
        /// VARCHAR2(56)
        /// </summary>
        public string ModifierName { get; set; }
        /// <summary>
        /// 영수증 정보(관리대장정보)
        /// 영수증 아이템
        /// </summary>
        public NewSaleReceipt Receipt { get; set; }
        /// <summary>
        /// 영수증 항목
        /// </summary>
        public List<NewSaleItemInfoRW> ItemList { get; set; }
    }
}
