// Service contract and data types of the Invoice SOAP service (XML namespace "esf"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.InvoiceService {
    using System;

    /// <summary>
    /// The contract's Namespace "esf" puts every operation message in the same XML namespace as the
    /// data types below. ConfigurationName is the key WCF uses to find this contract in a client
    /// config file. InvoiceServiceClient is built through a constructor that takes an explicit
    /// binding and address, so that constructor does not read it.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="esf", Name="InvoiceService", ConfigurationName="InvoiceService.InvoiceService")]
    public interface InvoiceServicePort {
        /// <summary>
        /// Action "" sends an empty SOAP action, and ReplyAction "*" accepts a reply with any
        /// action. Each FaultContract maps a named SOAP fault to a detail type, which reaches the
        /// caller as FaultException of that type. SupportFaults=true reads those details with
        /// XmlSerializer instead of DataContractSerializer, so they match the XmlType classes at
        /// the end of this file.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryInvoiceResponse queryInvoice(queryInvoice request);
        /// <summary>
        /// Looks up invoices by id and returns the same QueryInvoiceResponse shape as queryInvoice,
        /// wrapped in its own message contract. It declares the same three faults.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryInvoiceByIdResponse queryInvoiceById(queryInvoiceById request);
        /// <summary>
        /// Returns one block of invoice changes. The response's lastBlock, lastEventDate and
        /// lastInvoiceId describe where that block ends.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        queryUpdatesResponse queryUpdates(queryUpdates request);
        /// <summary>
        /// Revoke takes InvoiceIdWithReasonListRequest, the same request type as decline, so each
        /// id can travel with a reason and a signature.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        revokeInvoiceByIdResponse revokeInvoiceById(revokeInvoiceById request);
        /// <summary>
        /// Confirm reuses QueryInvoiceByIdRequest and so sends only ids, with no reasons or
        /// signatures. It answers with the same InvoiceChangeStatusResponse as revoke and decline.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        confirmInvoiceByIdResponse confirmInvoiceById(confirmInvoiceById request);
        /// <summary>
        /// Decline shares its request and response types with revoke; only the operation and its
        /// message contract differ.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        declineInvoiceByIdResponse declineInvoiceById(declineInvoiceById request);
    }

    public partial class InvoiceServiceClient : System.ServiceModel.ClientBase<InvoiceServicePort>, InvoiceServicePort {
        /// <summary>
        /// Takes the binding and address directly, so no endpoint configuration is needed.
        /// Disposing or aborting the channel is left to whoever holds the client.
        /// </summary>
        public InvoiceServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) { }

        /// <summary>
        /// Explicit interface implementations pass the message contract straight to the WCF
        /// channel. Callers normally reach them through the public overload that follows each one.
        /// </summary>
        queryInvoiceResponse InvoiceServicePort.queryInvoice(queryInvoice request) { return base.Channel.queryInvoice(request); }
        /// <summary>
        /// Wraps the plain request in a queryInvoice message contract, calls through the interface,
        /// then unwraps the single body member. That member is named queryInvoiceResponse1 because
        /// C# forbids a member with the same name as its enclosing class.
        /// </summary>
        public QueryInvoiceResponse queryInvoice(QueryInvoiceRequest queryInvoiceRequest) { return ((InvoiceServicePort)(this)).queryInvoice(new queryInvoice(queryInvoiceRequest)).queryInvoiceResponse1; }
        queryInvoiceByIdResponse InvoiceServicePort.queryInvoiceById(queryInvoiceById request) { return base.Channel.queryInvoiceById(request); }
        /// <summary>
        /// Unwraps to QueryInvoiceResponse, the same type queryInvoice returns. A list query and an
        /// id lookup can therefore be handled by the same code.
        /// </summary>
        public QueryInvoiceResponse queryInvoiceById(QueryInvoiceByIdRequest invoiceIdRequest) { return ((InvoiceServicePort)(this)).queryInvoiceById(new queryInvoiceById(invoiceIdRequest)).queryInvoiceResponse; }
        queryUpdatesResponse InvoiceServicePort.queryUpdates(queryUpdates request) { return base.Channel.queryUpdates(request); }
        /// <summary>
        /// Returns the body's invoiceUpdateResponse, which holds the invoice list plus the
        /// lastBlock, lastEventDate and lastInvoiceId values.
        /// </summary>
        public QueryInvoiceUpdateResponse queryUpdates(QueryInvoiceUpdateRequest queryUpdatesRequest) { return ((InvoiceServicePort)(this)).queryUpdates(new queryUpdates(queryUpdatesRequest)).invoiceUpdateResponse; }
        revokeInvoiceByIdResponse InvoiceServicePort.revokeInvoiceById(revokeInvoiceById request) { return base.Channel.revokeInvoiceById(request); }
        /// <summary>
        /// Returns only InvoiceChangeStatusResponse, whose errorList ties any failures to the
        /// invoice ids sent.
        /// </summary>
        public InvoiceChangeStatusResponse revokeInvoiceById(InvoiceIdWithReasonListRequest revokeInvoiceByIdRequest) { return ((InvoiceServicePort)(this)).revokeInvoiceById(new revokeInvoiceById(revokeInvoiceByIdRequest)).invoiceChangeStatusResponse; }
        confirmInvoiceByIdResponse InvoiceServicePort.confirmInvoiceById(confirmInvoiceById request) { return base.Channel.confirmInvoiceById(request); }
        /// <summary>
        /// Sends a QueryInvoiceByIdRequest, so confirming needs only the session id and the list of
        /// invoice ids.
        /// </summary>
        public InvoiceChangeStatusResponse confirmInvoiceById(QueryInvoiceByIdRequest confirmInvoiceByIdRequest) { return ((InvoiceServicePort)(this)).confirmInvoiceById(new confirmInvoiceById(confirmInvoiceByIdRequest)).invoiceChangeStatusResponse; }
        declineInvoiceByIdResponse InvoiceServicePort.declineInvoiceById(declineInvoiceById request) { return base.Channel.declineInvoiceById(request); }
        /// <summary>
        /// Same request and response types as revokeInvoiceById; only the wrapping message contract
        /// and the channel operation differ.
        /// </summary>
        public InvoiceChangeStatusResponse declineInvoiceById(InvoiceIdWithReasonListRequest declineInvoiceByIdRequest) { return ((InvoiceServicePort)(this)).declineInvoiceById(new declineInvoiceById(declineInvoiceByIdRequest)).invoiceChangeStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryInvoice {
        /// <summary>
        /// With IsWrapped=false no operation wrapper element is written. This single body member,
        /// Order 0, is the direct child of the SOAP body.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceRequest queryInvoiceRequest;
        /// <summary>
        /// WCF needs the parameterless constructor to create the message when reading it. The other
        /// constructor is what the client uses when sending.
        /// </summary>
        public queryInvoice() { }
        public queryInvoice(QueryInvoiceRequest queryInvoiceRequest) { this.queryInvoiceRequest = queryInvoiceRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryInvoiceResponse {
        /// <summary>
        /// Order 0 makes this the only body member read from the reply. Its value is what the
        /// client's queryInvoice overload returns.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceResponse queryInvoiceResponse1;
        public queryInvoiceResponse() { }
        public queryInvoiceResponse(QueryInvoiceResponse queryInvoiceResponse1) { this.queryInvoiceResponse1 = queryInvoiceResponse1; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryInvoiceById {
        /// <summary>
        /// Body member for the id lookup. It carries a QueryInvoiceByIdRequest, with its session id
        /// and idList.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceByIdRequest invoiceIdRequest;
        public queryInvoiceById() { }
        public queryInvoiceById(QueryInvoiceByIdRequest invoiceIdRequest) { this.invoiceIdRequest = invoiceIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryInvoiceByIdResponse {
        /// <summary>
        /// Holds the unwrapped result that queryInvoiceById hands back to callers.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceResponse queryInvoiceResponse;
        public queryInvoiceByIdResponse() { }
        public queryInvoiceByIdResponse(QueryInvoiceResponse queryInvoiceResponse) { this.queryInvoiceResponse = queryInvoiceResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdates {
        /// <summary>
        /// Body member for queryUpdates. Its lastInvoiceId and limit are written only when their
        /// Specified flags are set.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceUpdateRequest queryUpdatesRequest;
        public queryUpdates() { }
        public queryUpdates(QueryInvoiceUpdateRequest queryUpdatesRequest) { this.queryUpdatesRequest = queryUpdatesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class queryUpdatesResponse {
        /// <summary>
        /// Holds the block of updates; queryUpdates returns it after unwrapping.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceUpdateResponse invoiceUpdateResponse;
        public queryUpdatesResponse() { }
        public queryUpdatesResponse(QueryInvoiceUpdateResponse invoiceUpdateResponse) { this.invoiceUpdateResponse = invoiceUpdateResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class revokeInvoiceById {
        /// <summary>
        /// Body member for revoking; it holds the certificate and the list of id, reason and
        /// signature entries.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public InvoiceIdWithReasonListRequest revokeInvoiceByIdRequest;
        public revokeInvoiceById() { }
        public revokeInvoiceById(InvoiceIdWithReasonListRequest revokeInvoiceByIdRequest) { this.revokeInvoiceByIdRequest = revokeInvoiceByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class revokeInvoiceByIdResponse {
        /// <summary>
        /// Holds the per-invoice error list that revokeInvoiceById returns.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public InvoiceChangeStatusResponse invoiceChangeStatusResponse;
        public revokeInvoiceByIdResponse() { }
        public revokeInvoiceByIdResponse(InvoiceChangeStatusResponse invoiceChangeStatusResponse) { this.invoiceChangeStatusResponse = invoiceChangeStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class confirmInvoiceById {
        /// <summary>
        /// Body member for confirming; it reuses the by-id request, so only ids and the session id
        /// are sent.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public QueryInvoiceByIdRequest confirmInvoiceByIdRequest;
        public confirmInvoiceById() { }
        public confirmInvoiceById(QueryInvoiceByIdRequest confirmInvoiceByIdRequest) { this.confirmInvoiceByIdRequest = confirmInvoiceByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class confirmInvoiceByIdResponse {
        /// <summary>
        /// Holds the per-invoice error list that confirmInvoiceById returns.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public InvoiceChangeStatusResponse invoiceChangeStatusResponse;
        public confirmInvoiceByIdResponse() { }
        public confirmInvoiceByIdResponse(InvoiceChangeStatusResponse invoiceChangeStatusResponse) { this.invoiceChangeStatusResponse = invoiceChangeStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class declineInvoiceById {
        /// <summary>
        /// Body member for declining; same request type as revoke.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public InvoiceIdWithReasonListRequest declineInvoiceByIdRequest;
        public declineInvoiceById() { }
        public declineInvoiceById(InvoiceIdWithReasonListRequest declineInvoiceByIdRequest) { this.declineInvoiceByIdRequest = declineInvoiceByIdRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class declineInvoiceByIdResponse {
        /// <summary>
        /// Holds the per-invoice error list that declineInvoiceById returns.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public InvoiceChangeStatusResponse invoiceChangeStatusResponse;
        public declineInvoiceByIdResponse() { }
        public declineInvoiceByIdResponse(InvoiceChangeStatusResponse invoiceChangeStatusResponse) { this.invoiceChangeStatusResponse = invoiceChangeStatusResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class AbstractSessionAwareRequest : System.ComponentModel.INotifyPropertyChanged {
        /// <summary>
        /// Every request type in this file derives from this class, so each one carries the session
        /// id. Form Unqualified writes the element without the "esf" namespace, even though the
        /// type itself is in "esf".
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
        /// <summary>
        /// Raised only through RaisePropertyChanged. The auto-property above does not call it.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// The null-conditional invoke makes this a no-op when nothing is subscribed, so it is safe
        /// to call with no handlers.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class QueryInvoiceRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Criteria here is the "esf" subclass of the model Criteria, so it serializes under the
        /// service namespace.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Criteria criteria { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class QueryInvoiceByIdRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// An XmlElement on an array writes one idList element per id, with no wrapper. For
        /// example, ids 5 and 7 become two sibling idList elements, and an empty or null array
        /// writes none.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long[] idList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class QueryInvoiceUpdateRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// The enum is written by member name, for example INBOUND.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceDirection direction { get; set; }
        /// <summary>
        /// Has no Specified flag, so it is always written, including the default DateTime value
        /// when left unset. The response carries a lastEventDate of the same type that can be
        /// passed into the next request.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        /// <summary>
        /// Written only when lastInvoiceIdSpecified is true. For example, 42 with the flag false
        /// sends no element at all.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastInvoiceId { get; set; }
        /// <summary>
        /// XmlIgnore keeps the flag itself off the wire. XmlSerializer reads it only to decide
        /// whether lastInvoiceId is written.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool lastInvoiceIdSpecified { get; set; }
        /// <summary>
        /// Like lastInvoiceId, limit is sent only when limitSpecified is true. Otherwise the
        /// element is left out and the value here has no effect.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public int limit { get; set; }
        /// <summary>
        /// Must be set to true alongside limit for the limit to reach the service.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool limitSpecified { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceIdWithReasonListRequest : AbstractSessionAwareRequest {
        /// <summary>
        /// Sent once per request next to the per-invoice signatures in idWithReasonList.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
        /// <summary>
        /// Written as repeated idWithReasonList elements with no wrapper, one for each invoice
        /// being revoked or declined.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("idWithReasonList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceIdSignatureReason[] idWithReasonList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceIdSignatureReason {
        /// <summary>
        /// Identifies the invoice. The same id is what comes back as InvoiceErrorInfo.invoiceId
        /// when that invoice fails.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long id { get; set; }
        /// <summary>
        /// Free text sent with the status change. A null string is left out of the XML by
        /// XmlSerializer.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string reason { get; set; }
        /// <summary>
        /// Carried as a string, per invoice, separate from the request-level x509Certificate.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signature { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class QueryInvoiceResponse {
        /// <summary>
        /// XmlArray plus XmlArrayItem expects a wrapper invoiceInfoList element holding invoiceInfo
        /// children. This differs from idList, which is flat. IsNullable=false means null items are
        /// not written as nil elements.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("invoiceInfo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public InvoiceInfo[] invoiceInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class QueryInvoiceUpdateResponse {
        /// <summary>
        /// Same wrapped invoiceInfoList layout as QueryInvoiceResponse, so both responses
        /// deserialize their invoices the same way.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("invoiceInfo", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public InvoiceInfo[] invoiceInfoList { get; set; }
        /// <summary>
        /// Read from the reply as a plain bool. There is no Specified flag, so a missing element
        /// leaves it false.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public bool lastBlock { get; set; }
        /// <summary>
        /// Has the same name and type as the request's lastEventDate, so a block's end point can be
        /// copied into the next queryUpdates request.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastEventDate { get; set; }
        /// <summary>
        /// Pairs with lastEventDate; the request's lastInvoiceId is written only when
        /// lastInvoiceIdSpecified is set.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long lastInvoiceId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceChangeStatusResponse {
        /// <summary>
        /// Read as repeated, unwrapped errorList elements, one entry for each invoice the service
        /// reports.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("errorList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceErrorInfo[] errorList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceErrorInfo {
        /// <summary>
        /// Matches the id sent in the request, so a caller can tell which invoice failed.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long invoiceId { get; set; }
        /// <summary>
        /// Text of the error for that invoice, as returned by the service.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string text { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class InvoiceInfo {
        /// <summary>
        /// Numeric id; this is the value that QueryInvoiceByIdRequest.idList and
        /// InvoiceIdSignatureReason.id take.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public long invoiceId { get; set; }
        /// <summary>
        /// Kept as a string, apart from the numeric invoiceId.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string registrationNumber { get; set; }
        /// <summary>
        /// Parsed by member name into InvoiceStatus, so a status the enum lacks makes XmlSerializer
        /// throw while reading the reply.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public InvoiceStatus invoiceStatus { get; set; }
        /// <summary>
        /// Returned as plain text; null when the element is absent.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string cancelReason { get; set; }
        /// <summary>
        /// Parsed by XmlSerializer as an xs:dateTime value.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime inputDate { get; set; }
        /// <summary>
        /// Parsed like inputDate.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public DateTime lastUpdateDate { get; set; }
        /// <summary>
        /// Returned as a string.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string invoiceBody { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class Criteria : InvoiceKazakhstan.Models.Criteria {
    }

    /// <summary>
    /// XmlSerializer writes and reads these values by name, not by number. Reordering them does not
    /// change the wire format, but renaming one does.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public enum InvoiceStatus { CREATED, DELIVERED, CANCELED, REVOKED, DECLINED, DRAFT, FAILED }

    /// <summary>
    /// Both names are sent as-is in QueryInvoiceUpdateRequest.direction.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public enum InvoiceDirection { INBOUND, OUTBOUND }

    /// <summary>
    /// Like the other enums, its member names are its XML values.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public enum InvoiceType { ORDINARY_INVOICE, FIXED_INVOICE, ADDITIONAL_INVOICE }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// Fault detail for accessDeniedException. WCF exposes it as FaultException of
        /// AccessDeniedFault, whose Detail.message holds the text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class BusinessFault {
        /// <summary>
        /// Fault detail for businessException, read the same way through FaultException of
        /// BusinessFault.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class SessionClosedFault {
        /// <summary>
        /// Fault detail for sessionClosedException. A caller can catch FaultException of
        /// SessionClosedFault separately from the other two faults.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
