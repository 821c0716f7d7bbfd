using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class CISCode
    {
        /// <summary>
        /// cis - code type 150
        /// </summary>
        public string cis { get; set; }
        /// <summary>
        /// The date of connection code to thr account
        /// </summary>
        public string connectDate { get; set; }
        /// <summary>
        /// The validity period of code
        /// </summary>
        public string expirationDate { get; set; }
    }

    public class AttachToTapDocument
    {
        /// <summary>
        /// INN
        /// </summary>
        public string participantInn { get; set; }
        /// <summary>
        /// KPP
        /// </summary>
        public string participantKpp { get; set; }
        /// <summary>
        /// FIAS code
        /// </summary>
        public string fiasId { get; set; }
        /// <summary>
        /// List of codes for attaching to TAP
        /// </summary>
        public List<CISCode> codes { set; get; }
    }

    public class AttachToTapRequest
    {
        /// <summary>
        /// ATTACH_TO_TAP - the method of publishing or withdrawing code 150
        /// </summary>
        public string document_format { get; set; }
        /// <summary>
        /// JSON-file as a Base64 string
        /// </summary>
        public string product_document { get; set; }
        /// <summary>
        /// Method type - attach or detach
        /// </summary>
        public string type { get; set; }
        /// <summary>
        /// Signature as a Base64 string
        /// </summary>
        public string signature { get; set; }
    }
}
