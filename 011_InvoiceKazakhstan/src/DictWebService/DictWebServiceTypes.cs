// Service contract and data types of the Dict SOAP service (XML namespace "namespace.vstore"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.DictWebService {
    using System;

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryMeasureUnitUpdates {
        /// <summary>
        /// IsWrapped=false makes the request object the body's only element, here in the
        /// "namespace.vstore" namespace; the other two query pairs below follow the same pattern.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public MeasureUnitUpdatesRequest queryMeasureUnitUpdatesRequest;
        public queryMeasureUnitUpdates() { }
        /// <summary>
        /// The request has to carry its sessionId, which it inherits from
        /// AbstractSessionAwareRequest.
        /// </summary>
        public queryMeasureUnitUpdates(MeasureUnitUpdatesRequest queryMeasureUnitUpdatesRequest) { this.queryMeasureUnitUpdatesRequest = queryMeasureUnitUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryMeasureUnitUpdatesResponse {
        /// <summary>
        /// The unit list reply is read into this field, under the name measureUtitUpdatesResponse
        /// as spelled here.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public MeasureUnitUpdatesResponse measureUtitUpdatesResponse;
        public queryMeasureUnitUpdatesResponse() { }
        public queryMeasureUnitUpdatesResponse(MeasureUnitUpdatesResponse measureUtitUpdatesResponse) { this.measureUtitUpdatesResponse = measureUtitUpdatesResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryGsvsUpdates {
        /// <summary>
        /// Same unwrapped pattern, for the Gsvs updates query.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public GsvsUpdatesRequest queryGsvsUpdatesRequest;
        public queryGsvsUpdates() { }
        public queryGsvsUpdates(GsvsUpdatesRequest queryGsvsUpdatesRequest) { this.queryGsvsUpdatesRequest = queryGsvsUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryGsvsUpdatesResponse {
        /// <summary>
        /// The Gsvs reply is read into gsvsUpdatesResponse.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public GsvsUpdatesResponse gsvsUpdatesResponse;
        public queryGsvsUpdatesResponse() { }
        public queryGsvsUpdatesResponse(GsvsUpdatesResponse gsvsUpdatesResponse) { this.gsvsUpdatesResponse = gsvsUpdatesResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySezUpdates {
        /// <summary>
        /// Same unwrapped pattern, for the Sez updates query.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public SezUpdatesRequest querySezUpdatesRequest;
        public querySezUpdates() { }
        public querySezUpdates(SezUpdatesRequest querySezUpdatesRequest) { this.querySezUpdatesRequest = querySezUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySezUpdatesResponse {
        /// <summary>
        /// The Sez reply is read into sezUpdatesResponse.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public SezUpdatesResponse sezUpdatesResponse;
        public querySezUpdatesResponse() { }
        public querySezUpdatesResponse(SezUpdatesResponse sezUpdatesResponse) { this.sezUpdatesResponse = sezUpdatesResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AbstractSessionAwareRequest {
        /// <summary>
        /// Shared by the three update requests. XmlSerializer writes base-class members first, so
        /// sessionId comes before lastEventDate in every one of them.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class MeasureUnitUpdatesRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// DateTime is a value type and has no matching Specified flag, so lastEventDate is always
        /// written as an xs:dateTime. One that was never set goes out as DateTime.MinValue.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class MeasureUnitUpdatesResponse {
        /// <summary>
        /// XmlElement on an array writes one measureUnitList element per unit with no enclosing
        /// list element, so the reply is a flat run of unit elements.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("measureUnitList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public MeasureUnit[] measureUnitList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class MeasureUnit {
        /// <summary>
        /// Like every member here, code and the two names arrive as plain unqualified strings, and
        /// nothing here checks them.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string code { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string nameRu { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string nameKz { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class GsvsUpdatesRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Same rule as MeasureUnitUpdatesRequest: lastEventDate is always sent.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class GsvsUpdatesResponse {
        /// <summary>
        /// A flat run of gsvsList elements, one per entry.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("gsvsList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Gsvs[] gsvsList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class Gsvs {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string code { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string nameRu { get; set; }
        /// <summary>
        /// type and operation are enums. XmlSerializer maps the element text to a member by name
        /// and fails the whole read when the text matches none of them.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public eGsvsType type { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public eGsvsOperation operation { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SezUpdatesRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Same always-sent lastEventDate as the other two requests.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SezUpdatesResponse {
        /// <summary>
        /// A flat run of sezList elements, one per entry.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sezList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Sez[] sezList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class Sez {
        /// <summary>
        /// Carries only a code and a name, fewer fields than a Gsvs entry.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string code { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string nameRu { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SessionClosedFault {
        /// <summary>
        /// A fault body with a single message text, unqualified like the fault types of the Auth
        /// contract.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
