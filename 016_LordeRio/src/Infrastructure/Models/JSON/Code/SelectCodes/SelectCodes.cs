/*
 * Asks the controller for its code tables by taxpayer, branch and last request date, and the reply
 * has only ResponseBase's members.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Code.SelectCodes
{
    /// <summary>
    /// Code tables changed since the last request.
    /// </summary>
    [DataContract]
    public class CodeRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }

    [DataContract]
    public class CodeResponse : ResponseBase
    {
    }
}
