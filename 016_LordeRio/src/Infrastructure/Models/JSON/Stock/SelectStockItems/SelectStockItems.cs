/*
 * Builds the request for stock movements after LastRequestDate for a given Tin and BranchId. The
 * response type adds nothing to ResponseBase, so only the result code, message and date are read
 * from the reply.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Stock.SelectStockItems
{
    /// <summary>
    /// Stock movements since the last request.
    /// </summary>
    [DataContract]
    public class StockMovementRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }

    [DataContract]
    public class StockMovementResponse : ResponseBase
    {
    }
}
