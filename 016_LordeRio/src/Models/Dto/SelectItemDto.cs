using System;

namespace LordeRio.Models.Dto
{
    // (35)(VSCU-08-1-05) - Database table mapping -> M_ITEM
    public class SelectItemDto
    {
        /// <summary>
        /// Tin, ItemCode, RegistBranchOfficeID and Barcode together form the key; this class does
        /// not enforce the NOT NULL notes.
        /// </summary>
        public string Tin { get; set; }                         // PRIMARY         0. Tin

        public string ItemCode { get; set; }                    // PRIMARY         1. 품목코드

        public string ItemClassificationCode { get; set; }      // NOT NULL

        public string ItemTypeCode { get; set; }                        

        public string ItemName { get; set; }                    // NOT NULL

        public string ItemStandartName { get; set; }

        public string OriginPlaceCode { get; set; }

        public string PackagingUnitCode { get; set; }

        public string QuantityUnitCode { get; set; }            // NOT NULL

        public string TaxationTypeCode { get; set; }            // NOT NULL

        public string BatchNumber { get; set; }                 // NULL

        public string RegistBranchOfficeID { get; set; }        // PRIMARY

        public string Barcode { get; set; }                     // PRIMARY

        /// <summary>
        /// The prices are nullable even where marked NOT NULL, so readers must handle a missing
        /// value before doing arithmetic.
        /// </summary>
        public Decimal? DefaultUnitPrice { get; set; }          // NOT NULL

        public Decimal? Group1UnitPrice { get; set; }           // NOT NULL

        public Decimal? Group2UnitPrice { get; set; }           // NOT NULL

        public Decimal? Group3UnitPrice { get; set; }           // NOT NULL

        public Decimal? Group4UnitPrice { get; set; }           // NOT NULL

        public Decimal? Group5UnitPrice { get; set; }           // NOT NULL

        public string AdditionalInformation { get; set; }       

        public Decimal? SaftyQuantity { get; set; }

        /// <summary>
        /// The YesNo fields are strings, not bools, and their allowed values are not checked here.
        /// </summary>
        public string InsuranceAppicableYesNo { get; set; }             // NOT NULL

        public string BRIREVANModifyYesNo { get; set; }                      // NOT NULL

        public string UsedYesNo { get; set; }                           // NOT NULL
    }
}
