using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    /// <summary>
    /// AuthKey variation
    /// </summary>
    public class AuthKeyRequestModel
    {
        /// <summary>
        /// AuthKeyRequestModel uuid
        /// </summary>
        [JsonProperty("uuid")]
        public string UUID;

        /// <summary>
        /// AuthKeyRequestModel data
        /// </summary>
        [JsonProperty("data")]
        public string Data;
    }
}
