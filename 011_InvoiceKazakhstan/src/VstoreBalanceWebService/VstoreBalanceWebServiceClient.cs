// Service contract and data types of the VstoreBalance SOAP service (XML namespace "namespace.vstore"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.VstoreBalanceWebService {
    using System;

    public partial class VstoreBalanceWebServiceClient : System.ServiceModel.ClientBase<VstoreBalanceWebService>, VstoreBalanceWebService {
        /// <summary>
        /// The caller must supply the binding and the address, so no endpoint is read from
        /// configuration by this constructor; ClientBase opens the channel on the first call.
        /// </summary>
        public VstoreBalanceWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) { }

        /// <summary>
        /// Each explicit interface member passes its wrapper message straight to the channel. The
        /// public method of the same name wraps the argument, calls the member through an interface
        /// cast and returns the reply's body member.
        /// </summary>
        queryAllProductIdsResponse VstoreBalanceWebService.queryAllProductIds(queryAllProductIds request) { return base.Channel.queryAllProductIds(request); }
        /// <summary>
        /// Only the session is sent, as the base request type, yet the reply has the same shape as
        /// queryProductIds, so both calls are read the same way.
        /// </summary>
        public BalanceQueryProductIdsResponse queryAllProductIds(AbstractSessionAwareRequest balanceQueryAllProductIdsRequest) { return ((VstoreBalanceWebService)(this)).queryAllProductIds(new queryAllProductIds(balanceQueryAllProductIdsRequest)).balanceQueryProductIdsResponse; }
        /// <summary>
        /// The async members exist only on the interface type and return the wrapper message, so a
        /// caller using them must cast the client and read balanceQueryProductIdsResponse from the
        /// result itself.
        /// </summary>
        System.Threading.Tasks.Task<queryAllProductIdsResponse> VstoreBalanceWebService.queryAllProductIdsAsync(queryAllProductIds request) { return base.Channel.queryAllProductIdsAsync(request); }
        queryReservedProductsResponse VstoreBalanceWebService.queryReservedProducts(queryReservedProducts request) { return base.Channel.queryReservedProducts(request); }
        /// <summary>
        /// Like queryAllProductIds, only the session is sent, but the reply type is the one that
        /// queryCurrentStatus returns, so reserved and current balances are read through the same
        /// balances array and lastBlock flag.
        /// </summary>
        public BalanceQueryCurrentStatusResponse queryReservedProducts(AbstractSessionAwareRequest balanceQueryReservedProductsRequest) { return ((VstoreBalanceWebService)(this)).queryReservedProducts(new queryReservedProducts(balanceQueryReservedProductsRequest)).balanceQueryCurrentStatusResponse; }
        System.Threading.Tasks.Task<queryReservedProductsResponse> VstoreBalanceWebService.queryReservedProductsAsync(queryReservedProducts request) { return base.Channel.queryReservedProductsAsync(request); }
        queryCurrentStatusResponse VstoreBalanceWebService.queryCurrentStatus(queryCurrentStatus request) { return base.Channel.queryCurrentStatus(request); }
        /// <summary>
        /// Besides the session, the request carries lastBalanceId and limit, and the reply gives a
        /// balances array with a lastBlock flag.
        /// </summary>
        public BalanceQueryCurrentStatusResponse queryCurrentStatus(BalanceQueryCurrentStatusRequest balanceQueryCurrentStatusRequest) { return ((VstoreBalanceWebService)(this)).queryCurrentStatus(new queryCurrentStatus(balanceQueryCurrentStatusRequest)).balanceQueryCurrentStatusResponse; }
        System.Threading.Tasks.Task<queryCurrentStatusResponse> VstoreBalanceWebService.queryCurrentStatusAsync(queryCurrentStatus request) { return base.Channel.queryCurrentStatusAsync(request); }
        queryProductIdsResponse VstoreBalanceWebService.queryProductIds(queryProductIds request) { return base.Channel.queryProductIds(request); }
        /// <summary>
        /// The request names registration numbers, and the reply gives product ids as a long array.
        /// </summary>
        public BalanceQueryProductIdsResponse queryProductIds(BalanceQueryProductIdsRequest balanceQueryProductIdsRequest) { return ((VstoreBalanceWebService)(this)).queryProductIds(new queryProductIds(balanceQueryProductIdsRequest)).balanceQueryProductIdsResponse; }
        System.Threading.Tasks.Task<queryProductIdsResponse> VstoreBalanceWebService.queryProductIdsAsync(queryProductIds request) { return base.Channel.queryProductIdsAsync(request); }
        queryUpdatesResponse VstoreBalanceWebService.queryUpdates(queryUpdates request) { return base.Channel.queryUpdates(request); }
        /// <summary>
        /// Besides the session, the request carries a direction, a last event date, an optional
        /// last balance id and a limit, and the reply gives updates with a lastBlock flag.
        /// </summary>
        public BalanceQueryUpdatesResponse queryUpdates(BalanceQueryUpdatesRequest balanceQueryUpdatesRequest) { return ((VstoreBalanceWebService)(this)).queryUpdates(new queryUpdates(balanceQueryUpdatesRequest)).balanceQueryUpdatesResponse; }
        System.Threading.Tasks.Task<queryUpdatesResponse> VstoreBalanceWebService.queryUpdatesAsync(queryUpdates request) { return base.Channel.queryUpdatesAsync(request); }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryAllProductIds {
        /// <summary>
        /// IsWrapped=false puts the request element directly in the SOAP body under
        /// namespace.vstore, with no queryAllProductIds element around it. Order=0 makes it the
        /// only body part.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public AbstractSessionAwareRequest balanceQueryAllProductIdsRequest;
        /// <summary>
        /// Parameterless constructors on these message types let the serializer create them when it
        /// reads.
        /// </summary>
        public queryAllProductIds() { }
        public queryAllProductIds(AbstractSessionAwareRequest balanceQueryAllProductIdsRequest) { this.balanceQueryAllProductIdsRequest = balanceQueryAllProductIdsRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryAllProductIdsResponse {
        /// <summary>
        /// The reply's single body element is read into this field, and the public
        /// queryAllProductIds returns it.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryProductIdsResponse balanceQueryProductIdsResponse;
        public queryAllProductIdsResponse() { }
        public queryAllProductIdsResponse(BalanceQueryProductIdsResponse balanceQueryProductIdsResponse) { this.balanceQueryProductIdsResponse = balanceQueryProductIdsResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryReservedProducts {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public AbstractSessionAwareRequest balanceQueryReservedProductsRequest;
        public queryReservedProducts() { }
        public queryReservedProducts(AbstractSessionAwareRequest balanceQueryReservedProductsRequest) { this.balanceQueryReservedProductsRequest = balanceQueryReservedProductsRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryReservedProductsResponse {
        /// <summary>
        /// This reply holds a BalanceQueryCurrentStatusResponse, the same body type as
        /// queryCurrentStatusResponse.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse;
        public queryReservedProductsResponse() { }
        public queryReservedProductsResponse(BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse) { this.balanceQueryCurrentStatusResponse = balanceQueryCurrentStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryCurrentStatus {
        /// <summary>
        /// The body part is typed as the derived request, so lastBalanceId and limit go out along
        /// with sessionId.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryCurrentStatusRequest balanceQueryCurrentStatusRequest;
        public queryCurrentStatus() { }
        public queryCurrentStatus(BalanceQueryCurrentStatusRequest balanceQueryCurrentStatusRequest) { this.balanceQueryCurrentStatusRequest = balanceQueryCurrentStatusRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryCurrentStatusResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse;
        public queryCurrentStatusResponse() { }
        public queryCurrentStatusResponse(BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse) { this.balanceQueryCurrentStatusResponse = balanceQueryCurrentStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryProductIds {
        /// <summary>
        /// The body part carries the registration numbers along with the session.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryProductIdsRequest balanceQueryProductIdsRequest;
        public queryProductIds() { }
        public queryProductIds(BalanceQueryProductIdsRequest balanceQueryProductIdsRequest) { this.balanceQueryProductIdsRequest = balanceQueryProductIdsRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryProductIdsResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryProductIdsResponse balanceQueryProductIdsResponse;
        public queryProductIdsResponse() { }
        public queryProductIdsResponse(BalanceQueryProductIdsResponse balanceQueryProductIdsResponse) { this.balanceQueryProductIdsResponse = balanceQueryProductIdsResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdates {
        /// <summary>
        /// The body part is the updates request with its optional lastBalanceId.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryUpdatesRequest balanceQueryUpdatesRequest;
        public queryUpdates() { }
        public queryUpdates(BalanceQueryUpdatesRequest balanceQueryUpdatesRequest) { this.balanceQueryUpdatesRequest = balanceQueryUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdatesResponse {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="namespace.vstore", Order=0)]
        public BalanceQueryUpdatesResponse balanceQueryUpdatesResponse;
        public queryUpdatesResponse() { }
        public queryUpdatesResponse(BalanceQueryUpdatesResponse balanceQueryUpdatesResponse) { this.balanceQueryUpdatesResponse = balanceQueryUpdatesResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AbstractSessionAwareRequest {
        /// <summary>
        /// sessionId is inherited by the three request types that derive from this one.
        /// XmlSerializer writes base-class members before derived ones, so sessionId is always the
        /// first child element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryCurrentStatusRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Both fields are value types with no Specified companion, so they are always written;
        /// leaving them unset sends 0 for each.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastBalanceId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int limit { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryCurrentStatusResponse {
        /// <summary>
        /// Each balances element is read into InvoiceKazakhstan.Models.Balance, so the XML
        /// attributes of that class decide how a balance is read. If the reply has no balances, the
        /// array stays null.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("balances", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceKazakhstan.Models.Balance[] balances { get; set; }
        /// <summary>
        /// A missing lastBlock element reads as false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public bool lastBlock { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryProductIdsRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// The numbers are written as repeated registrationNumbers elements with no wrapper; a null
        /// or empty array sends none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("registrationNumbers", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string[] registrationNumbers { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryProductIdsResponse {
        /// <summary>
        /// If the reply has no productIds elements, the array stays null rather than empty.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("productIds", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] productIds { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryUpdatesRequest : AbstractSessionAwareRequest {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public BalanceUpdatesDirection direction { get; set; }
        /// <summary>
        /// lastEventDate is always written as an xs:dateTime, and the DateTime's Kind decides
        /// whether a time-zone offset goes with it. An unset value sends DateTime.MinValue.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        /// <summary>
        /// XmlSerializer writes lastBalanceId only while lastBalanceIdSpecified is true. For
        /// example, setting lastBalanceId to 42 and leaving the flag false sends no lastBalanceId
        /// element at all.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastBalanceId { get; set; }
        /// <summary>
        /// XmlIgnore keeps the flag itself off the wire. When a message is read, the serializer
        /// sets it to true if a lastBalanceId element was present.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool lastBalanceIdSpecified { get; set; }
        /// <summary>
        /// limit has no Specified companion, so it is always sent, as 0 if unset.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int limit { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceQueryUpdatesResponse {
        /// <summary>
        /// Each update is a repeated updates element; if there are none, the array stays null. A
        /// missing lastBlock reads as false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("updates", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public BalanceUpdate[] updates { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public bool lastBlock { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BalanceUpdate {
        /// <summary>
        /// balanceId, productId and taxpayerStoreId are longs, and a missing element reads as 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long balanceId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long productId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long taxpayerStoreId { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string name { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string productNameInImportDoc { get; set; }
        /// <summary>
        /// A missing updateDate reads as DateTime.MinValue.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime updateDate { get; set; }
        /// <summary>
        /// unitPrice is a double, so a decimal price from the reply may not be exact once parsed.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public double unitPrice { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string movementDoc { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// These fault types have the same names and shape as those in UploadInvoiceService but sit
        /// in namespace.vstore and another CLR namespace. They are distinct types, so a catch for
        /// one service's FaultException of BusinessFault does not match the other's.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class BusinessFault {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public partial class SessionClosedFault {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
