// Service contract and data types of the UForm SOAP service (XML namespace "namespace.vstore"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.UFormWebService {
    using System;

    /// <summary>
    /// ConfigurationName is the key a configuration-file endpoint would have to name for this
    /// contract. Namespace puts the contract in namespace.vstore, the same namespace used by every
    /// message and data type below.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="namespace.vstore", ConfigurationName="UFormWebService.UFormWebService")]
    public interface UFormWebService {
        /// <summary>
        /// Action="" sends an empty SOAPAction header, and ReplyAction="*" accepts a reply with any
        /// action. The FaultContract entries let a fault whose detail matches AccessDeniedFault,
        /// BusinessFault or SessionClosedFault arrive as the typed FaultException of that class.
        /// SupportFaults=true makes XmlSerializer, not DataContractSerializer, read those fault
        /// details.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUFormStatusByIdResponse queryUFormStatusById(queryUFormStatusById request);
        /// <summary>
        /// Task-returning counterpart of the same query. The awaited result is the wrapper, so the
        /// status list is read from queryUFormStatusByIdResponse1.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryUFormStatusByIdResponse> queryUFormStatusByIdAsync(queryUFormStatusById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        cancelUFormByIdResponse cancelUFormById(cancelUFormById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<cancelUFormByIdResponse> cancelUFormByIdAsync(cancelUFormById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUFormByIdResponse queryUFormById(queryUFormById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryUFormByIdResponse> queryUFormByIdAsync(queryUFormById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUFormErrorByIdResponse queryUFormErrorById(queryUFormErrorById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryUFormErrorByIdResponse> queryUFormErrorByIdAsync(queryUFormErrorById request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        uploadUFormResponse1 uploadUForm(uploadUForm request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<uploadUFormResponse1> uploadUFormAsync(uploadUForm request);
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUpdatesResponse queryUpdates(queryUpdates request);
        /// <summary>
        /// Task-returning counterpart of queryUpdates. It yields the queryUpdatesResponse wrapper,
        /// not the inner response.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryUpdatesResponse> queryUpdatesAsync(queryUpdates request);
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormStatusById {
        /// <summary>
        /// The field name is the body element name. queryUFormStatusByIdRequest and
        /// queryUFormByIdRequest share the type UFormByIdRequest but are written under different
        /// element names, so the two messages cannot be swapped.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormByIdRequest queryUFormStatusByIdRequest;
        public queryUFormStatusById() { }
        public queryUFormStatusById(UFormByIdRequest queryUFormStatusByIdRequest) { this.queryUFormStatusByIdRequest = queryUFormStatusByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormStatusByIdResponse {
        /// <summary>
        /// Holds the status reply body. It stays null if the reply has no body element.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormStatusResponse queryUFormStatusByIdResponse1;
        public queryUFormStatusByIdResponse() { }
        public queryUFormStatusByIdResponse(UFormStatusResponse queryUFormStatusByIdResponse1) { this.queryUFormStatusByIdResponse1 = queryUFormStatusByIdResponse1; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class cancelUFormById {
        /// <summary>
        /// The cancel request holds one id and a reason string, not an id list.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormByIdWithReasonRequest cancelUFormByIdRequest;
        public cancelUFormById() { }
        public cancelUFormById(UFormByIdWithReasonRequest cancelUFormByIdRequest) { this.cancelUFormByIdRequest = cancelUFormByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class cancelUFormByIdResponse {
        /// <summary>
        /// Holds the reply to a cancel call. Its content is only the errorList of UFormError.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormChangeStatusResponse cancelUFormByIdResponse1;
        public cancelUFormByIdResponse() { }
        public cancelUFormByIdResponse(UFormChangeStatusResponse cancelUFormByIdResponse1) { this.cancelUFormByIdResponse1 = cancelUFormByIdResponse1; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormById {
        /// <summary>
        /// Same UFormByIdRequest type as the status query, sent under this field's element name.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormByIdRequest queryUFormByIdRequest;
        public queryUFormById() { }
        public queryUFormById(UFormByIdRequest queryUFormByIdRequest) { this.queryUFormByIdRequest = queryUFormByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormByIdResponse {
        /// <summary>
        /// Holds the full form records returned by queryUFormById.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public QueryUFormResponse queryUFormByIdResponse1;
        public queryUFormByIdResponse() { }
        public queryUFormByIdResponse(QueryUFormResponse queryUFormByIdResponse1) { this.queryUFormByIdResponse1 = queryUFormByIdResponse1; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormErrorById {
        /// <summary>
        /// Request body for the error query. It has the same shape as UFormByIdRequest but is a
        /// separate type.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormErrorByIdRequest uFormErrorByIdRequest;
        public queryUFormErrorById() { }
        public queryUFormErrorById(UFormErrorByIdRequest uFormErrorByIdRequest) { this.uFormErrorByIdRequest = uFormErrorByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUFormErrorByIdResponse {
        /// <summary>
        /// Holds the error reply. Its items are UFormDeclinedInfo, the same type used for declined
        /// uploads.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormErrorByIdResponse uFormErrorByIdResponse;
        public queryUFormErrorByIdResponse() { }
        public queryUFormErrorByIdResponse(UFormErrorByIdResponse uFormErrorByIdResponse) { this.uFormErrorByIdResponse = uFormErrorByIdResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class uploadUForm {
        /// <summary>
        /// Upload request body. The certificate and the signed forms travel inside
        /// UploadUFormRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UploadUFormRequest uploadUFormRequest;
        public uploadUForm() { }
        public uploadUForm(UploadUFormRequest uploadUFormRequest) { this.uploadUFormRequest = uploadUFormRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class uploadUFormResponse1 {
        /// <summary>
        /// Holds the upload reply with its accepted and declined lists.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UploadUFormResponse uploadUFormResponse;
        public uploadUFormResponse1() { }
        public uploadUFormResponse1(UploadUFormResponse uploadUFormResponse) { this.uploadUFormResponse = uploadUFormResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdates {
        /// <summary>
        /// Request body for the incremental update query.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormQueryUpdatesRequest queryUpdatesRequest;
        public queryUpdates() { }
        public queryUpdates(UFormQueryUpdatesRequest queryUpdatesRequest) { this.queryUpdatesRequest = queryUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdatesResponse {
        /// <summary>
        /// Holds one block of the update query's reply.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public UFormQueryUpdatesResponse uFormQueryUpdatesResponse;
        public queryUpdatesResponse() { }
        public queryUpdatesResponse(UFormQueryUpdatesResponse uFormQueryUpdatesResponse) { this.uFormQueryUpdatesResponse = uFormQueryUpdatesResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormByIdRequest {
        /// <summary>
        /// Each request type in this service declares its own sessionId. Here there is no shared
        /// base class, unlike the store service's requests.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// Ids are written as repeated idList elements, one per value, so several forms can be
        /// queried in one call. A null array sends no idList element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormByIdWithReasonRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// id is a long with no Specified flag, so it is always sent, as 0 if never assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        /// <summary>
        /// A null reason is omitted from the request rather than sent as an empty element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string reason { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormErrorByIdRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// Same repeated-element layout as UFormByIdRequest.idList.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormStatusResponse {
        /// <summary>
        /// Repeated uFormStatusList elements are collected into this array. When there are none it
        /// is left null, not empty.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("uFormStatusList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormStatusInfo[] uFormStatusList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormStatusInfo {
        /// <summary>
        /// uFormId ties each status back to one of the ids sent in idList.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long uFormId { get; set; }
        /// <summary>
        /// Status is read by enum member name. A value not listed in UFormStatusType makes
        /// deserialization of the whole reply fail.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormStatusType status { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormChangeStatusResponse {
        /// <summary>
        /// Cancel errors arrive as repeated errorList elements. If none come back, the array stays
        /// null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormError[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class QueryUFormResponse {
        /// <summary>
        /// The uFormInfoList items here are repeated bare elements. The update query's reply uses a
        /// wrapped list of the same UFormInfo type instead.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("uFormInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormInfo[] uFormInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormErrorByIdResponse {
        /// <summary>
        /// Each error entry is a UFormDeclinedInfo: an index plus its own nested errorList.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormDeclinedInfo[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UploadUFormRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// The certificate is sent once per upload request as a string, alongside every signature
        /// in uFormInfoList.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
        /// <summary>
        /// Forms to upload are written as repeated uFormInfoList elements, in array order.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("uFormInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormUploadInfo[] uFormInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormUploadInfo {
        /// <summary>
        /// The form body and its signature are both plain strings, written as separate elements of
        /// one entry.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string uFormBody { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UploadUFormResponse {
        /// <summary>
        /// An upload reply can contain both accepted and declined entries. Either array is left
        /// null when the reply has none of that kind.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("acceptedList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormAcceptedInfo[] acceptedList { get; set; }
        /// <summary>
        /// Declined entries reuse UFormDeclinedInfo, so they have the same index and errorList
        /// layout as the error query's reply.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("declinedList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormDeclinedInfo[] declinedList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormAcceptedInfo {
        /// <summary>
        /// id and registrationNumber are returned for each accepted form.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string registrationNumber { get; set; }
        /// <summary>
        /// index is an int without a Specified flag. A missing element reads as 0, which cannot be
        /// told apart from a real index of 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormDeclinedInfo {
        /// <summary>
        /// Same int-default behaviour as UFormAcceptedInfo.index: an absent index reads as 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int index { get; set; }
        /// <summary>
        /// Errors nest one level inside each declined entry, as repeated errorList elements.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormError[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormError {
        /// <summary>
        /// errorCode, property and text are all strings. Any of them is null when the reply omits
        /// it.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string errorCode { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string property { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string text { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormQueryUpdatesRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// lastEventDate has no Specified partner, so it is always sent. If left unset,
        /// default(DateTime) is written.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        /// <summary>
        /// lastUFormId and limit go out only when their Specified flags are true. For example,
        /// limit = 100 with limitSpecified false sends no limit element at all.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastUFormId { get; set; }
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool lastUFormIdSpecified { get; set; }
        /// <summary>
        /// limit is an int written only together with limitSpecified, as with lastUFormId above.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int limit { get; set; }
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool limitSpecified { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormQueryUpdatesResponse {
        /// <summary>
        /// Unlike every other list in these contracts, XmlArray plus XmlArrayItem writes a single
        /// uFormInfoList element that contains child uFormInfo elements. IsNullable=false means
        /// null items are skipped instead of being written as nil elements.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("uFormInfo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public UFormInfo[] uFormInfoList { get; set; }
        /// <summary>
        /// lastBlock is a plain bool. If the element is absent, it reads as false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public bool lastBlock { get; set; }
        /// <summary>
        /// The reply's lastEventDate and lastUFormId have the same names and types as the request's
        /// cursor fields. Note that the request only sends lastUFormId when lastUFormIdSpecified is
        /// set.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastUFormId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class UFormInfo {
        /// <summary>
        /// Form record shared by queryUFormById and queryUpdates. Its fields are read in the order
        /// declared here.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long uFormId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string registrationNumber { get; set; }
        /// <summary>
        /// Read by enum member name, like UFormStatusInfo.status.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UFormStatusType status { get; set; }
        /// <summary>
        /// cancelReason and creatorLogin are strings. Each is null when the reply omits it.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string cancelReason { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string creatorLogin { get; set; }
        /// <summary>
        /// inputDate and lastUpdateDate are non-nullable, so they read as DateTime.MinValue when
        /// absent.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime inputDate { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastUpdateDate { get; set; }
        /// <summary>
        /// The form body comes back as a single string, the same type as the uFormBody sent in
        /// UFormUploadInfo.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string uFormBody { get; set; }
    }

    /// <summary>
    /// XmlSerializer writes and reads these values by member name, for example IN_PROCESSING, not
    /// by number. Renaming a member changes the XML, while reordering the members does not.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum UFormStatusType { DRAFT, CREATED, IN_PROCESSING, PROCESSED, WAIT_DOCUMENT, WAIT_INSTOCK, FAILED, CANCELED }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// This fault detail type lives in the UFormWebService namespace. A catch for
        /// FaultException&lt;AccessDeniedFault&gt; must name this type, not the identically shaped
        /// one from the store service.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BusinessFault {
        /// <summary>
        /// Message text of a business-rule fault from the UForm service.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SessionClosedFault {
        /// <summary>
        /// Message text of a session-closed fault from the UForm service.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
