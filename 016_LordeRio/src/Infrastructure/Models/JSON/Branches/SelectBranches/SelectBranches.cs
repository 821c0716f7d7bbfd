/*
 * Asks the controller for branches, and the response carries only ResponseBase's members.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Branches.SelectBranches
{
    /// <summary>
    /// The taxpayer's branches changed since the last request.
    /// </summary>
    [DataContract]
    public class BranchRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        /// <summary>
        /// Sent as the string it is given, and its format is left to the caller.
        /// </summary>
        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }

    [DataContract]
    public class BranchResponse : ResponseBase
    {
    }
}
