namespace InvoiceKazakhstan.VstoreBalanceWebService {
    using System;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum BalanceUpdatesDirection {
        
        /// <remarks/>
        INCOME,
        
        /// <remarks/>
        OUTCOME,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="namespace.vstore", ConfigurationName="VstoreBalanceWebService.VstoreBalanceWebService")]
    public interface VstoreBalanceWebService {
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AbstractSessionAwareRequest))]
        queryAllProductIdsResponse queryAllProductIds(queryAllProductIds request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryAllProductIdsResponse> queryAllProductIdsAsync(queryAllProductIds request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AbstractSessionAwareRequest))]
        queryReservedProductsResponse queryReservedProducts(queryReservedProducts request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryReservedProductsResponse> queryReservedProductsAsync(queryReservedProducts request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AbstractSessionAwareRequest))]
        queryCurrentStatusResponse queryCurrentStatus(queryCurrentStatus request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryCurrentStatusResponse> queryCurrentStatusAsync(queryCurrentStatus request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AbstractSessionAwareRequest))]
        queryProductIdsResponse queryProductIds(queryProductIds request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryProductIdsResponse> queryProductIdsAsync(queryProductIds request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(InvoiceKazakhstan.VstoreBalanceWebService.AbstractSessionAwareRequest))]
        queryUpdatesResponse queryUpdates(queryUpdates request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryUpdatesResponse> queryUpdatesAsync(queryUpdates request);
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eCustomsDutyType {
        
        /// <remarks/>
        CCT,
        
        /// <remarks/>
        WTO,
        
        /// <remarks/>
        EAEU,
        
        /// <remarks/>
        NOT_INSTALLED,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eOriginType {
        
        /// <remarks/>
        IMPORT,
        
        /// <remarks/>
        MANUFACTURE,
        
        /// <remarks/>
        UNKNOWN,
    }
}
