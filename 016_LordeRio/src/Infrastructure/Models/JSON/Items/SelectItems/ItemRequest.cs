/*
 * Request body for the item lookup, keyed by taxpayer, branch and the time of the last request.
 */
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Items.SelectItems
{
    /// <summary>
    /// All three fields are Required and capped, at 9, 2 and 14 characters. A 10-character tin
    /// fails validation.
    /// </summary>
    [DataContract]
    public class ItemRequest
    {
        /// <summary>납세자 식별번호</summary>
        [Required]
        [StringLength(9)]
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        /// <summary>사업자 지점 식별번호</summary>
        [Required]
        [StringLength(2)]
        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        /// <summary>최종 요청 일시</summary>
        [Required]
        [StringLength(14)]
        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }
}
