/*
 * Maps an error reply's error_message and description JSON fields onto Message and Description.
 */
using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class ErrorModel
    {
        [JsonProperty("error_message")]
        public string Message { get; set; }
        [JsonProperty("description")]
        public string Description { get; set; }
    }
}
