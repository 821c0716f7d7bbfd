/*
 * Request body for the initialization-info lookup. It names a taxpayer, a branch and a device
 * under the JSON keys tin, bhfId and dvcSrlNo.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo
{
    /// <summary>
    /// Each StringLength is only a maximum, so a one-character branch id passes. Required rejects
    /// null, empty or whitespace values whenever validation runs.
    /// </summary>
    [DataContract]
    public class InitInfoRequest
    {
        /// <summary>납세자 식별번호</summary>
        [Required]
        [StringLength(9)]
        [DataMember(Name = "tin")]
        public String Tin { get; set; }

        /// <summary>사업자 지점 식별번호</summary>
        [Required]
        [StringLength(2)]
        [DataMember(Name = "bhfId")]
        public String BranchId { get; set; }

        /// <summary>장치 일련번호</summary>
        [Required]
        [StringLength(100)]
        [DataMember(Name = "dvcSrlNo")]
        public String DvcSrlNo { get; set; }
    }
}
