using System;
using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class SingleCodeCheckModel
    {
        /// <summary>
        /// Checked code cis
        /// </summary>
        public string cis { get; set; }
        /// <summary>
        /// Is code exist and valid
        /// </summary>
        public bool valid { get; set; }
        /// <summary>
        /// 2D checking code 
        /// </summary>
        public string printView { get; set; }
        /// <summary>
        /// GTIN code
        /// </summary>
        public string gtin { get; set; }
        /// <summary>
        /// Product group ids
        /// </summary>
        public List<int> groupIds { get; set; }
        /// <summary>
        /// verified
        /// </summary>
        public bool verified { get; set; }
        /// <summary>
        /// Text message from server about the code
        /// </summary>
        public string message { get; set; }
        /// <summary>
        /// Code exist or not
        /// </summary>
        public bool found { get; set; }
        /// <summary>
        /// Is CIS realizable on the market (true/false)
        /// For group you need to check all CIS codes realizable attribute values
        /// If there is at least one code with false as an attribute value, group code CIS is false too
        /// </summary>
        public bool realizable { get; set; }
        /// <summary>
        /// Utilized/spoiled or not, only for control kits. For all other codes will be false.
        /// </summary>
        public bool utilised { get; set; }
        /// <summary>
        /// Is code blocked, in query for frozen code should be true, or unlock before promotion
        /// </summary>
        public bool isBlocked { get; set; }
        /// <summary>
        /// OGV codes
        /// </summary>
        public string[] ogvs { get; set; }
        /// <summary>
        /// Expire Date
        /// </summary>
        public DateTime expireDate { get; set; }
        /// <summary>
        /// Production date
        /// </summary>
        public DateTime productionDate { get; set; }
        /// <summary>
        /// Error code
        /// </summary>
        public int errorCode { get; set; }
        /// <summary>
        /// is Being watched till it not expire (true/false)
        /// </summary>
        public bool isTracking { get; set; }
        /// <summary>
        /// is OWNER of the code
        /// </summary>
        public bool isOwner { get; set; }
        /// <summary>
        /// Is Sold already  (true/false)
        /// </summary>
        public bool sold { get; set; }
        /// <summary>
        /// Type of box (TRANSPORT, PLACE or UNIT)
        /// </summary>
        public string packageType { get; set; }
        /// <summary>
        /// Producer INN
        /// </summary>
        public string producerInn { get; set; }
        /// <summary>
        /// is in gray zone
        /// </summary>
        public bool grayZone { get; set; }
        /// <summary>
        /// Price per unit
        /// </summary>
        public long? mrp { get; set; }
        /// <summary>
        /// Number of items in pack
        /// </summary>
        public int innerUnitCount { get; set; }
    }
}
