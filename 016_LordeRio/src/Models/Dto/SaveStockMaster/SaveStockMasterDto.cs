using System;

namespace LordeRio.Models.Dto.SaveStockMaster
{
    // (56)(VSCU-08-2-01) - Database table mapping -> T_STOCK_MASTER_INFO
    public class SaveStockMasterDto
    {
        public string Tin { get; set; }                         // 1. tin         - PRIMARY

        /// <summary>
        /// BranchId is a string although noted as int, so leading zeros are kept as given.
        /// </summary>
        public string BranchId { get; set; }                    // 2. bhfId       - PRIMARY   - int

        public string ItemCode { get; set; }                    // 3. itemCd      - PRIMARY 

        /// <summary>
        /// RemainQuantity is nullable despite the NOT NULL note; it stays null unless the caller
        /// sets it.
        /// </summary>
        public Decimal? RemainQuantity { get; set; }            // 4. rsdQty      - NOT NULL

        // CHAR30
        public string RegistrantId { get; set; }                     // 5. regrId      - NOT NULL 

        public string RegistrantName { get; set; }                   // 6. regrNm      - NOT NULL

        // CHAR30
        public string ModifierName { get; set; }                     // 7. modrNm      - NOT NULL

        // CHAR
        public string ModifierId { get; set; }                      // 8. modrId      - NOT NULL
    }
}
