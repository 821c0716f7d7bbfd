/*
 * Carries an insurance of a branch to the controller under the JSON keys given by the DataMember
 * names, and the reply has only ResponseBase's members.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheInsurances
{
    /// <summary>
    /// An insurance the branch takes.
    /// </summary>
    [DataContract]
    public class SaveBranchInsuranceRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "isrccCd")]
        public string InsuranceCode { get; set; }

        [DataMember(Name = "isrccNm")]
        public string InsuranceName { get; set; }

        /// <summary>
        /// Held as a nullable unsigned whole number, so it can be left unset but cannot carry a
        /// fraction or a negative rate.
        /// </summary>
        [DataMember(Name = "isrcRt")]
        public uint? PremiumRate { get; set; }

        [DataMember(Name = "useYn")]
        public string UsedYesNo { get; set; }

        /// <summary>
        /// Uses the same registrant and modifier keys as the customer request.
        /// </summary>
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
    public class SaveBranchInsuranceResponse : ResponseBase
    {
    }
}
