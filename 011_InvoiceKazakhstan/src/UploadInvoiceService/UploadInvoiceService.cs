// Service contract and data types of the UploadInvoice SOAP service (XML namespace "esf"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.UploadInvoiceService {
    using System;

    /// <summary>
    /// The contract is keyed by the XML namespace "esf" and by a ConfigurationName. The client
    /// below has only a constructor that takes an explicit binding and address, so that name is not
    /// used to look up any endpoint configuration here.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="esf", ConfigurationName="UploadInvoiceService.UploadInvoiceService")]
    public interface UploadInvoiceService {
        /// <summary>
        /// Action="" sends the request with an empty SOAP action, and ReplyAction="*" accepts a
        /// reply with any action. Each fault contract maps a SOAP fault whose detail is named
        /// accessDeniedException, businessException or sessionClosedException to FaultException of
        /// the matching detail type, so callers can catch the three cases apart.
        /// XmlSerializerFormat with SupportFaults=true hands both the messages and the fault
        /// details to XmlSerializer, which is why the Xml attributes on the types below decide the
        /// wire shape.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        syncInvoiceResponse syncInvoice(syncInvoice request);
    }

    public partial class UploadInvoiceServiceClient : System.ServiceModel.ClientBase<UploadInvoiceService>, UploadInvoiceService {
        /// <summary>
        /// The caller must supply the binding and the address; ClientBase opens the channel on the
        /// first call if it was not opened before.
        /// </summary>
        public UploadInvoiceServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) { }

        syncInvoiceResponse UploadInvoiceService.syncInvoice(syncInvoice request) { return base.Channel.syncInvoice(request); }
        /// <summary>
        /// The explicit interface member can only be reached through the interface type, hence the
        /// cast. The request is wrapped in a syncInvoice message and sent, and the reply's body
        /// member is returned. A fault listed on the contract arrives here as a FaultException of
        /// its detail type instead of a return value.
        /// </summary>
        public SyncInvoiceResponse syncInvoice(SyncInvoiceRequest syncInvoiceRequest) { return ((UploadInvoiceService)(this)).syncInvoice(new syncInvoice(syncInvoiceRequest)).syncInvoiceResponse1; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class syncInvoice {
        /// <summary>
        /// IsWrapped=false puts the SyncInvoiceRequest element directly in the SOAP body with no
        /// syncInvoice element around it, and Order=0 makes it the body's only part.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public SyncInvoiceRequest syncInvoiceRequest;
        public syncInvoice() { }
        public syncInvoice(SyncInvoiceRequest syncInvoiceRequest) { this.syncInvoiceRequest = syncInvoiceRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class syncInvoiceResponse {
        /// <summary>
        /// The reply body's single element is read into this field, and the public syncInvoice
        /// returns it.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public SyncInvoiceResponse syncInvoiceResponse1;
        /// <summary>
        /// The parameterless constructor lets the serializer create the message when it reads a
        /// reply.
        /// </summary>
        public syncInvoiceResponse() { }
        public syncInvoiceResponse(SyncInvoiceResponse syncInvoiceResponse1) { this.syncInvoiceResponse1 = syncInvoiceResponse1; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SyncInvoiceRequest {
        /// <summary>
        /// Unqualified form writes these child elements without the esf namespace, while the
        /// request type itself stays in esf.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
        /// <summary>
        /// An array under XmlElement is written as repeated invoiceUploadInfoList elements directly
        /// inside the request, with no wrapper element; a null or empty array writes none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("invoiceUploadInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceUploadInfo[] invoiceUploadInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceUploadInfo {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string invoiceBody { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signatureType { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string version { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SyncInvoiceResponse {
        /// <summary>
        /// Accepted and declined entries arrive as repeated elements. When a reply has none of one
        /// kind, XmlSerializer leaves that array null rather than empty, so both arrays need a null
        /// check before iterating.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("acceptedSet", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceUploadAccepted[] acceptedSet { get; set; }
        [System.Xml.Serialization.XmlElementAttribute("declinedSet", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceUploadDeclined[] declinedSet { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceUploadAccepted {
        /// <summary>
        /// A missing long or int element reads as 0, which cannot be told apart from a sent 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceUploadDeclined {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
        [System.Xml.Serialization.XmlElementAttribute("errors", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceUploadError[] errors { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceUploadError {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string errorCode { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string property { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string text { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// The three fault details share one shape, a message, and differ only by type; the fault
        /// contract names on syncInvoice select the type.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class BusinessFault {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SessionClosedFault {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
