// Service contract and data types of the Session SOAP service (XML namespace "esf"),
// written from their use in the part, in the shape svcutil gives them.
namespace InvoiceKazakhstan.SessionService {
    using System;

    /// <summary>
    /// Calls go through a channel or client built on this contract. ConfigurationName is the name a
    /// client endpoint's contract setting in configuration must give for its binding and address to
    /// be found, so changing it breaks that lookup. Every operation here takes one message object
    /// and returns one, with no other parameters, and every operation has the same attributes.
    /// </summary>
    [System.ServiceModel.ServiceContractAttribute(Namespace="esf", ConfigurationName="SessionService.SessionService")]
    public interface SessionService {
        /// <summary>
        /// Action is empty, so requests carry an empty SOAP action and the service must tell
        /// operations apart by the body element alone. ReplyAction "*" accepts a reply with any
        /// action. The two fault contracts let a caller catch
        /// FaultException&lt;AccessDeniedFault&gt; or FaultException&lt;BusinessFault&gt; and read
        /// its message. SupportFaults makes the XmlSerializer, not the data contract serializer,
        /// read those fault details, which matches their XmlType attributes. Closing takes the
        /// sessionId that an earlier open returned.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        closeSessionResponse1 closeSession(closeSession request);
        /// <summary>
        /// Opening a session sends a tin, a project code and certificate text and gets back a
        /// sessionId. The operations that take a session id need that value, so this call or
        /// createSessionSigned has to come first.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        createSessionResponse1 createSession(createSession request);
        /// <summary>
        /// Asks for the state of a session by its id. The reply is a bare status string, not an
        /// enum, so no value the service sends can fail to deserialize here.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        currentSessionStatusResponse1 currentSessionStatus(currentSessionStatus request);
        /// <summary>
        /// The signed open sends signedData in place of the certificate. Its reply still carries a
        /// createSessionResponse body, so code that reads sessionId works the same for both kinds
        /// of open.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        createSessionSignedResponse createSessionSigned(createSessionSigned request);
        /// <summary>
        /// Returns the business profiles of the session's user. Each profile pairs a tin and a
        /// project code with a profile type.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        currentUserProfilesResponse1 currentUserProfiles(currentUserProfiles request);
        /// <summary>
        /// Returns the login, IIN and name parts of the user the given session belongs to.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        currentUserResponse1 currentUser(currentUser request);
        /// <summary>
        /// Both credential closes take a tin instead of a session id, here with signedData. Their
        /// replies carry the same closeSessionResponse body as closeSession.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        closeSessionBySignedCredentialsResponse closeSessionBySignedCredentials(closeSessionBySignedCredentials request);
        /// <summary>
        /// The same close, with certificate text in place of signedData.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        closeSessionByCredentialsResponse closeSessionByCredentials(closeSessionByCredentials request);
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSession {
        /// <summary>
        /// IsWrapped=false means the SOAP body holds this one member directly, with no element
        /// named after the operation around it. The member is written as an element named
        /// closeSessionRequest in namespace esf, so the field name is part of the wire format.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionRequest closeSessionRequest;
        /// <summary>
        /// The parameterless constructor is there for the runtime to create the message; callers
        /// use the one that takes the body.
        /// </summary>
        public closeSession() { }
        public closeSession(closeSessionRequest closeSessionRequest) { this.closeSessionRequest = closeSessionRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSessionResponse1 {
        /// <summary>
        /// The outer class is the message, and closeSessionResponse is the XML type of its body.
        /// Renaming this field changes the element name read from the reply.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionResponse closeSessionResponse;
        public closeSessionResponse1() { }
        public closeSessionResponse1(closeSessionResponse closeSessionResponse) { this.closeSessionResponse = closeSessionResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createSession {
        /// <summary>
        /// The request element is named createSessionRequest, after this field, and carries the
        /// tin, project code and certificate.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public createSessionRequest createSessionRequest;
        public createSession() { }
        public createSession(createSessionRequest createSessionRequest) { this.createSessionRequest = createSessionRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createSessionResponse1 {
        /// <summary>
        /// A caller reaches the new id as reply.createSessionResponse.sessionId.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public createSessionResponse createSessionResponse;
        public createSessionResponse1() { }
        public createSessionResponse1(createSessionResponse createSessionResponse) { this.createSessionResponse = createSessionResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentSessionStatus {
        /// <summary>
        /// The body element currentSessionStatusRequest wraps only the session id.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentSessionStatusRequest currentSessionStatusRequest;
        public currentSessionStatus() { }
        public currentSessionStatus(currentSessionStatusRequest currentSessionStatusRequest) { this.currentSessionStatusRequest = currentSessionStatusRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentSessionStatusResponse1 {
        /// <summary>
        /// The status text is read from reply.currentSessionStatusResponse.status.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentSessionStatusResponse currentSessionStatusResponse;
        public currentSessionStatusResponse1() { }
        public currentSessionStatusResponse1(currentSessionStatusResponse currentSessionStatusResponse) { this.currentSessionStatusResponse = currentSessionStatusResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createSessionSigned {
        /// <summary>
        /// The signed open has its own request element, createSessionSignedRequest.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public createSessionSignedRequest createSessionSignedRequest;
        public createSessionSigned() { }
        public createSessionSigned(createSessionSignedRequest createSessionSignedRequest) { this.createSessionSignedRequest = createSessionSignedRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class createSessionSignedResponse {
        /// <summary>
        /// This field has the same name and type as the body of createSession's reply, so a signed
        /// open is answered with an element called createSessionResponse too.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public createSessionResponse createSessionResponse;
        public createSessionSignedResponse() { }
        public createSessionSignedResponse(createSessionResponse createSessionResponse) { this.createSessionResponse = createSessionResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentUserProfiles {
        /// <summary>
        /// The body element currentUserProfilesRequest wraps only the session id.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentUserProfilesRequest currentUserProfilesRequest;
        public currentUserProfiles() { }
        public currentUserProfiles(currentUserProfilesRequest currentUserProfilesRequest) { this.currentUserProfilesRequest = currentUserProfilesRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentUserProfilesResponse1 {
        /// <summary>
        /// The profile array is read from reply.currentUserProfilesResponse.profileInfoList.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentUserProfilesResponse currentUserProfilesResponse;
        public currentUserProfilesResponse1() { }
        public currentUserProfilesResponse1(currentUserProfilesResponse currentUserProfilesResponse) { this.currentUserProfilesResponse = currentUserProfilesResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentUser {
        /// <summary>
        /// The body element currentUserRequest wraps only the session id.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentUserRequest currentUserRequest;
        public currentUser() { }
        public currentUser(currentUserRequest currentUserRequest) { this.currentUserRequest = currentUserRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class currentUserResponse1 {
        /// <summary>
        /// The user's data is read from reply.currentUserResponse.user.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public currentUserResponse currentUserResponse;
        public currentUserResponse1() { }
        public currentUserResponse1(currentUserResponse currentUserResponse) { this.currentUserResponse = currentUserResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSessionBySignedCredentials {
        /// <summary>
        /// The request element carries the tin and signedData instead of a session id.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionBySignedCredentialsRequest closeSessionBySignedCredentialsRequest;
        public closeSessionBySignedCredentials() { }
        public closeSessionBySignedCredentials(closeSessionBySignedCredentialsRequest closeSessionBySignedCredentialsRequest) { this.closeSessionBySignedCredentialsRequest = closeSessionBySignedCredentialsRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSessionBySignedCredentialsResponse {
        /// <summary>
        /// Typed as closeSessionResponse, like the reply to closeSession, so all three closes give
        /// back the same status shape.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionResponse closeSessionResponse;
        public closeSessionBySignedCredentialsResponse() { }
        public closeSessionBySignedCredentialsResponse(closeSessionResponse closeSessionResponse) { this.closeSessionResponse = closeSessionResponse; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSessionByCredentials {
        /// <summary>
        /// The request element carries the tin and certificate text instead of a session id.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionByCredentialsRequest closeSessionByCredentialsRequest;
        public closeSessionByCredentials() { }
        public closeSessionByCredentials(closeSessionByCredentialsRequest closeSessionByCredentialsRequest) { this.closeSessionByCredentialsRequest = closeSessionByCredentialsRequest; }
    }

    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class closeSessionByCredentialsResponse {
        /// <summary>
        /// Also carries closeSessionResponse, read the same way as the other closes.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="esf", Order=0)]
        public closeSessionResponse closeSessionResponse;
        public closeSessionByCredentialsResponse() { }
        public closeSessionByCredentialsResponse(closeSessionResponse closeSessionResponse) { this.closeSessionResponse = closeSessionResponse; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class createSessionRequest {
        /// <summary>
        /// Form Unqualified means this type's element sits in esf while its children tin,
        /// projectCode and x509Certificate carry no namespace. The XmlSerializer writes them in
        /// declaration order, so moving a property changes the element order sent. A null property
        /// is left out of the XML.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string projectCode { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class createSessionSignedRequest {
        /// <summary>
        /// Same layout as createSessionRequest, with signedData as the third child in place of
        /// x509Certificate.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string projectCode { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signedData { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class createSessionResponse {
        /// <summary>
        /// The one value an open returns. It stays null if the reply has no sessionId element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class closeSessionRequest {
        /// <summary>
        /// Takes the sessionId that an open returned.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class closeSessionByCredentialsRequest {
        /// <summary>
        /// Identifies the session by tin and certificate text, with no session id.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string x509Certificate { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class closeSessionBySignedCredentialsRequest {
        /// <summary>
        /// Identifies the session by tin and signedData, with no session id.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string signedData { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class closeSessionResponse {
        /// <summary>
        /// The outcome of a close, as plain text; the code sets no list of expected values.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string status { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentSessionStatusRequest {
        /// <summary>
        /// The session id whose state is asked for.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentSessionStatusResponse {
        /// <summary>
        /// Plain text, so any status the service sends is kept as it is.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string status { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentUserProfilesRequest {
        /// <summary>
        /// The session id whose profiles are listed.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentUserProfilesResponse {
        /// <summary>
        /// Naming the element on an array property flattens it: each profile appears as its own
        /// profileInfoList element directly inside the response, with no element around the list,
        /// and each is read as one profileInfo.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("profileInfoList", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public profileInfo[] profileInfoList { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class profileInfo {
        /// <summary>
        /// The tin the profile belongs to.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string tin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string name { get; set; }
        /// <summary>
        /// The project code, the same kind of value that createSessionRequest sends.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string projectCode { get; set; }
        /// <summary>
        /// The text of this element is matched against the member names of businessProfileType. A
        /// value that is not among them makes the XmlSerializer throw while reading the whole
        /// reply.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public businessProfileType type { get; set; }
    }

    /// <summary>
    /// Members are written and read by their exact names, so renaming one or changing its case
    /// changes the text expected on the wire. Their numeric values never appear in the XML.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public enum businessProfileType { ADMIN_ENTERPRISE, USER, ENTREPRENEUR, ENTREPRENEUR_USER, INDIVIDUAL, PROJECT_ADMIN, PROJECT_USER }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentUserRequest {
        /// <summary>
        /// The session id whose user is asked for.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string sessionId { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class currentUserResponse {
        /// <summary>
        /// The single user record of the session.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public userInfo user { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class userInfo {
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string login { get; set; }
        /// <summary>
        /// The user's IIN, a separate element from login.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string iin { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string lastName { get; set; }
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string firstName { get; set; }
        /// <summary>
        /// The name parts come as three separate elements and are not joined here.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string middleName { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class AccessDeniedFault {
        /// <summary>
        /// The text of the access-denied fault detail, read when a call fails with the fault named
        /// accessDeniedException.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    public partial class BusinessFault {
        /// <summary>
        /// The text of the business fault detail, read when a call fails with the fault named
        /// businessException.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string message { get; set; }
    }
}
