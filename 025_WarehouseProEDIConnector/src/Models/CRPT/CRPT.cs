/*
 * Newtonsoft.Json shapes for the CRPT exchange. The AuthKey challenge comes back with a uuid and
 * data, Request.SimpleSignIn sends a uuid and a data string, and Response.SimpleSignIn carries the
 * token. The label-info classes carry a code's info or an error. Both namespaces declare a
 * SimpleSignIn, so code that uses both must qualify it.
 */
using Newtonsoft.Json;

namespace WarehouseProEDIConnector.Models.CRPT.Request
{
    public class SimpleSignIn
    {
        [JsonProperty("uuid")] public string UUID { get; set; }
        [JsonProperty("data")] public string Data { get; set; }
    }
}

namespace WarehouseProEDIConnector.Models.CRPT.Response
{
    /// <summary>The sign-in challenge: Data is signed, UUID names it.</summary>
    public class AuthKey
    {
        [JsonProperty("uuid")] public string UUID { get; set; }
        [JsonProperty("data")] public string Data { get; set; }
    }

    public class SimpleSignIn
    {
        [JsonProperty("token")] public string Token { get; set; }
    }

    public class ErrorModel
    {
        [JsonProperty("error_message")] public string Message { get; set; }
    }

    public class CisInfo
    {
        [JsonProperty("requestedCis")] public string RequestedCis { get; set; }
        [JsonProperty("cis")] public string Cis { get; set; }
        [JsonProperty("packageType")] public string PackageType { get; set; }
        [JsonProperty("child")] public string[] Child { get; set; }
    }

    public class InfoByLabelResponseSuccess
    {
        [JsonProperty("cisInfo")] public CisInfo CisInfo { get; set; }
    }

    public class InfoByLabelResponseError
    {
        [JsonProperty("cisInfo")] public CisInfo CisInfo { get; set; }
        /// <summary>
        /// The key here is errorMessage, while ErrorModel reads error_message.
        /// </summary>
        [JsonProperty("errorMessage")] public string ErrorMessage { get; set; }
    }
}
