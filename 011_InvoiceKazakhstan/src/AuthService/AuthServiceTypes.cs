// Service contract and data types of the Auth SOAP service (XML namespace "esf"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.AuthService {
    using System;

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createAuthTicket {
        /// <summary>
        /// IsWrapped=false puts the CreateAuthTicketRequest straight into the SOAP body as its only
        /// element, in the "esf" namespace, with no wrapper element named after this class.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public CreateAuthTicketRequest authTicketRequest;
        public createAuthTicket() { }
        /// <summary>
        /// Sets the single body member; no other part is sent with this message.
        /// </summary>
        public createAuthTicket(CreateAuthTicketRequest authTicketRequest) { this.authTicketRequest = authTicketRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createAuthTicketResponse1 {
        /// <summary>
        /// Also unwrapped: the reply body's single element is read into this field.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public CreateAuthTicketResponse createAuthTicketResponse;
        public createAuthTicketResponse1() { }
        public createAuthTicketResponse1(CreateAuthTicketResponse createAuthTicketResponse) { this.createAuthTicketResponse = createAuthTicketResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class CreateAuthTicketRequest {
        /// <summary>
        /// Unqualified form writes tin and x509Certificate as element names with no namespace,
        /// although their type belongs to "esf".
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class CreateAuthTicketResponse {
        /// <summary>
        /// The ticket comes back as the text of one element, taken as it is.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string authTicket { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// A fault body that carries only a message text, unqualified like the other members.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class BusinessFault {
        /// <summary>
        /// Same shape as AccessDeniedFault: a single unqualified message element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
