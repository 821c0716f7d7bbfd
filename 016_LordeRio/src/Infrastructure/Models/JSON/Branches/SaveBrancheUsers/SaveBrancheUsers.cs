/*
 * Carries a user of a branch, with a password and an authority code, to the controller under the
 * JSON keys given by the DataMember names, and the reply adds nothing to ResponseBase.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheUsers
{
    /// <summary>
    /// A user of the branch.
    /// </summary>
    [DataContract]
    public class SaveBranchUserRequest
    {
        /// <summary>
        /// Tin and bhfId identify the branch the user belongs to.
        /// </summary>
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "userId")]
        public string UserID { get; set; }

        [DataMember(Name = "userNm")]
        public string UserName { get; set; }

        [DataMember(Name = "pwd")]
        public string Password { get; set; }

        [DataMember(Name = "adrs")]
        public string Address { get; set; }

        /// <summary>
        /// Sent under the key "cntc", unlike the customer request, whose contact goes under
        /// "telNo".
        /// </summary>
        [DataMember(Name = "cntc")]
        public string Contact { get; set; }

        /// <summary>
        /// Kept as a string, so any code passes through as given.
        /// </summary>
        [DataMember(Name = "authCd")]
        public string AuthorityCode { get; set; }

        [DataMember(Name = "remark")]
        public string Remark { get; set; }

        [DataMember(Name = "useYn")]
        public string UsedYesNo { get; set; }

        [DataMember(Name = "regrId")]
        public string RegistrantID { get; set; }

        [DataMember(Name = "regrNm")]
        public string RegistrantName { get; set; }

        [DataMember(Name = "modrId")]
        public string ModifierID { get; set; }

        [DataMember(Name = "modrNm")]
        public string ModifierName { get; set; }
    }

    [DataContract]
    public class SaveBranchUserResponse : ResponseBase
    {
    }
}
