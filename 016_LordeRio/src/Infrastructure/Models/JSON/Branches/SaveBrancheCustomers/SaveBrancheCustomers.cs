/*
 * Carries a branch's customer to the controller under the JSON keys given by the DataMember names,
 * and the response holds only what ResponseBase holds.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheCustomers
{
    /// <summary>
    /// A customer of the branch.
    /// </summary>
    [DataContract]
    public class SaveBranchCustomerRequest
    {
        /// <summary>
        /// Tin and bhfId name the taxpayer and branch sending the request, while custTin below is
        /// the customer's own TIN.
        /// </summary>
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "custNo")]
        public string CustomerNumber { get; set; }

        [DataMember(Name = "custTin")]
        public string CustomerTIN { get; set; }

        [DataMember(Name = "custNm")]
        public string CustomerName { get; set; }

        [DataMember(Name = "adrs")]
        public string Address { get; set; }

        [DataMember(Name = "telNo")]
        public string Contact { get; set; }

        [DataMember(Name = "email")]
        public string Email { get; set; }

        [DataMember(Name = "faxNo")]
        public string FaxNumber { get; set; }

        /// <summary>
        /// A plain string named as a yes/no flag, and nothing in this class restricts its value.
        /// </summary>
        [DataMember(Name = "useYn")]
        public string UsedYesNo { get; set; }

        [DataMember(Name = "remark")]
        public string Remark { get; set; }

        /// <summary>
        /// SD holds "Admin" for the registrant and modifier id and name.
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

    /// <summary>
    /// Adds no members of its own.
    /// </summary>
    [DataContract]
    public class SaveBranchCustomerResponse : ResponseBase
    {
    }
}
