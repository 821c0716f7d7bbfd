/*
 * Models the replies to a lookup of one code's details. A success reply carries only a CisInfo. An
 * error reply carries the same cisInfo field plus errorMessage and errorCode, so both shapes
 * expose CisInfo under one name. CisInfo keeps the requested and returned code, GTIN, production
 * date as a DateTimeOffset, package type, owner, producer, status and any parent or child codes.
 */
using Newtonsoft.Json;
using System;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class InfoByLabelResponseSuccess
    {
        [JsonProperty("cisInfo")]
        public CisInfo CisInfo { get; set; }
    }

    public class InfoByLabelResponseError
    {
        [JsonProperty("cisInfo")]
        public CisInfo CisInfo { get; set; }
        [JsonProperty("errorMessage")]
        public string ErrorMessage { get; set; }
        [JsonProperty("errorCode")]
        public string ErrorCode { get; set; }
    }

    public class CisInfo
    {
        [JsonProperty("requestedCis")]
        public string RequestedCis { get; set; }
        [JsonProperty("cis")]
        public string Cis { get; set; }
        [JsonProperty("gtin")]
        public string Gtin { get; set; }
        [JsonProperty("producedDate")]
        public DateTimeOffset ProducedDate { get; set; }
        [JsonProperty("packageType")]
        public string PackageType { get; set; }
        [JsonProperty("ownerInn")]
        public string OwnerInn { get; set; }
        [JsonProperty("ownerName")]
        public string OwnerName { get; set; }
        [JsonProperty("status")]
        public string Status { get; set; }
        /// <summary>
        /// Null values are skipped, so serializing a code without children writes no child key
        /// instead of "child": null.
        /// </summary>
        [JsonProperty("child", NullValueHandling = NullValueHandling.Ignore)]
        public string[] Child { get; set; }
        [JsonProperty("producerInn")]
        public string ProducerInn { get; set; }
        [JsonProperty("producerName")]
        public string ProducerName { get; set; }
        [JsonProperty("parent", NullValueHandling = NullValueHandling.Ignore)]
        public string Parent { get; set; }
    }
}
