/*
 * Describes a purchase received from a supplier: a header with supplier identity, invoice number,
 * dates, per-letter tax figures and totals, plus its item lines as
 * TransactionsPurchaseSalesItemInformationDto objects. The item class has the same properties as
 * SaveSaleItemInfoDto except its four insurance fields, so the shared names match one to one. As
 * in the other DTOs, totals and item counts are stored values, not computed from ItemList.
 */
using System;
using System.Collections.Generic;

namespace LordeRio.Models.Dto
{
    // (42)(VSCU-11-1-02) - Database table mapping -> T_TRNSC_PURCHS_SALES_INFO
    public class SelectPurchasesDto
    {
        /// <summary>
        /// WhDataService's lookups take a string named supplierTin and compare it with
        /// Partners.Bulstat or ECRReceipts.ECRID.
        /// </summary>
        public string SupplierTin { get; set; }                                     // 1. spplrTin

        public string SupplierName { get; set; }                                    // 2. spplrNm

        public string SupplierBranchId { get; set; }                                // 3. spplrBhfId

        /// <summary>
        /// This is a non-nullable Int64, so an unset invoice number reads as 0. WhDataService takes
        /// spplrInvcNo as a string, so a value such as 1042 must be formatted as "1042" before such
        /// a call.
        /// </summary>
        public Int64 SupplierInvoiceNumber { get; set; }                            // 4. spplrInvcNo

        public string SpplrSdcId { get; set; }                                      // 5. spplrSdcId

        public string SpplrMrcNo { get; set; }                                      // 6. spplrMrcNo

        public string ReceiptTypeCode { get; set; }                                 // 7. rcptTyCd

        public string PaymentTypeCode { get; set; }                                 // 8. pmtTyCd

        public string ValidatedDate { get; set; }                                   // 9. cfmDt

        public string SaleDate { get; set; }                                        // 10. salesDt

        public string StockReleasedDate { get; set; }                               // 11. stockRlsDt

        public UInt32? TotalItemCount { get; set; }                                 // 12. totItemCnt

        /// <summary>
        /// The fields from TaxableAmountA to TaxAmtD follow the same A to D grouping as
        /// SaveSaleDto: one letter links an amount, a rate and a tax.
        /// </summary>
        public Decimal? TaxableAmountA { get; set; }                                // 13. 

        public Decimal? TaxableAmountB { get; set; }                                // 14.

        public Decimal? TaxableAmountC { get; set; }                                // 15.

        public Decimal? TaxableAmountD { get; set; }                                // 16.

        public Decimal? TaxRateA { get; set; }                                      // 17.

        public Decimal? TaxRateB { get; set; }                                      // 18.

        public Decimal? TaxRateC { get; set; }                                      // 19.

        public Decimal? TaxRateD { get; set; }                                      // 20.

        public Decimal? TaxAmtA { get; set; }                                       // 21.

        public Decimal? TaxAmtB { get; set; }                                       // 22.

        public Decimal? TaxAmtC { get; set; }                                       // 23.

        public Decimal? TaxAmtD { get; set; }                                       // 24.

        public Decimal? TotalTaxableAmount { get; set; }                            // 25. totTaxblAmt

        public Decimal? TotalTaxAmount { get; set; }                                // 26. totTaxAmt

        public Decimal? TotalAmount { get; set; }                                   // 27. totAmt

        public string Remark { get; set; }                                          // 28. remark

        /// <summary>
        /// ItemList is null until assigned, and TotalItemCount is not kept in step with it.
        /// </summary>
        public List<TransactionsPurchaseSalesItemInformationDto> ItemList { get; set; } // 29. itemList
    }

    // (VSCU-TransactSelect) - Database table mapping -> 
    public class TransactionsPurchaseSalesItemInformationDto    // 29. T_TRNSC_ITEM_INFO
    {
        /// <summary>
        /// The tax fields are numbered 14 to 16 here, the positions where SaveSaleItemInfoDto has
        /// its insurance fields.
        /// </summary>
        public UInt32? ItemSequenceNumber { get; set; }          // 1. itemSeq

        public string ItemCode { get; set; }                    // 2. itemCd

        public string ItemClassificationCode { get; set; }      // 3. itemClsCd

        public string ItemName { get; set; }                    // 4. itemNm

        public string Barcode { get; set; }                     // 5. barCode

        public string PackagingUnitCode { get; set; }           // 6. pkgUnitCd

        /// <summary>
        /// Package and Quantity are separate values, and SupplyAmount and the later amounts are
        /// stored rather than derived from them.
        /// </summary>
        public Decimal? Package { get; set; }                      // 7. pkg

        public string QuantityUnitCode { get; set; }            // 8. qtyUnitCd

        public Decimal? Quantity { get; set; }                     // 9. qty

        public Decimal? UnitPrice { get; set; }                    // 10. prc

        public Decimal? SupplyAmount { get; set; }                 // 11. splyAmt

        /// <summary>
        /// DiscountRate and DiscountAmount are each stored on their own.
        /// </summary>
        public Decimal? DiscountRate { get; set; }                 // 12. dcRt

        public Decimal? DiscountAmount { get; set; }               // 13. dcAmt

        public string TaxationTypeCode { get; set; }            // 14. taxTyCd

        public Decimal? TaxableAmount { get; set; }                // 15. taxblAmt

        public Decimal? TaxAmount { get; set; }                    // 16. taxAmt

        public Decimal? TotalAmount { get; set; }                  // 17. totAmt
    }
}
