// Service contract and data types of the local signature SOAP service (XML namespace "esf"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.SignatureService {
    using System;

    /// <summary>
    /// The contract puts every message element in the XML namespace "esf". WCF looks up this
    /// client's endpoint in configuration under the name "LocalService.LocalService", so renaming
    /// either one changes what goes on the wire or which config entry is found.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="esf", ConfigurationName="LocalService.LocalService")]
    public interface LocalService {
        /// <summary>
        /// Action="" sends an empty SOAP action, and ReplyAction="*" accepts a reply with any
        /// action. SupportFaults lets the XmlSerializer read fault details. This operation sends
        /// one reason together with a list of long IDs and gets back a list of signature strings.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        signIdWithReasonListResponse signIdWithReasonList(signIdWithReasonList request);
        /// <summary>
        /// Signs one document string and returns one signature string inside a
        /// DocumentSignatureResponse.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        generateDocumentSignatureResponse generateDocumentSignature(generateDocumentSignature request);
        /// <summary>
        /// Returns the same reply type as signIdWithReasonList, but its request carries only the
        /// IDs and no reason.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        signIdListResponse signIdList(signIdList request);
        /// <summary>
        /// Signs a single data string; like generateDocumentSignature, the reply holds one
        /// signature string.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        generateSignatureResponse generateSignature(generateSignature request);
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class signIdWithReasonList {
        /// <summary>
        /// With IsWrapped=false, this member becomes the direct child of the SOAP body and is named
        /// after the field, so renaming idWithReasonListRequest changes the element the service
        /// receives.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public ListWithReasonSignatureRequest idWithReasonListRequest;
        /// <summary>
        /// The parameterless constructor lets the runtime create the message while reading it; the
        /// second constructor only wraps the body object.
        /// </summary>
        public signIdWithReasonList() { }
        public signIdWithReasonList(ListWithReasonSignatureRequest idWithReasonListRequest) { this.idWithReasonListRequest = idWithReasonListRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class signIdWithReasonListResponse {
        /// <summary>
        /// Both list operations answer with the same body element name, listSignatureResponse, and
        /// the same ListSignatureResponse type.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public ListSignatureResponse listSignatureResponse;
        public signIdWithReasonListResponse() { }
        public signIdWithReasonListResponse(ListSignatureResponse listSignatureResponse) { this.listSignatureResponse = listSignatureResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class generateDocumentSignature {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public DocumentSignatureRequest documentSignatureRequest;
        public generateDocumentSignature() { }
        public generateDocumentSignature(DocumentSignatureRequest documentSignatureRequest) { this.documentSignatureRequest = documentSignatureRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class generateDocumentSignatureResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public DocumentSignatureResponse documentSignatureResponse;
        public generateDocumentSignatureResponse() { }
        public generateDocumentSignatureResponse(DocumentSignatureResponse documentSignatureResponse) { this.documentSignatureResponse = documentSignatureResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class signIdList {
        /// <summary>
        /// This body element carries only IDs; unlike signIdWithReasonList, no reason travels with
        /// them.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public ListSignatureRequest idListRequest;
        public signIdList() { }
        public signIdList(ListSignatureRequest idListRequest) { this.idListRequest = idListRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class signIdListResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public ListSignatureResponse listSignatureResponse;
        public signIdListResponse() { }
        public signIdListResponse(ListSignatureResponse listSignatureResponse) { this.listSignatureResponse = listSignatureResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class generateSignature {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public SignatureRequest signatureRequest;
        public generateSignature() { }
        public generateSignature(SignatureRequest signatureRequest) { this.signatureRequest = signatureRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class generateSignatureResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public SignatureResponse signatureResponse;
        public generateSignatureResponse() { }
        public generateSignatureResponse(SignatureResponse signatureResponse) { this.signatureResponse = signatureResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class ListWithReasonSignatureRequest {
        /// <summary>
        /// Unqualified form writes child elements without a namespace, so only the body element
        /// itself carries "esf". reason is a single string element that is left out when null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string reason { get; set; }
        /// <summary>
        /// XmlElement on an array writes one sibling idList element per ID with no wrapper element;
        /// a null or empty array writes none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class ListSignatureRequest {
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class ListSignatureResponse {
        /// <summary>
        /// Each signature arrives as its own repeated signatureList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("signatureList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string[] signatureList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class DocumentSignatureRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string document { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class DocumentSignatureResponse {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SignatureRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string data { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SignatureResponse {
        /// <summary>
        /// This has the same single signature field as DocumentSignatureResponse, but the two are
        /// separate types and cannot be used in place of each other.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }
}
