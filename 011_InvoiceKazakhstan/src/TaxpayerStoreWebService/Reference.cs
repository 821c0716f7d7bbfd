namespace InvoiceKazakhstan.TaxpayerStoreWebService {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum DictRegistrationType {
        
        /// <remarks/>
        REGISTRATION,
        
        /// <remarks/>
        EDIT,
        
        /// <remarks/>
        DELETE,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum DocumentParticipantType {
        
        /// <remarks/>
        BUSINESS,
        
        /// <remarks/>
        INDIVIDUAL,
        
        /// <remarks/>
        LAWYER,
        
        /// <remarks/>
        BAILIFF,
        
        /// <remarks/>
        MEDIATOR,
        
        /// <remarks/>
        NOTARY,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum TaxpayerStoreStatus {
        
        /// <remarks/>
        VALID,
        
        /// <remarks/>
        INVALID,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="namespace.vstore", ConfigurationName="TaxpayerStoreWebService.TaxpayerStoreWebService")]
    public interface TaxpayerStoreWebService {
        
        // CODEGEN: Generating message contract since the operation list is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(AbstractSessionAwareRequest))]
        InvoiceKazakhstan.TaxpayerStoreWebService.listResponse list(InvoiceKazakhstan.TaxpayerStoreWebService.list request);
        
        // CODEGEN: Generating message contract since the operation list is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<InvoiceKazakhstan.TaxpayerStoreWebService.listResponse> listAsync(InvoiceKazakhstan.TaxpayerStoreWebService.list request);
        
        // CODEGEN: Generating message contract since the operation getTaxpayerStoreByTin is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(AbstractSessionAwareRequest))]
        InvoiceKazakhstan.TaxpayerStoreWebService.getTaxpayerStoreByTinResponse getTaxpayerStoreByTin(InvoiceKazakhstan.TaxpayerStoreWebService.getTaxpayerStoreByTin request);
        
        // CODEGEN: Generating message contract since the operation getTaxpayerStoreByTin is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<InvoiceKazakhstan.TaxpayerStoreWebService.getTaxpayerStoreByTinResponse> getTaxpayerStoreByTinAsync(InvoiceKazakhstan.TaxpayerStoreWebService.getTaxpayerStoreByTin request);
        
        // CODEGEN: Generating message contract since the operation create is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(AbstractSessionAwareRequest))]
        InvoiceKazakhstan.TaxpayerStoreWebService.createResponse create(InvoiceKazakhstan.TaxpayerStoreWebService.create request);
        
        // CODEGEN: Generating message contract since the operation create is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<InvoiceKazakhstan.TaxpayerStoreWebService.createResponse> createAsync(InvoiceKazakhstan.TaxpayerStoreWebService.create request);
        
        // CODEGEN: Generating message contract since the operation changeStatus is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.BusinessFault), Action="", Name="businessException")]
        [System.ServiceModel.FaultContractAttribute(typeof(InvoiceKazakhstan.TaxpayerStoreWebService.SessionClosedFault), Action="", Name="sessionClosedException")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(AbstractSessionAwareRequest))]
        InvoiceKazakhstan.TaxpayerStoreWebService.changeStatusResponse changeStatus(InvoiceKazakhstan.TaxpayerStoreWebService.changeStatus request);
        
        // CODEGEN: Generating message contract since the operation changeStatus is not marked RPC
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<InvoiceKazakhstan.TaxpayerStoreWebService.changeStatusResponse> changeStatusAsync(InvoiceKazakhstan.TaxpayerStoreWebService.changeStatus request);
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eStoreType {
        
        /// <remarks/>
        POINT_OF_SALE,
        
        /// <remarks/>
        STORE_HOUSE,
        
        /// <remarks/>
        MOBILE_STORE,
        
        /// <remarks/>
        ARCHIVE_STORE,
    }
}
