/*
 * Holds a health-check reply: a result code, its description and an average time in milliseconds.
 */
namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class CDNHealthCheckResponseModel
    {
        public int code { get; set; }
        public string description { get; set; }
        public int avgTimeMs { get; set; }
    }
}
