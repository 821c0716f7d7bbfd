using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    /// <summary>
    /// SimpleSignInResponseModel includes token string
    /// </summary>
    public class SimpleSignInResponseModel
    {
        /// <summary>
        /// Token string value
        /// </summary>
        [JsonProperty("token")]
        public string Token;
    }
}
