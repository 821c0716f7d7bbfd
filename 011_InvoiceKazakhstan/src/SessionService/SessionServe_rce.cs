namespace InvoiceKazakhstan.SessionService {
    using System.Diagnostics;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SessionServiceClient : System.ServiceModel.ClientBase<InvoiceKazakhstan.SessionService.SessionService>, InvoiceKazakhstan.SessionService.SessionService {
        
        public SessionServiceClient() {
        }
        
        public SessionServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public SessionServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SessionServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SessionServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: closeSession
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.closeSessionResponse1 InvoiceKazakhstan.SessionService.SessionService.closeSession(InvoiceKazakhstan.SessionService.closeSession request) {
            return base.Channel.closeSession(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.closeSessionResponse closeSession(InvoiceKazakhstan.SessionService.closeSessionRequest closeSessionRequest) {
            InvoiceKazakhstan.SessionService.closeSession inValue = new InvoiceKazakhstan.SessionService.closeSession();
            inValue.closeSessionRequest = closeSessionRequest;
            InvoiceKazakhstan.SessionService.closeSessionResponse1 retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).closeSession(inValue);
            return retVal.closeSessionResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: createSession
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.createSessionResponse1 InvoiceKazakhstan.SessionService.SessionService.createSession(InvoiceKazakhstan.SessionService.createSession request) {
            return base.Channel.createSession(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.createSessionResponse createSession(InvoiceKazakhstan.SessionService.createSessionRequest createSessionRequest) {
            InvoiceKazakhstan.SessionService.createSession inValue = new InvoiceKazakhstan.SessionService.createSession();
            inValue.createSessionRequest = createSessionRequest;
            InvoiceKazakhstan.SessionService.createSessionResponse1 retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).createSession(inValue);
            return retVal.createSessionResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: currentSessionStatus
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.currentSessionStatusResponse1 InvoiceKazakhstan.SessionService.SessionService.currentSessionStatus(InvoiceKazakhstan.SessionService.currentSessionStatus request) {
            return base.Channel.currentSessionStatus(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.currentSessionStatusResponse currentSessionStatus(InvoiceKazakhstan.SessionService.currentSessionStatusRequest currentSessionStatusRequest) {
            InvoiceKazakhstan.SessionService.currentSessionStatus inValue = new InvoiceKazakhstan.SessionService.currentSessionStatus();
            inValue.currentSessionStatusRequest = currentSessionStatusRequest;
            InvoiceKazakhstan.SessionService.currentSessionStatusResponse1 retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).currentSessionStatus(inValue);
            return retVal.currentSessionStatusResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: createSessionSigned
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.createSessionSignedResponse InvoiceKazakhstan.SessionService.SessionService.createSessionSigned(InvoiceKazakhstan.SessionService.createSessionSigned request) {
            return base.Channel.createSessionSigned(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.createSessionResponse createSessionSigned(InvoiceKazakhstan.SessionService.createSessionSignedRequest createSessionSignedRequest) {
            InvoiceKazakhstan.SessionService.createSessionSigned inValue = new InvoiceKazakhstan.SessionService.createSessionSigned();
            inValue.createSessionSignedRequest = createSessionSignedRequest;
            InvoiceKazakhstan.SessionService.createSessionSignedResponse retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).createSessionSigned(inValue);
            return retVal.createSessionResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: currentUserProfiles
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.currentUserProfilesResponse1 InvoiceKazakhstan.SessionService.SessionService.currentUserProfiles(InvoiceKazakhstan.SessionService.currentUserProfiles request) {
            return base.Channel.currentUserProfiles(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.currentUserProfilesResponse currentUserProfiles(InvoiceKazakhstan.SessionService.currentUserProfilesRequest currentUserProfilesRequest) {
            InvoiceKazakhstan.SessionService.currentUserProfiles inValue = new InvoiceKazakhstan.SessionService.currentUserProfiles();
            inValue.currentUserProfilesRequest = currentUserProfilesRequest;
            InvoiceKazakhstan.SessionService.currentUserProfilesResponse1 retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).currentUserProfiles(inValue);
            return retVal.currentUserProfilesResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: currentUser
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.currentUserResponse1 InvoiceKazakhstan.SessionService.SessionService.currentUser(InvoiceKazakhstan.SessionService.currentUser request) {
            return base.Channel.currentUser(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.currentUserResponse currentUser(InvoiceKazakhstan.SessionService.currentUserRequest currentUserRequest) {
            InvoiceKazakhstan.SessionService.currentUser inValue = new InvoiceKazakhstan.SessionService.currentUser();
            inValue.currentUserRequest = currentUserRequest;
            InvoiceKazakhstan.SessionService.currentUserResponse1 retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).currentUser(inValue);
            return retVal.currentUserResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: closeSessionBySignedCredentials
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.closeSessionBySignedCredentialsResponse InvoiceKazakhstan.SessionService.SessionService.closeSessionBySignedCredentials(InvoiceKazakhstan.SessionService.closeSessionBySignedCredentials request) {
            return base.Channel.closeSessionBySignedCredentials(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.closeSessionResponse closeSessionBySignedCredentials(InvoiceKazakhstan.SessionService.closeSessionBySignedCredentialsRequest closeSessionBySignedCredentialsRequest) {
            InvoiceKazakhstan.SessionService.closeSessionBySignedCredentials inValue = new InvoiceKazakhstan.SessionService.closeSessionBySignedCredentials();
            inValue.closeSessionBySignedCredentialsRequest = closeSessionBySignedCredentialsRequest;
            InvoiceKazakhstan.SessionService.closeSessionBySignedCredentialsResponse retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).closeSessionBySignedCredentials(inValue);
            return retVal.closeSessionResponse;
        }
        
        /// <summary>
        /// Реализуйте этот метод в дочернем классе для вызова служебной операции, определенной в WSDL: closeSessionByCredentials
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        InvoiceKazakhstan.SessionService.closeSessionByCredentialsResponse InvoiceKazakhstan.SessionService.SessionService.closeSessionByCredentials(InvoiceKazakhstan.SessionService.closeSessionByCredentials request) {
            return base.Channel.closeSessionByCredentials(request);
        }
        
        /// <remarks/>
        public InvoiceKazakhstan.SessionService.closeSessionResponse closeSessionByCredentials(InvoiceKazakhstan.SessionService.closeSessionByCredentialsRequest closeSessionByCredentialsRequest) {
            InvoiceKazakhstan.SessionService.closeSessionByCredentials inValue = new InvoiceKazakhstan.SessionService.closeSessionByCredentials();
            inValue.closeSessionByCredentialsRequest = closeSessionByCredentialsRequest;
            InvoiceKazakhstan.SessionService.closeSessionByCredentialsResponse retVal = ((InvoiceKazakhstan.SessionService.SessionService)(this)).closeSessionByCredentials(inValue);
            return retVal.closeSessionResponse;
        }
    }
}
namespace InvoiceKazakhstan.InvoiceService {
    
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class QueryInvoiceHistoryByIdRequest : AbstractSessionAwareRequest {
        
        private long[] idListField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, Order=0)]
        [System.Xml.Serialization.XmlArrayItemAttribute("id", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public long[] idList {
            get {
                return this.idListField;
            }
            set {
                this.idListField = value;
                this.RaisePropertyChanged("idList");
            }
        }
    }
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="esf")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class InvoiceErrorByIdRequest : AbstractSessionAwareRequest {
        
        private long[] idListField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, Order=0)]
        [System.Xml.Serialization.XmlArrayItemAttribute("id", Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public long[] idList {
            get {
                return this.idListField;
            }
            set {
                this.idListField = value;
                this.RaisePropertyChanged("idList");
            }
        }
    }
}
