/*
 * Carries one sale transaction, with a nested receipt and a list of line items. Numbers are
 * nullable, so an unset value stays null instead of becoming zero. Dates, codes and yes/no flags
 * are plain strings, and no format is checked here. Nothing in the class computes or checks
 * values: the totals, the per-letter tax fields and TotalItemCount are each set separately by the
 * caller.
 */
using System;
using System.Collections.Generic;

namespace LordeRio.Models.Dto.SaveSale
{
    public class SaveSaleDto                                            // 48. T_TRNSC_SALE
    {
        public string Tin { get; set; }                                 // 1. tin       - PRIMARY

        /// <summary>
        /// BranchId is the only scalar property here without a numbered comment.
        /// </summary>
        public string BranchId { get; set; }

        /// <summary>
        /// Declared as Decimal? rather than an integer type, so an invoice number is held as a
        /// decimal and may be null.
        /// </summary>
        public Decimal? InvoiceNumber { get; set; }                     // 3. invcNo

        public Decimal? OriginalInvoiceNumber { get; set; }             // 4.  orgInvcNo

        public string CustomerTin { get; set; }                         // 5.  custTin              ->  CHAR(20)

        // T_TRNSC_PURCHS_SALES_INFO PK bhf_id
        public string PurchaseCode { get; set; }                        // 6.  purchaseCode

        public string CustomerName { get; set; }                        // 7.  custNm               ->  Char(50)

        // 10 자리 숫자 타입 마스터상 09312140
        public string SalesTypeCode { get; set; }                       // 8.  salesTyCd

        public string ReceiptTypeCode { get; set; }                     // 9.  rcptTyCd

        // 97 자리 숫자 업무상 코드 타입 마스터상 97309_
        public string PaymentTypeCode { get; set; }                     // 10. pmtTyCd

        public string InvoiceStatusCode { get; set; }                   // 11. invcStatCd

        public string ValidatedDate { get; set; }                       // 12. cfmDt

        public string SaleDate { get; set; }                            // 13. salesDt

        public string StockReleasedDate { get; set; }                   // 14. stockRlsDt

        public string CancelReqeuestedDate { get; set; }                // 15. cnclReqDt

        public string CanceledDate { get; set; }                        // 16. cnclDt

        public string RefundedDate { get; set; }                        // 17. refundDt

        public string RefundedReasonCode { get; set; }                  // 18. refundRsnCd

        /// <summary>
        /// The count is unsigned, so it cannot be negative, and it is not derived from
        /// ItemList.Count.
        /// </summary>
        public UInt32? TotalItemCount { get; set; }                     // 19. totItemCnt

        /// <summary>
        /// Taxable amount, tax rate and tax amount come in four parallel sets named by the letters
        /// A to D; the letter links TaxableAmountB, TaxRateB and TaxAmtB, and no code ties one set
        /// to another.
        /// </summary>
        public Decimal? TaxableAmountA { get; set; }                    // 20. taxblAmtA

        public Decimal? TaxableAmountB { get; set; }                    // 21. taxblAmtB

        public Decimal? TaxableAmountC { get; set; }                    // 22. taxblAmtC
        
        public Decimal? TaxableAmountD { get; set; }                    // 23. taxblAmtD
        
        public Decimal? TaxRateA { get; set; }                          // 24. taxRtA
        
        public Decimal? TaxRateB { get; set; }                          // 25. taxRtB
        
        public Decimal? TaxRateC { get; set; }                          // 26. taxRtC
        
        public Decimal? TaxRateD { get; set; }                          // 27. taxRtD
        
        public Decimal? TaxAmtA { get; set; }                           // 28. taxAmtA
        
        public Decimal? TaxAmtB { get; set; }                           // 29. taxAmtB
        
        public Decimal? TaxAmtC { get; set; }                           // 30. taxAmtC
        
        public Decimal? TaxAmtD { get; set; }                           // 31. taxAmtD

        /// <summary>
        /// These totals are stored values, not sums; setting TaxAmtA does not change
        /// TotalTaxAmount.
        /// </summary>
        public Decimal? TotalTaxableAmount { get; set; }                // 32. totTaxblAmt
        public Decimal? TotalTaxAmount { get; set; }                    // 33. totTaxAmt
        public Decimal? TotalAmount { get; set; }                       // 34. totAmt

        /// <summary>
        /// This yes/no field is a string, not a bool, so any text can be stored in it.
        /// </summary>
        public string PurchaseAcceptYesNo { get; set; }                 // 35  purchaseAcceptYn
        
        public string Remark { get; set; }                              // 36. remark

        // CHAR 20
        public string RegistrantId { get; set; }                        // 37. regrId               ->  CHAR(20)            ***

        // CHAR 50 NOT NULL
        public string RegistrantName { get; set; }                      // 38. regrNm

        // CHAR 20
        public string ModifierId { get; set; }                          // 39. modrId               ->  CHAR(20)   *****

        // CHAR 50 NOT NULL
        public string ModifierName { get; set; }                        // 40. modrNm

        /// <summary>
        /// Receipt and ItemList have no initializer, so both stay null until assigned and readers
        /// must check before use.
        /// </summary>
        public SaveSaleReceiptDto Receipt { get; set; }                 // 41. receipt

        public List<SaveSaleItemInfoDto> ItemList { get; set; }         // 42. itemList
    }
}
