// Service contract and data types of the TaxpayerStore SOAP service (XML namespace "namespace.vstore"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.TaxpayerStoreWebService {
    using System;

    public partial class TaxpayerStoreWebServiceClient : System.ServiceModel.ClientBase<TaxpayerStoreWebService>, TaxpayerStoreWebService {
        public TaxpayerStoreWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) { }

        /// <summary>
        /// The explicit interface member is the only place that touches base.Channel, and it passes
        /// the wrapped message through unchanged. It can only be reached through a
        /// TaxpayerStoreWebService-typed reference, which is why the public overload below casts
        /// this before calling it.
        /// </summary>
        listResponse TaxpayerStoreWebService.list(list request) { return base.Channel.list(request); }
        /// <summary>
        /// Wraps the caller's request in a list message, sends it through the explicit member
        /// above, and hands back only the listTaxpayerStoreResponse body. If the reply carries no
        /// body element, that field stays null, and null is returned with no exception.
        /// </summary>
        public ListTaxpayerStoreResponse list(TaxpayerStoreListRequest taxpayerStoreListRequest) { return ((TaxpayerStoreWebService)(this)).list(new list(taxpayerStoreListRequest)).listTaxpayerStoreResponse; }
        /// <summary>
        /// There is no unwrapping overload for the Task-based form. Async callers must build the
        /// list wrapper themselves and read listTaxpayerStoreResponse from the awaited result.
        /// </summary>
        System.Threading.Tasks.Task<listResponse> TaxpayerStoreWebService.listAsync(list request) { return base.Channel.listAsync(request); }
        getTaxpayerStoreByTinResponse TaxpayerStoreWebService.getTaxpayerStoreByTin(getTaxpayerStoreByTin request) { return base.Channel.getTaxpayerStoreByTin(request); }
        /// <summary>
        /// This follows the same wrap, send and unwrap path as list. Unlike the other three
        /// operations, it yields TaxpayerStoreListByTinResponse, whose items also carry the
        /// ovdLicense fields.
        /// </summary>
        public TaxpayerStoreListByTinResponse getTaxpayerStoreByTin(TaxpayerStoreListByTinRequest taxpayerStoreListByTinRequest) { return ((TaxpayerStoreWebService)(this)).getTaxpayerStoreByTin(new getTaxpayerStoreByTin(taxpayerStoreListByTinRequest)).taxpayerStoreListByTinResponse; }
        /// <summary>
        /// Task-based counterpart of getTaxpayerStoreByTin. The caller wraps the request and reads
        /// taxpayerStoreListByTinResponse from the result.
        /// </summary>
        System.Threading.Tasks.Task<getTaxpayerStoreByTinResponse> TaxpayerStoreWebService.getTaxpayerStoreByTinAsync(getTaxpayerStoreByTin request) { return base.Channel.getTaxpayerStoreByTinAsync(request); }
        createResponse TaxpayerStoreWebService.create(create request) { return base.Channel.create(request); }
        /// <summary>
        /// create returns the same ListTaxpayerStoreResponse type as list, but takes it from the
        /// taxpayerStoreCreateResponse field of its own reply wrapper. Code that handles both
        /// results can treat them alike once unwrapped.
        /// </summary>
        public ListTaxpayerStoreResponse create(TaxpayerStoreCreateRequest taxpayerStoreCreateRequest) { return ((TaxpayerStoreWebService)(this)).create(new create(taxpayerStoreCreateRequest)).taxpayerStoreCreateResponse; }
        /// <summary>
        /// Task-based counterpart of create. It returns the createResponse wrapper, not the
        /// unwrapped list.
        /// </summary>
        System.Threading.Tasks.Task<createResponse> TaxpayerStoreWebService.createAsync(create request) { return base.Channel.createAsync(request); }
        changeStatusResponse TaxpayerStoreWebService.changeStatus(changeStatus request) { return base.Channel.changeStatus(request); }
        /// <summary>
        /// changeStatus also unwraps to ListTaxpayerStoreResponse, here from
        /// taxpayerStoreChangeStatusResponse. Each TaxpayerStoreAction in the request is sent as a
        /// separate actionList element.
        /// </summary>
        public ListTaxpayerStoreResponse changeStatus(TaxpayerStoreChangeStatusRequest taxpayerStoreChangeStatusRequest) { return ((TaxpayerStoreWebService)(this)).changeStatus(new changeStatus(taxpayerStoreChangeStatusRequest)).taxpayerStoreChangeStatusResponse; }
        /// <summary>
        /// Task-based counterpart of changeStatus. It returns the changeStatusResponse wrapper.
        /// </summary>
        System.Threading.Tasks.Task<changeStatusResponse> TaxpayerStoreWebService.changeStatusAsync(changeStatus request) { return base.Channel.changeStatusAsync(request); }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class list {
        /// <summary>
        /// With IsWrapped=false on the class, this single member is written directly as the SOAP
        /// body content in namespace.vstore, with no operation-named wrapper element around it.
        /// Order=0 places it first, and it is the only member.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public TaxpayerStoreListRequest taxpayerStoreListRequest;
        public list() { }
        /// <summary>
        /// The request object is stored by reference, not copied. Changing it after construction
        /// but before the call changes what is sent.
        /// </summary>
        public list(TaxpayerStoreListRequest taxpayerStoreListRequest) { this.taxpayerStoreListRequest = taxpayerStoreListRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class listResponse {
        /// <summary>
        /// Holds the deserialized reply body. It is left null when the body element is absent, so
        /// callers of the async path should check it before use.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public ListTaxpayerStoreResponse listTaxpayerStoreResponse;
        public listResponse() { }
        public listResponse(ListTaxpayerStoreResponse listTaxpayerStoreResponse) { this.listTaxpayerStoreResponse = listTaxpayerStoreResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class getTaxpayerStoreByTin {
        /// <summary>
        /// Request body member for the by-TIN lookup. It has the same IsWrapped=false layout as the
        /// list message.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public TaxpayerStoreListByTinRequest taxpayerStoreListByTinRequest;
        public getTaxpayerStoreByTin() { }
        public getTaxpayerStoreByTin(TaxpayerStoreListByTinRequest taxpayerStoreListByTinRequest) { this.taxpayerStoreListByTinRequest = taxpayerStoreListByTinRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class getTaxpayerStoreByTinResponse {
        /// <summary>
        /// The reply body arrives here as TaxpayerStoreListByTinResponse, not as the
        /// ListTaxpayerStoreResponse used by the other three operations.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public TaxpayerStoreListByTinResponse taxpayerStoreListByTinResponse;
        public getTaxpayerStoreByTinResponse() { }
        public getTaxpayerStoreByTinResponse(TaxpayerStoreListByTinResponse taxpayerStoreListByTinResponse) { this.taxpayerStoreListByTinResponse = taxpayerStoreListByTinResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class create {
        /// <summary>
        /// Create request body. The stores to add travel inside its storeList array.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public TaxpayerStoreCreateRequest taxpayerStoreCreateRequest;
        public create() { }
        public create(TaxpayerStoreCreateRequest taxpayerStoreCreateRequest) { this.taxpayerStoreCreateRequest = taxpayerStoreCreateRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createResponse {
        /// <summary>
        /// The type is shared with list and changeStatus, but this field is read only by create.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public ListTaxpayerStoreResponse taxpayerStoreCreateResponse;
        public createResponse() { }
        public createResponse(ListTaxpayerStoreResponse taxpayerStoreCreateResponse) { this.taxpayerStoreCreateResponse = taxpayerStoreCreateResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class changeStatus {
        /// <summary>
        /// Change-status request body. The status changes travel inside its actionList array.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public TaxpayerStoreChangeStatusRequest taxpayerStoreChangeStatusRequest;
        public changeStatus() { }
        public changeStatus(TaxpayerStoreChangeStatusRequest taxpayerStoreChangeStatusRequest) { this.taxpayerStoreChangeStatusRequest = taxpayerStoreChangeStatusRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class changeStatusResponse {
        /// <summary>
        /// The reply type is shared with list and create. The public changeStatus overload reads
        /// this field.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public ListTaxpayerStoreResponse taxpayerStoreChangeStatusResponse;
        public changeStatusResponse() { }
        public changeStatusResponse(ListTaxpayerStoreResponse taxpayerStoreChangeStatusResponse) { this.taxpayerStoreChangeStatusResponse = taxpayerStoreChangeStatusResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AbstractSessionAwareRequest {
        /// <summary>
        /// Every request type in this service derives from this class. XmlSerializer writes
        /// base-class members first, so sessionId always comes before the derived fields.
        /// Unqualified form writes the element with no namespace, even though the type itself is in
        /// namespace.vstore.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreListRequest : AbstractSessionAwareRequest {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreListByTinRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// A null taxpayerTin is simply omitted from the request, because these elements are not
        /// marked IsNullable.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string taxpayerTin { get; set; }
        /// <summary>
        /// This is a value type with a Specified partner. XmlSerializer writes it only when
        /// taxpayerProjectCodeSpecified is true. For example, setting taxpayerProjectCode = 5 but
        /// leaving the flag false sends no taxpayerProjectCode element at all.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long taxpayerProjectCode { get; set; }
        /// <summary>
        /// XmlIgnore keeps the flag itself off the wire. On deserialization the serializer sets it
        /// to true when the element was present.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool taxpayerProjectCodeSpecified { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreCreateRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// A plain XmlElement on an array writes each item as a repeated storeList element directly
        /// under the request, with no enclosing list element. A null or empty array sends none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("storeList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStoreCreateParams[] storeList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreCreateParams {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string name { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string address { get; set; }
        /// <summary>
        /// storeType has no Specified partner, so it is always written. If it is never set, its
        /// default value is sent.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public eStoreType storeType { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreChangeStatusRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Status changes go out as repeated actionList elements, one per TaxpayerStoreAction, in
        /// array order.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("actionList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStoreAction[] actionList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreAction {
        /// <summary>
        /// storeId is a long without a Specified flag. It is always sent, and is 0 if never
        /// assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long storeId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStoreStatus status { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class ListTaxpayerStoreResponse {
        /// <summary>
        /// When the reply contains no taxpayerStoreList elements, XmlSerializer leaves this array
        /// null rather than empty.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("taxpayerStoreList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStore[] taxpayerStoreList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreListByTinResponse {
        /// <summary>
        /// Items are typed as the derived TaxpayerStoreWithOvdLicenseData. Each one therefore
        /// exposes the TaxpayerStore fields plus the license number and date.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("taxpayerStoreList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStoreWithOvdLicenseData[] taxpayerStoreList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStoreWithOvdLicenseData : TaxpayerStore {
        /// <summary>
        /// These two fields follow the inherited TaxpayerStore elements in serialization order,
        /// because base members are handled first.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string ovdLicenseNumber { get; set; }
        /// <summary>
        /// DateTime is a non-nullable value. If the reply omits this element, the property stays at
        /// DateTime.MinValue instead of becoming null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime ovdLicenseDate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class TaxpayerStore {
        /// <summary>
        /// id is a long with no Specified partner. A store missing it in the reply reads as 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string externalId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string name { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string address { get; set; }
        /// <summary>
        /// storeType and status share their types with the create and change-status requests, so a
        /// value read here can be sent back in a TaxpayerStoreAction unchanged.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public eStoreType storeType { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public TaxpayerStoreStatus status { get; set; }
        /// <summary>
        /// tin is the last element of TaxpayerStore. Derived types add their own elements after it.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
    }

    public partial class TaxpayerStore {
        /// <summary>The store's goods in the virtual warehouse, filled by SessionDataManagerFacade.getAllStores.</summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Collections.Generic.List<global::Operations.BalanceExtended> products { get; set; } = new System.Collections.Generic.List<global::Operations.BalanceExtended>();
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// This fault detail type lives in the TaxpayerStoreWebService namespace. A handler written
        /// for the UForm service's identically shaped type will not match it.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BusinessFault {
        /// <summary>
        /// Message text of a business-rule fault from the store service.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SessionClosedFault {
        /// <summary>
        /// Message text of a session-closed fault.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
