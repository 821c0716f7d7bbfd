using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto.SaveSale;
using System;

namespace LordeRio.Models.WrapModel.NewSale
{
    /// <summary>
    /// 영수증 정보
    /// </summary>
    public class NewSaleReceipt
    {
        /// <summary>
        /// Builds the receipt block of a sale from its transfer object. The object must not be
        /// null, because every field is read from it without a check.
        /// </summary>
        public NewSaleReceipt(SaveSaleReceiptDto dto)
        {
            // Text and number fields are copied as they are, so empty or missing values stay empty
            // here too.
            this.CustomerTin=dto.CustomerTin;
            this.CustomerMobileNumber=dto.CustomerMobileNumber;
            this.ReportNumber=dto.ReportNumber;
            this.TradeName=dto.TradeName;
            this.Address=dto.Address;
            this.TopMessage=dto.TopMessage;
            this.BottomMessage=dto.BottomMessage;
            // Only "Y" in either case gives true. Null, an empty string, "N" or any other text all
            // give false, so this flag cannot tell a missing value from an explicit no.
            this.BuyersReceiveItemYesNo=!string.IsNullOrEmpty(dto.BuyersReceiveItemYesNo)
                && dto.BuyersReceiveItemYesNo.ToUpper()=="Y";  // 구매자수령 여부
        }
        /// <summary>
        /// 구매자 TIN
        /// </summary>
        public string CustomerTin { get; set; }
        /// <summary>
        /// 고객의 휴대전화번호
        /// </summary>
        public string CustomerMobileNumber { get; set; }
        /// <summary>
        /// POS 시스템의 보고서 번호
        /// </summary>
        public decimal? ReportNumber { get; set; }
        /// <summary>
        /// 사업자의 상호
        /// </summary>
        public string TradeName { get; set; }
        /// <summary>
        /// 사업자 주소
        /// </summary>
        public string Address { get; set; }
        /// <summary>
        /// 영수증 상단에 출력될 메시지
        /// </summary>
        public string TopMessage { get; set; }
        /// <summary>
        /// 영수증 하단에 출력될 메시지
        /// </summary>
        public string BottomMessage { get; set; }
        /// <summary>
        /// 구매자 수령 항목 Y/N
        /// Y:구매자는 물건을 수령해야 한다.
        /// N:구매자가 물건을 수령할 필요는 없다.
        /// </summary>
        public bool BuyersReceiveItemYesNo { get; set; }
    }
}
