/*
 * Carries one stock movement header, with its item lines in ItemList as
 * SaveStockItemInformationDto objects. Movement numbers are nullable Int64 values, totals are
 * nullable decimals and the item count is an unsigned int; none of them is checked against
 * ItemList. Dates, codes, customer and registrant fields are strings, and the class does not
 * enforce their CHAR length notes.
 */
using System;
using System.Collections.Generic;

namespace LordeRio.Models.Dto.SaveStockItems
{
    // (VSCU-08-2-02) - Database table mapping -> T_STCK_INOUTPUT_INFO
    public class SaveStockItemsDto                                                              // 51. T_STCK_INOUTPUT_INFO
    {
        public string Tin { get; set; }                                                          // 1. tin                        - PRIMARY 

        public string BranchId { get; set; }
        
        /// <summary>
        /// Declared as Nullable&lt;Int64&gt;, so a movement number stays null until assigned
        /// instead of defaulting to 0.
        /// </summary>
        public Nullable<Int64> StoredAndReleasedNumber { get; set; }                             // 3. sarNo (T 하고 오른쪽에 숫자) - PRIMARY 

        /// <summary>
        /// Holds another movement's number. It is independent of StoredAndReleasedNumber and may be
        /// null.
        /// </summary>
        public Nullable<Int64> OriginalStoredAndReleasedNumber { get; set; }                     // 4. orgSarNo                            

        public string RegistrationTypeCode { get; set; }                                         // 5. regTyCd                    - NOT NULL 

        public string CustomerTin { get; set; }                                                  // 6. custTin

        public string CustomerName { get; set; }                                                 // 7. custNm

        public string CustomerBranchOfficeId { get; set; }

        public string StoredAndReleasedTypeCode { get; set; }                                    // 9. sarTyCd

        public string OccurredDate { get; set; }                                                 // 10. ocrnDt

        /// <summary>
        /// TotalItemCount is not derived from ItemList.Count; the caller sets both.
        /// </summary>
        public UInt32? TotalItemCount { get; set; }                                              // 11. totItemCnt

        public Decimal? TotalTaxableAmount { get; set; }                                         // 12. totTaxblAmt

        public Decimal? TotalTaxAmount { get; set; }                                             // 13. totTaxAmt

        public Decimal? TotalAmount { get; set; }                                                // 14. totAmt

        public string Remark { get; set; }                                                       // 15. remark

        // CHAR(30)
        public string RegistrantId { get; set; }                                                 // 16. regrId                                ( == COL_NO )

        // CHAR(30)
        public string RegistrantName { get; set; }                                               // 17. regrNm

         // CHAR(30)
        public string ModifierName { get; set; }                                                 // 18. modrNm

        // CHAR(30)
        public string ModifierId { get; set; }                                                   // 19. modrId

        /// <summary>
        /// ItemList has no initializer, so it is null until a list is assigned.
        /// </summary>
        public List<SaveStockItemInformationDto> ItemList { get; set; }                          // 20. itemList
    }
}
