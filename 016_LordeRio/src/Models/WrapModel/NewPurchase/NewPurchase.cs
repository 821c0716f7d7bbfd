using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace LordeRio.Models.WrapModel.NewPurchase
{
    /// <summary>
    /// Typed form of a whole purchase, built from SavePurchaseDto. Codes that fail to parse become
    /// null and dates that fail to parse stay null.
    /// </summary>
    public class NewPurchase
    {
        /// <summary>
        /// The transfer object and its ItemList must be non-null. All amounts are copied without
        /// checks.
        /// </summary>
        public NewPurchase(SavePurchaseDto dto)
        {
            this.Tin=dto.Tin;
            this.BranchId=dto.BranchId;
            this.InvoiceNumber=dto.InvoiceNumber;
            this.OriginalInvoiceNumber=dto.OriginalInvoiceNumber;
            this.SupplierTin=dto.SupplierTin;
            this.SupplierBranchId=dto.SupplierBranchId;
            this.SupplierName=dto.SupplierName;
            this.SupplierInvoiceNumber=dto.SupplierInvoiceNumber;
            // Enum.TryParse is case-sensitive and accepts undefined numbers given as text. A
            // failed parse leaves the field null instead of throwing.
            this.RegistrationType=Enum.TryParse(dto.RegistrationTypeCode, out RegistrationType regCode) ? RegistrationTypeValueObject.Create(regCode) : null;
            // The purchase type reuses the TransactionType enumeration that sales also use.
            this.PurchaseType=Enum.TryParse(dto.PurchaseTypeCode, out TransactionType purCode) ? TransactionTypeValueObject.Create(purCode) : null;
            // Uses PurchaseReceiptType, not the sales receipt enumeration, so sale receipt codes
            // may fail to parse here.
            this.ReceiptType=Enum.TryParse(dto.ReceiptTypeCode, out PurchaseReceiptType code) ? PurchaseReceiptTypeValueObject.Create(code) : null;
            this.PaymentType=Enum.TryParse(dto.PaymentTypeCode, out PaymentMethod payCode) ? PaymentMethodValueObject.Create(payCode) : null;
            this.PurchaseStatus=Enum.TryParse(dto.PurchaseStatusCode, out TransactionProgress purChaseCode) ? TransactionProgressValueObject.Create(purChaseCode) : null;

            // Parsed in the current culture. On failure the date stays null.
            if(DateTime.TryParse(dto.ValidatedDate, out DateTime vDate))
                this.ValidatedDate=vDate;

            // Tries the compact eight-digit form first, with the invariant culture, so it does not
            // depend on the machine's settings.
            if(DateTime.TryParseExact(dto.PurchaseDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime purDate))
                this.PurchaseDate=purDate;

            // A general parse in the current culture runs afterwards. When it also succeeds, its
            // result replaces the one from the exact parse.
            if(DateTime.TryParse(dto.PurchaseDate, out DateTime pDate))
                this.PurchaseDate=pDate;

            // The remaining dates are parsed only with the culture-dependent general parse. Each
            // stays null on failure.
            if(DateTime.TryParse(dto.WarehousingDate, out DateTime wDate))
                this.WarehousingDate=wDate;
            if(DateTime.TryParse(dto.CancelReqeuestedDate, out DateTime crDate))
                this.CancelReqeuestedDate=crDate;
            if(DateTime.TryParse(dto.CanceledDate, out DateTime cDate))
                this.CanceledDate=cDate;
            if(DateTime.TryParse(dto.RefundedDate, out DateTime rDate))
                this.RefundedDate=rDate;

            // The count is copied as given and is never compared with ItemList.Count.
            this.TotalItemCount=dto.TotalItemCount;
            // Per-type amounts, rates and taxes are copied unchanged. No total is derived or
            // checked here.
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

            // Item order is preserved. A null ItemList throws an ArgumentNullException, and an
            // empty one gives an empty list.
            this.ItemList=dto.ItemList.Select(i => new NewPurchaseItemInfoRW(i)).ToList();
        }

        /// <summary>
        /// TIN
        /// 매입자 정보
        /// </summary>
        public string Tin { get; set; }
        /// <summary>
        /// 지점 아이디
        /// 남/해 : 00
        /// </summary>
        public string BranchId { get; set; }
        /// <summary>
        /// 인보이스 번호
        /// </summary>
        public long? InvoiceNumber { get; set; }               // 또는 TrdInvcNo
        /// <summary>
        /// 원계산서 번호
        /// </summary>
        public long? OriginalInvoiceNumber { get; set; }       // 또는 OrgTrdInvcNo
        /// <summary>
        /// 공급자 정보
        /// 공급자 TIN; supplier TIN
        /// </summary>
        public string SupplierTin { get; set; }
        /// <summary>
        /// 공급자 지점 아이디
        /// </summary>
        public string SupplierBranchId { get; set; }
        /// <summary>
        /// 공급자 명칭; supplier name
        /// </summary>
        public string SupplierName { get; set; }
        /// <summary>
        /// 공급자 인보이스번호
        /// 이 계산서를 최초 생성한 판매자가 기록한 자신만의 고유 인보이스 번호
        /// </summary>
        public long? SupplierInvoiceNumber { get; set; }  // plainInvcNo 
        /// <summary>
        /// 등록유형
        /// </summary>
        public RegistrationTypeValueObject RegistrationType { get; set; }
        /// <summary>
        /// 거래 유형
        /// 매출매입
        /// </summary>
        public TransactionTypeValueObject PurchaseType { get; set; }
        /// <summary>
        /// 영수증 종류
        /// 계산서,현상
        /// </summary>
        public PurchaseReceiptTypeValueObject ReceiptType { get; set; }
        /// <summary>
        /// 대금결제종류
        /// 결제 형태
        /// 거래금액 결제 수단
        /// 현금/신용카드/현금외수증/모바일결제
        /// </summary>
        public PaymentMethodValueObject PaymentType { get; set; }
        /// <summary>
        /// 전송상태
        /// 영수증상태코드(계산서상태코드)
        /// 확인/입고/취소/반품/전송대기/전송완료/전송실패
        /// 보류
        /// </summary>
        public TransactionProgressValueObject PurchaseStatus { get; set; }
        /// <summary>
        /// 승인일시
        /// 승인 일시
        /// 거래승인일시
        /// </summary>
        public DateTime? ValidatedDate { get; set; }
        /// <summary>
        /// 매입일자
        /// yyyyMMdd
        /// </summary>
        public DateTime? PurchaseDate { get; set; }
        /// <summary>
        /// 입고일시
        /// </summary>
        public DateTime? WarehousingDate { get; set; }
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
        /// Remark
        /// 기타정보(계산서)
        /// </summary>
        public string Remark { get; set; }
        /// <summary>
        /// 영수증등록자#                   [선택]
        /// used to refer to the issuer of the receipt
        /// 영수증등록자
        /// 영수증 발행자에 대해 참조하는 데 사용됩니다.
        /// VARCHAR2(56)
        /// </summary>
        public string RegistrantId { get; set; }
        /// <summary>
        /// 영수증등록자이름#                 [선택]
        /// used to refer to the issuer of the receipt
        /// 영수증발행자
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
        /// VARCHAR2(56)
        /// </summary>
        public string ModifierName { get; set; }
        /// <summary>
        /// 영수증 항목
        /// </summary>
        public List<NewPurchaseItemInfoRW> ItemList { get; set; }
    }
}
