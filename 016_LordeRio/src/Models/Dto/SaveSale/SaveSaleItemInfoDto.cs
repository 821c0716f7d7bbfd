/*
 * Holds one line item of a sale as carried in SaveSaleDto.ItemList, with quantity, price,
 * discount, insurance and tax fields that are all nullable and none computed here.
 */
using System;

namespace LordeRio.Models.Dto.SaveSale
{
    public class SaveSaleItemInfoDto                                                        // 49. T_TRNSC_SALE_ITEM_INFO
    {

        public UInt32? ItemSequenceNumber { get; set; }          // 1. itemSeq

        public string ItemCode { get; set; }                    // 2. itemCd

        public string ItemClassificationCode { get; set; }      // 3. itemClsCd

        public string ItemName { get; set; }                    // 4. itemNm

        public string Barcode { get; set; }                     // 5. barCode

        public string PackagingUnitCode { get; set; }           // 6. pkgUnitCd

        public Decimal? Package { get; set; }                   // 7. pkg

        public string QuantityUnitCode { get; set; }            // 8. qtyUnitCd

        public Decimal? Quantity { get; set; }                     // 9. qty

        public Decimal? UnitPrice { get; set; }                   // 10. prc

        /// <summary>
        /// SupplyAmount, DiscountAmount, TaxableAmount, TaxAmount and TotalAmount are separate
        /// stored values; nothing here derives them from Quantity and UnitPrice.
        /// </summary>
        public Decimal? SupplyAmount { get; set; }                // 11. splyAmt

        public Decimal? DiscountRate { get; set; }                 // 12. dcRt

        public Decimal? DiscountAmount { get; set; }              // 13. dcAmt

        public string InsuranceCompanyCode { get; set; }        // 14. isrccCd

        public string InsuranceCompanyName { get; set; }        // 15. isrccNm

        /// <summary>
        /// InsuranceRate is Int32?, unlike the Decimal? DiscountRate, so a fractional insurance
        /// rate cannot be stored.
        /// </summary>
        public Int32? InsuranceRate { get; set; }                  // 16. isrcRt

        public Decimal? InsuranceAmount { get; set; }             // 17.  isrcAmt

        public string TaxationTypeCode { get; set; }            // 18. taxTyCd

        public Decimal? TaxableAmount { get; set; }             // 19. taxblAmt

        public Decimal? TaxAmount { get; set; }                 // 20. taxAmt

        public Decimal? TotalAmount { get; set; }               // 21. totAmt
    }
}
