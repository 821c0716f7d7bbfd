using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class CodeCheckResponseModel
    {
        /// <summary>
        /// Response rec code
        /// </summary>
        public int code { get; set; }
        /// <summary>
        /// Response description
        /// </summary>
        public string description { get; set; }
        /// <summary>
        /// List<SingleCodeCheckModel> - codes data result
        /// </summary>
        public List<SingleCodeCheckModel> codes { get; set; }
        /// <summary>
        /// Request ID
        /// </summary>
        public string reqId { get; set; }
        /// <summary>
        /// timestamp
        /// </summary>
        public long reqTimestamp { get; set; }
    }
}
