/*
 * Holds the numeric code and message written under RootModel's error key.
 */
using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models
{
    public class ErrorDTO
    {
        [JsonProperty("code")]
        public int Code { get; set; }
        [JsonProperty("message")]
        public string Message { get; set; }
    }
}
