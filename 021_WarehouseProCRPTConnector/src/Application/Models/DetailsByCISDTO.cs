/*
 * Flattens one checked code's details for RootModel's details_by_cis key. Most fields mirror
 * SingleCodeCheckModel, while reqId and reqTimestamp match fields that CodeCheckResponseModel
 * keeps at reply level rather than per code.
 */
using System;
using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models
{
    public class DetailsByCISDTO
    {
        public string cis { get; set; }
        public bool valid { get; set; }
        public string gtin { get; set; }
        public List<int> groupIds { get; set; }
        public bool verified { get; set; }
        public string message { get; set; }
        public bool found { get; set; }
        public bool realizable { get; set; }
        public bool utilised { get; set; }
        public bool isBlocked { get; set; }
        /// <summary>
        /// A single string here, whereas SingleCodeCheckModel holds ogvs as a string array, so the
        /// two cannot be assigned directly.
        /// </summary>
        public string ogvs { get; set; }
        public int errorCode { get; set; }
        public DateTime expireDate { get; set; }
        public DateTime productionDate { get; set; }
        public bool isTracking { get; set; }
        public bool isOwner { get; set; }
        public bool sold { get; set; }
        public string packageType { get; set; }
        public bool grayZone { get; set; }
        public int innerUnitCount { get; set; }
        public long? mrp { get; set; }
        /// <summary>
        /// Nullable so it can stay unset; SingleCodeCheckModel has no matching field.
        /// </summary>
        public bool? criticalSituation { get; set; }
        public string reqId { get; set; }
        public long reqTimestamp { get; set; }
    }
}
