/*
 * Holds one item line of a stock movement, carried in SaveStockItemsDto.ItemList, with item codes,
 * package and unit quantities, price and tax fields.
 */
using System;

namespace LordeRio.Models.Dto.SaveStockItems
{
    public class SaveStockItemInformationDto                                                                        // 52. T_STCK_INOUTPUT_ITEM_INFO
    {
        /// <summary>
        /// Nullable&lt;UInt32&gt; is the same type as UInt32?, written in long form.
        /// </summary>
        public Nullable<UInt32> ItemSequence { get; set; }           // 1. itemSeq    ***

        public string ItemCode { get; set; }                    // 2. itemCd      - PRIMARY 

        public string ItemClassificationCode { get; set; }      // 3. itemClsCd   - NOT NULL
         
        public string ItemName { get; set; }                    // 4. itemNm

        public string Barcode { get; set; }                     // 5. barcode     - PRIMARY

        public string PackagingUnitCode { get; set; }           // 6. pkgUnitCd   - NOT NULL

        /// <summary>
        /// PackageQuantity and UnitQuantity are separate values; nothing here converts one into the
        /// other.
        /// </summary>
        public Decimal? PackageQuantity { get; set; }             // 7. pkg

        public string QuantityUnitCode { get; set; }            // 8. qtyUnitCd   - NOT NULL

        public Decimal? UnitQuantity { get; set; }                // 9. qty

        /// <summary>
        /// The expiry date is a free-form string, and the type accepts null despite the NOT NULL
        /// note.
        /// </summary>
        public string ItemExpiredDate { get; set; }             // 10. itemExprDt  - NOT NULL

        public Decimal? UnitPrice { get; set; }                 // 11. prc

        public Decimal? SupplyAmount { get; set; }                // 12. splyAmt

        public Decimal? DiscountAmount { get; set; }            // 13. dcAmt

        public Decimal? TaxableAmount { get; set; }             // 14. taxblAmt

        public string TaxationTypeCode { get; set; }            // 15. taxTyCd

        public Decimal? TaxAmount { get; set; }                 // 16. taxAmt

        public Decimal? TotalAmount { get; set; }               // 17. totAmt
    }
}
