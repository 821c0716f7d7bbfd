/*
 * Pairs a list of CDNHost entries with a response code and description. Each host's latency starts
 * at -1 rather than zero. Because latency and lastFailDate are internal, only this assembly can
 * read or set them.
 */
using System;
using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class CDNHost
    {
        public string host { get; set; }
        internal double latency { get; set; } = -1;
        internal DateTime lastFailDate { get; set; }

    }
    public class CDNInfoResponseModel
    {
        /// <summary>
        /// Response rec code
        /// </summary>
        public int code { get; set; }
        /// <summary>
        /// Response description
        /// </summary>
        public string description { get; set; }

        public List<CDNHost> hosts { get; set; }
    }

}
