/*
 * Describes the status block written under RootModel's base key, using snake_case JSON names
 * through Newtonsoft.Json attributes. Every property except Status and SoftwareVersion has an
 * internal setter, so only this assembly can fill it.
 */
using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models
{
    public class BaseDTO
    {
        [JsonProperty("status")]
        public string Status { get; set; }
        [JsonProperty("software_version")]
        public string SoftwareVersion { get; set; }
        [JsonProperty("release_version")]
        public string ReleaseVersion { get; internal set; }
        [JsonProperty("cdn_count")]
        public int CDNCount { get; internal set; }
        [JsonProperty("token")]
        public string Token { get; internal set; }
        [JsonProperty("ecr_token")]
        public string ECRToken { get; internal set; }
    }
}
