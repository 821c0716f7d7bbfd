/*
 * Asks the controller about another taxpayer by TIN, sending the asking taxpayer and branch
 * alongside.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Customers.SelectCustomer
{
    /// <summary>
    /// A taxpayer looked up by TIN.
    /// </summary>
    [DataContract]
    public class CustomerRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        /// <summary>
        /// The key is "custmTin", not the "custTin" of the customer save request.
        /// </summary>
        [DataMember(Name = "custmTin")]
        public string CustomerTin { get; set; }
    }

    [DataContract]
    public class CustomerResponse : ResponseBase
    {
    }
}
