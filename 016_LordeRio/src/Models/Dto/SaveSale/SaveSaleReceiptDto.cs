/*
 * Holds the receipt part of a sale, reached through SaveSaleDto.Receipt: customer tin and mobile
 * number, report number, trade name, address, top and bottom messages and a buyer yes/no flag.
 */
using System;

namespace LordeRio.Models.Dto.SaveSale
{
    public class SaveSaleReceiptDto
    {
        public string CustomerTin { get; set; }                                 // 1. custTin(storedAndReleasedInformation) @ emptyRcptYN only 

        public string CustomerMobileNumber { get; set; }                        // 2. custMblNo

        /// <summary>
        /// ReportNumber is Decimal?, so it stays null when no value is supplied.
        /// </summary>
        public Decimal? ReportNumber { get; set; }                              // 3. rptNo 

        public string TradeName { get; set; }                                   // 4. trdeNm

        public string Address { get; set; }                                     // 5. adrs

        public string TopMessage { get; set; }                                  // 6. topMsg   -> VSCU - (all)

        public string BottomMessage { get; set; }                               // 7. btmMsg   -> VSCU - (all)

        public string BuyersReceiveItemYesNo { get; set; }                      // 8. buyerAcptYn (storedAndReleasedInformation) @ emptyRcptYN only 
    }
}
