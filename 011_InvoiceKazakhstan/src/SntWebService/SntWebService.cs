// Service contract and data types of the Snt SOAP service (XML namespace "v1.snt"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.SntWebService {
    using System;

    /// <summary>
    /// Every message element of this contract lives in the XML namespace "v1.snt", and the client
    /// endpoint is found in configuration under "SntWebService.SntWebService". All eleven
    /// operations declare the same three typed faults, and every request body type below carries a
    /// sessionId string next to its payload.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="v1.snt", ConfigurationName="SntWebService.SntWebService")]
    public interface SntWebService {
        /// <summary>
        /// Each FaultContract maps a SOAP fault detail, named by Name, to a type. A matching fault
        /// reaches the caller as FaultException&lt;AccessDeniedFault&gt;,
        /// FaultException&lt;BusinessFault&gt; or FaultException&lt;SessionClosedFault&gt;, so each
        /// kind can be caught separately. This operation takes IDs and answers with
        /// SntErrorResponse, whose entries pair an index with a list of errors.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        querySntErrorByIdResponse querySntErrorById(querySntErrorById request);
        /// <summary>
        /// The reply wrapper is named uploadSntResponse1 because UploadSntResponse already names
        /// the body type it carries. The request sends a certificate string and a list of
        /// body/signature pairs; the reply splits the results into accepted and declined lists.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        uploadSntResponse1 uploadSnt(uploadSnt request);
        /// <summary>
        /// Looks up statuses by registration-number strings rather than by numeric IDs; the reply
        /// is a flat list of sntId/status pairs.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryStatusByRegnumResponse queryStatusByRegnum(queryStatusByRegnum request);
        /// <summary>
        /// The request is the same SntQueryByIdRequest shape as querySntById, but the reply type is
        /// SntChangeStatusResponse, which holds only an errorList and no SNT contents.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryViewSntResponse queryViewSnt(queryViewSnt request);
        /// <summary>
        /// The request takes direction, lastEventDate, lastSntId and limit. The reply returns
        /// lastEventDate and lastSntId of the same types plus a lastBlock flag, so a caller can
        /// copy them into the next request and stop once lastBlock is true.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUpdateResponse queryUpdate(queryUpdate request);
        /// <summary>
        /// Takes the same sessionId and idList shape as SntQueryByIdRequest, but as its own type,
        /// and answers with SntInfo entries written as bare repeated sntInfoList elements.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        querySntHistoryByIdResponse querySntHistoryById(querySntHistoryById request);
        /// <summary>
        /// Answers a list of IDs with sntId/status pairs, the same SntStatusInfo shape that
        /// queryStatusByRegnum returns.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        querySntStatusByIdResponse querySntStatusById(querySntStatusById request);
        /// <summary>
        /// This request uses the same SntChangeStatusRequest body as changeStatus, so each item
        /// supplies an id, a reason and a signature. The reply reports only errors.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryDeleteSntResponse queryDeleteSnt(queryDeleteSnt request);
        /// <summary>
        /// Sends signed actions per SNT id; the reply's errorList holds bare SntError entries with
        /// no index tying them to an action.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        changeStatusResponse changeStatus(changeStatus request);
        /// <summary>
        /// Looks up full SntInfo records by registration number. The reply uses bare repeated
        /// sntInfoList elements, unlike querySntById, which nests sntInfo items inside one
        /// sntInfoList wrapper.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryByRegnumResponse queryByRegnum(queryByRegnum request);
        /// <summary>
        /// Answers with QuerySntResponse, whose list is a wrapper element holding sntInfo items.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        querySntByIdResponse querySntById(querySntById request);
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntErrorById {
        /// <summary>
        /// With IsWrapped=false, this field is the only child of the SOAP body, written as an
        /// element named sntQueryErrorByIdRequest in "v1.snt". Renaming the field renames the
        /// element the service receives.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByIdRequest sntQueryErrorByIdRequest;
        /// <summary>
        /// The parameterless constructor lets the runtime build the message while reading it; the
        /// other constructor only stores the body object.
        /// </summary>
        public querySntErrorById() { }
        public querySntErrorById(SntQueryByIdRequest sntQueryErrorByIdRequest) { this.sntQueryErrorByIdRequest = sntQueryErrorByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntErrorByIdResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntErrorResponse sntQueryErrorByIdResponse;
        public querySntErrorByIdResponse() { }
        public querySntErrorByIdResponse(SntErrorResponse sntQueryErrorByIdResponse) { this.sntQueryErrorByIdResponse = sntQueryErrorByIdResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class uploadSnt {
        /// <summary>
        /// On the wire this becomes a sntUploadRequest element in "v1.snt".
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public UploadSntRequest sntUploadRequest;
        public uploadSnt() { }
        public uploadSnt(UploadSntRequest sntUploadRequest) { this.sntUploadRequest = sntUploadRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class uploadSntResponse1 {
        /// <summary>
        /// The body element name sntUploadResponse comes from this field, not from the wrapper's
        /// suffixed class name.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public UploadSntResponse sntUploadResponse;
        public uploadSntResponse1() { }
        public uploadSntResponse1(UploadSntResponse sntUploadResponse) { this.sntUploadResponse = sntUploadResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryStatusByRegnum {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryStatusByRegnumRequest sntQueryStatusByRegnumRequest;
        public queryStatusByRegnum() { }
        public queryStatusByRegnum(SntQueryStatusByRegnumRequest sntQueryStatusByRegnumRequest) { this.sntQueryStatusByRegnumRequest = sntQueryStatusByRegnumRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryStatusByRegnumResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryStatusByRegnumResponse sntQueryStatusByRegnumResponse;
        public queryStatusByRegnumResponse() { }
        public queryStatusByRegnumResponse(SntQueryStatusByRegnumResponse sntQueryStatusByRegnumResponse) { this.sntQueryStatusByRegnumResponse = sntQueryStatusByRegnumResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryViewSnt {
        /// <summary>
        /// Same body type as querySntById, but sent under the element name sntViewRequest, so the
        /// field name alone tells the service which operation's shape it is reading.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByIdRequest sntViewRequest;
        public queryViewSnt() { }
        public queryViewSnt(SntQueryByIdRequest sntViewRequest) { this.sntViewRequest = sntViewRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryViewSntResponse {
        /// <summary>
        /// The reply reuses SntChangeStatusResponse under the element name sntViewResponse.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntChangeStatusResponse sntViewResponse;
        public queryViewSntResponse() { }
        public queryViewSntResponse(SntChangeStatusResponse sntViewResponse) { this.sntViewResponse = sntViewResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdate {
        /// <summary>
        /// The element name sntQueryUpdatesRequest comes from this field; the paging fields live
        /// inside SntQueryUpdatesRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryUpdatesRequest sntQueryUpdatesRequest;
        public queryUpdate() { }
        public queryUpdate(SntQueryUpdatesRequest sntQueryUpdatesRequest) { this.sntQueryUpdatesRequest = sntQueryUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdateResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryUpdatesResponse sntQueryUpdatesResponse;
        public queryUpdateResponse() { }
        public queryUpdateResponse(SntQueryUpdatesResponse sntQueryUpdatesResponse) { this.sntQueryUpdatesResponse = sntQueryUpdatesResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntHistoryById {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntHistoryQueryByIdRequest sntHistoryQueryByIdRequest;
        public querySntHistoryById() { }
        public querySntHistoryById(SntHistoryQueryByIdRequest sntHistoryQueryByIdRequest) { this.sntHistoryQueryByIdRequest = sntHistoryQueryByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntHistoryByIdResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntHistoryQueryByIdResponse sntHistoryQueryByIdResponse;
        public querySntHistoryByIdResponse() { }
        public querySntHistoryByIdResponse(SntHistoryQueryByIdResponse sntHistoryQueryByIdResponse) { this.sntHistoryQueryByIdResponse = sntHistoryQueryByIdResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntStatusById {
        /// <summary>
        /// A third use of SntQueryByIdRequest, this time under the element name
        /// sntQueryStatusByIdRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByIdRequest sntQueryStatusByIdRequest;
        public querySntStatusById() { }
        public querySntStatusById(SntQueryByIdRequest sntQueryStatusByIdRequest) { this.sntQueryStatusByIdRequest = sntQueryStatusByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntStatusByIdResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntStatusResponse sntQueryStatusByIdResponse;
        public querySntStatusByIdResponse() { }
        public querySntStatusByIdResponse(SntStatusResponse sntQueryStatusByIdResponse) { this.sntQueryStatusByIdResponse = sntQueryStatusByIdResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryDeleteSnt {
        /// <summary>
        /// Deletion sends the same SntChangeStatusRequest type as changeStatus, but under the
        /// element name sntDeleteRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntChangeStatusRequest sntDeleteRequest;
        public queryDeleteSnt() { }
        public queryDeleteSnt(SntChangeStatusRequest sntDeleteRequest) { this.sntDeleteRequest = sntDeleteRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryDeleteSntResponse {
        /// <summary>
        /// DeleteSntByIdResponse has the same single errorList of SntError as
        /// SntChangeStatusResponse, but it is a separate type.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public DeleteSntByIdResponse sntDeleteResponse;
        public queryDeleteSntResponse() { }
        public queryDeleteSntResponse(DeleteSntByIdResponse sntDeleteResponse) { this.sntDeleteResponse = sntDeleteResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class changeStatus {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntChangeStatusRequest sntChangeStatusRequest;
        public changeStatus() { }
        public changeStatus(SntChangeStatusRequest sntChangeStatusRequest) { this.sntChangeStatusRequest = sntChangeStatusRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class changeStatusResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntChangeStatusResponse sntChangeStatusResponse;
        public changeStatusResponse() { }
        public changeStatusResponse(SntChangeStatusResponse sntChangeStatusResponse) { this.sntChangeStatusResponse = sntChangeStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryByRegnum {
        /// <summary>
        /// Carries registration-number strings; the numeric-ID lookups use SntQueryByIdRequest
        /// instead.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByRegnumRequest sntQueryByRegnumRequest;
        public queryByRegnum() { }
        public queryByRegnum(SntQueryByRegnumRequest sntQueryByRegnumRequest) { this.sntQueryByRegnumRequest = sntQueryByRegnumRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryByRegnumResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByRegnumResponse sntQueryByRegnumResponse;
        public queryByRegnumResponse() { }
        public queryByRegnumResponse(SntQueryByRegnumResponse sntQueryByRegnumResponse) { this.sntQueryByRegnumResponse = sntQueryByRegnumResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntById {
        /// <summary>
        /// The fourth operation built on SntQueryByIdRequest, sent under the element name
        /// sntQueryByIdRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public SntQueryByIdRequest sntQueryByIdRequest;
        public querySntById() { }
        public querySntById(SntQueryByIdRequest sntQueryByIdRequest) { this.sntQueryByIdRequest = sntQueryByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class querySntByIdResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="v1.snt", Order=0)]
        public QuerySntResponse sntQueryByIdResponse;
        public querySntByIdResponse() { }
        public querySntByIdResponse(QuerySntResponse sntQueryByIdResponse) { this.sntQueryByIdResponse = sntQueryByIdResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryByIdRequest {
        /// <summary>
        /// Unqualified form writes child elements without a namespace; only the body element
        /// carries "v1.snt". The same sessionId field appears on every request type.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// One sibling idList element is written per ID with no wrapper; a null or empty array
        /// writes none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntHistoryQueryByIdRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryByRegnumRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// Each registration number is sent as its own registrationNumberList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("registrationNumberList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string[] registrationNumberList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryStatusByRegnumRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// Same shape as SntQueryByRegnumRequest, kept as a separate type for the status lookup.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("registrationNumberList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string[] registrationNumberList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryUpdatesRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// SntCriteria uses this same enum type for its direction property.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntDirection direction { get; set; }
        /// <summary>
        /// By XmlSerializer convention, a bool property named directionSpecified decides whether
        /// direction is written at all. XmlIgnore keeps the flag itself off the wire. It defaults
        /// to false, so direction is left out until the flag is set to true.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool directionSpecified { get; set; }
        /// <summary>
        /// lastEventDate has no Specified companion, so it is always written. If never set, it is
        /// sent as DateTime.MinValue.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastSntId { get; set; }
        /// <summary>
        /// Example: setting lastSntId = 500 while lastSntIdSpecified stays false sends no lastSntId
        /// element; both values must be set together.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool lastSntIdSpecified { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int limit { get; set; }
        /// <summary>
        /// The same rule holds for limit: limit = 100 with limitSpecified false sends no limit
        /// element at all.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool limitSpecified { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryUpdatesResponse {
        /// <summary>
        /// XmlArray with XmlArrayItem writes one sntInfoList wrapper element containing an sntInfo
        /// element per entry. Changing these attributes to a plain XmlElement would stop the reader
        /// from matching the nested shape.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("sntInfo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public SntInfo[] sntInfoList { get; set; }
        /// <summary>
        /// Signals the end of the update sequence; the reply carries no Specified flags, so a
        /// missing element reads as false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public bool lastBlock { get; set; }
        /// <summary>
        /// Together with lastSntId, this holds the values to pass into the next
        /// SntQueryUpdatesRequest when lastBlock is false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastSntId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class QuerySntResponse {
        /// <summary>
        /// Uses the same nested wrapper-plus-sntInfo shape as SntQueryUpdatesResponse.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("sntInfo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public SntInfo[] sntInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryByRegnumResponse {
        /// <summary>
        /// XmlElement("sntInfoList") makes each SntInfo its own sntInfoList element with no
        /// wrapper. The property matches QuerySntResponse by name but not by XML shape.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntInfo[] sntInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntInfo {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long sntId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string registrationNumber { get; set; }
        /// <summary>
        /// XmlSerializer reads enum values by member name, so a status string outside SntStatus
        /// makes reading the reply fail.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntStatus status { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string cancelReason { get; set; }
        /// <summary>
        /// Neither date has a Specified companion; if an element is absent, the property keeps
        /// DateTime.MinValue.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime inputDate { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastUpdateDate { get; set; }
        /// <summary>
        /// Holds the SNT body and its signature as two strings; it is absent in replies that omit
        /// it and then stays null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntDocumentInfo documentInfo { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntDocumentInfo {
        /// <summary>
        /// The body travels as one string, paired with the signature below.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sntBody { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class UploadSntRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// The certificate is sent as a single string once per upload, not per item.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
        /// <summary>
        /// Each item is a SntUploadInfo, a body/signature pair, written as its own sntInfoList
        /// element. It is a different type from the SntInfo records the queries return.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntUploadInfo[] sntInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntUploadInfo {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sntBody { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class UploadSntResponse {
        /// <summary>
        /// An upload reply can list both accepted and declined items; either array stays null when
        /// the service sends none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("acceptedList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntUploadAccepted[] acceptedList { get; set; }
        [System.Xml.Serialization.XmlElementAttribute("declinedList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntUploadDeclined[] declinedList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntUploadAccepted {
        /// <summary>
        /// The long id here is the same kind of value that SntActionInfo.id and the idList requests
        /// take.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string registrationNumber { get; set; }
        /// <summary>
        /// Accepted and declined entries both carry an int index; it is the only field they share.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntUploadDeclined {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
        /// <summary>
        /// One declined item can carry several errors, each written as its own errorList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntError[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntError {
        /// <summary>
        /// errorCode, property and text are all plain strings; the code gives none of them a fixed
        /// set of values.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string errorCode { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string property { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string text { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntStatusResponse {
        /// <summary>
        /// Each status entry is a sntId/status pair written as its own sntStatusList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntStatusList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntStatusInfo[] sntStatusList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntStatusInfo {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long sntId { get; set; }
        /// <summary>
        /// Read through SntStatus by member name, like SntInfo.status, so an unknown value fails
        /// the read.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntStatus status { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntQueryStatusByRegnumResponse {
        /// <summary>
        /// Same shape as SntStatusResponse, but a separate type used for the registration-number
        /// lookup.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntStatusList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntStatusInfo[] sntStatusList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntErrorResponse {
        /// <summary>
        /// Here errorList holds SntUploadDeclined entries, so each error group keeps an index. The
        /// errorList fields of SntChangeStatusResponse and DeleteSntByIdResponse hold bare SntError
        /// values instead.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntUploadDeclined[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntChangeStatusRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// One SntActionInfo per targeted SNT, each written as its own sntActionInfoList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntActionInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntActionInfo[] sntActionInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntActionInfo {
        /// <summary>
        /// Each action names its target id, a reason string and a signature string, so one request
        /// can act on several SNTs.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string reason { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntChangeStatusResponse {
        /// <summary>
        /// A reply without errors leaves this array null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntError[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class DeleteSntByIdResponse {
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntError[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SntHistoryQueryByIdResponse {
        /// <summary>
        /// Same bare repeated-element shape as SntQueryByRegnumResponse.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("sntInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public SntInfo[] sntInfoList { get; set; }
    }

    /// <summary>
    /// XmlSerializer writes enum members by name, so INBOUND and OUTBOUND are the literal wire
    /// values and renaming a member changes what is sent.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public enum SntDirection { INBOUND, OUTBOUND }

    /// <summary>
    /// Twelve statuses, written and read by their exact member names. Adding or renaming a member
    /// changes which strings the reader accepts.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public enum SntStatus { DRAFT, NOT_VIEWED, DELIVERED, CONFIRMED, DECLINED, CANCELED, REVOKED, IMPORTED, CREATED, FAILED, CONFIRMED_BY_OGD, DECLINED_BY_OGD }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// The only field of the detail, read from
        /// FaultException&lt;AccessDeniedFault&gt;.Detail.message.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class BusinessFault {
        /// <summary>
        /// Available as FaultException&lt;BusinessFault&gt;.Detail.message when a businessException
        /// fault arrives.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="v1.snt")]
    public partial class SessionClosedFault {
        /// <summary>
        /// Available as FaultException&lt;SessionClosedFault&gt;.Detail.message when a
        /// sessionClosedException fault arrives.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
