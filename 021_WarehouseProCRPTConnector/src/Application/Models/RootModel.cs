/*
 * Acts as the envelope for JSON replies, with an error section and one section per endpoint.
 * Listener creates one per request and passes it by ref to the CRPTContext handlers.
 */
using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models
{
    public class RootModel
    {
        [JsonProperty("error")]
        public ErrorDTO Error { get; set; }

        [JsonProperty("base")]
        public BaseDTO Base { get; internal set; }
        [JsonProperty("details_by_cis")]
        public DetailsByCISDTO DetailsByCIS { get; set; }
        [JsonProperty("attach_to_tap")]
        public AttachToTapDTO AttachToTap { get; set; }
    }
}
