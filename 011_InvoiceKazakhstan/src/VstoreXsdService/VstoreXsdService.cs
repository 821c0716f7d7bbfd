// Service contract and data types of the VstoreXsd SOAP service (XML namespace "namespace.vstore"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.VstoreXsdService {
    using System;

    /// <summary>
    /// ConfigurationName is the contract name that an endpoint's contract setting in configuration
    /// is matched against.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="namespace.vstore", ConfigurationName="VstoreXsdService.VstoreXsdService")]
    public interface VstoreXsdService {
        /// <summary>
        /// An empty Action sends no SOAP action, and ReplyAction "*" accepts a reply whatever
        /// action it carries; XmlSerializerFormat has the bodies, and declared faults, written by
        /// XmlSerializer.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUFormXsdResponse queryUFormXsd(queryUFormXsd request);
    }

    public partial class VstoreXsdServiceClient : System.ServiceModel.ClientBase<VstoreXsdService>, VstoreXsdService {
        /// <summary>
        /// The binding and address are given in code, so this constructor needs no endpoint in
        /// configuration.
        /// </summary>
        public VstoreXsdServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) { }

        queryUFormXsdResponse VstoreXsdService.queryUFormXsd(queryUFormXsd request) { return base.Channel.queryUFormXsd(request); }
        /// <summary>
        /// Wraps the request in its message, calls through the interface (the cast is needed
        /// because that method is implemented explicitly), then takes the response out of the reply
        /// message.
        /// </summary>
        public XsdResponse queryUFormXsd(QueryUFormXsdRequest queryUFormXsdRequest) { return ((VstoreXsdService)(this)).queryUFormXsd(new queryUFormXsd(queryUFormXsdRequest)).xsdResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormXsd {
        /// <summary>
        /// With IsWrapped false, the request element itself is the body, with no wrapper element
        /// named after the operation.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public QueryUFormXsdRequest queryUFormXsdRequest;
        /// <summary>
        /// The serializer needs a parameterless constructor to build the message when reading it.
        /// </summary>
        public queryUFormXsd() { }
        public queryUFormXsd(QueryUFormXsdRequest queryUFormXsdRequest) { this.queryUFormXsdRequest = queryUFormXsdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormXsdResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public XsdResponse xsdResponse;
        public queryUFormXsdResponse() { }
        public queryUFormXsdResponse(XsdResponse xsdResponse) { this.xsdResponse = xsdResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class QueryUFormXsdRequest {
        /// <summary>
        /// Unqualified: the version element carries no namespace, though its parent type is in
        /// namespace.vstore.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string version { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class XsdResponse {
        /// <summary>
        /// Unqualified, as for version: the xsd element has no namespace.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string xsd { get; set; }
    }
}
