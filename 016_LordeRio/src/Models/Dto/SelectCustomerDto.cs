/*
 * Holds one customer record as strings: tax id, taxpayer name, status code, and province,
 * district, sector and location description.
 */
namespace LordeRio.Models.Dto
{
    // (VSCU-SaveSale) - Database table mapping -> M_CUSTOMER
    public class SelectCustomerDto
    {
        /// <summary>
        /// The tax id is a string, so it is kept exactly as given, including any leading zeros.
        /// </summary>
        public string Tin { get; set; }                                         // 0. Tin

        public string TaxpayerName { get; set; }                                // 1. 

        public string TaxpayerStatusCode { get; set; }                          // 2. 납세자상태코드

        public string ProvinceName { get; set; }

        public string DistrictName { get; set; }

        public string SectorName { get; set; }

        public string LocationDescription { get; set; }
    }
}
