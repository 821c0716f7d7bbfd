namespace InvoiceKazakhstan.DictWebService {
    using System.Xml.Serialization;
    using System;
    using System.Diagnostics;
    using System.ServiceModel;
    using System.Threading.Tasks;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eGsvsOperation {
        
        ADD,
        
        UPDATE,
        
        DELETE,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eGsvsCategory {
        
        MEDICINE,
        
        GOLD,
        
        ALCOHOL,
        
        TOBACCO,
        
        OIL,
        
        BUILDING_MATERIALS,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eGsvsType {
        
        KPVED,
        
        TNVED,
        
        GTIN,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="namespace.vstore")]
    public enum eKpvedType {
        
        PRODUCT,
        
        SERVICE,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="namespace.vstore", ConfigurationName="DictWebService.DictWebService")]
    public interface DictWebService {
        
        // CODEGEN: Контракт генерации сообщений с именем queryMeasureUnitUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownType(typeof(AbstractSessionAwareRequest))]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        queryMeasureUnitUpdatesResponse queryMeasureUnitUpdates(queryMeasureUnitUpdates request);
        
        // CODEGEN: Контракт генерации сообщений с именем queryMeasureUnitUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryMeasureUnitUpdatesResponse> queryMeasureUnitUpdatesAsync(queryMeasureUnitUpdates request);
        
        // CODEGEN: Контракт генерации сообщений с именем queryGsvsUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownType(typeof(AbstractSessionAwareRequest))]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        queryGsvsUpdatesResponse queryGsvsUpdates(queryGsvsUpdates request);
        
        // CODEGEN: Контракт генерации сообщений с именем queryGsvsUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<queryGsvsUpdatesResponse> queryGsvsUpdatesAsync(queryGsvsUpdates request);
        
        // CODEGEN: Контракт генерации сообщений с именем querySezUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownType(typeof(AbstractSessionAwareRequest))]
        [System.ServiceModel.FaultContractAttribute(typeof(SessionClosedFault), Action="", Name="sessionClosedException")]
        querySezUpdatesResponse querySezUpdates(querySezUpdates request);
        
        // CODEGEN: Контракт генерации сообщений с именем querySezUpdates не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<querySezUpdatesResponse> querySezUpdatesAsync(querySezUpdates request);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class DictWebServiceClient : System.ServiceModel.ClientBase<DictWebService>, DictWebService {
        
        public DictWebServiceClient() {
        }
        
        public DictWebServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public DictWebServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public DictWebServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public DictWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryMeasureUnitUpdatesResponse DictWebService.queryMeasureUnitUpdates(queryMeasureUnitUpdates request) {
            return base.Channel.queryMeasureUnitUpdates(request);
        }
        
        public MeasureUnitUpdatesResponse queryMeasureUnitUpdates(MeasureUnitUpdatesRequest queryMeasureUnitUpdatesRequest) {
            queryMeasureUnitUpdates inValue = new queryMeasureUnitUpdates();
            inValue.queryMeasureUnitUpdatesRequest = queryMeasureUnitUpdatesRequest;
            queryMeasureUnitUpdatesResponse retVal = ((DictWebService)(this)).queryMeasureUnitUpdates(inValue);
            return retVal.measureUtitUpdatesResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryMeasureUnitUpdatesResponse> DictWebService.queryMeasureUnitUpdatesAsync(queryMeasureUnitUpdates request) {
            return base.Channel.queryMeasureUnitUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryMeasureUnitUpdatesResponse> queryMeasureUnitUpdatesAsync(MeasureUnitUpdatesRequest queryMeasureUnitUpdatesRequest) {
            queryMeasureUnitUpdates inValue = new queryMeasureUnitUpdates();
            inValue.queryMeasureUnitUpdatesRequest = queryMeasureUnitUpdatesRequest;
            return ((DictWebService)(this)).queryMeasureUnitUpdatesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryGsvsUpdatesResponse DictWebService.queryGsvsUpdates(queryGsvsUpdates request) {
            return base.Channel.queryGsvsUpdates(request);
        }
        
        public GsvsUpdatesResponse queryGsvsUpdates(GsvsUpdatesRequest queryGsvsUpdatesRequest) {
            queryGsvsUpdates inValue = new queryGsvsUpdates();
            inValue.queryGsvsUpdatesRequest = queryGsvsUpdatesRequest;
            queryGsvsUpdatesResponse retVal = ((DictWebService)(this)).queryGsvsUpdates(inValue);
            return retVal.gsvsUpdatesResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryGsvsUpdatesResponse> DictWebService.queryGsvsUpdatesAsync(queryGsvsUpdates request) {
            return base.Channel.queryGsvsUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryGsvsUpdatesResponse> queryGsvsUpdatesAsync(GsvsUpdatesRequest queryGsvsUpdatesRequest) {
            queryGsvsUpdates inValue = new queryGsvsUpdates();
            inValue.queryGsvsUpdatesRequest = queryGsvsUpdatesRequest;
            return ((DictWebService)(this)).queryGsvsUpdatesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        querySezUpdatesResponse DictWebService.querySezUpdates(querySezUpdates request) {
            return base.Channel.querySezUpdates(request);
        }
        
        public SezUpdatesResponse querySezUpdates(SezUpdatesRequest querySezUpdatesRequest) {
            querySezUpdates inValue = new querySezUpdates();
            inValue.querySezUpdatesRequest = querySezUpdatesRequest;
            querySezUpdatesResponse retVal = ((DictWebService)(this)).querySezUpdates(inValue);
            return retVal.sezUpdatesResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<querySezUpdatesResponse> DictWebService.querySezUpdatesAsync(querySezUpdates request) {
            return base.Channel.querySezUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<querySezUpdatesResponse> querySezUpdatesAsync(SezUpdatesRequest querySezUpdatesRequest) {
            querySezUpdates inValue = new querySezUpdates();
            inValue.querySezUpdatesRequest = querySezUpdatesRequest;
            return ((DictWebService)(this)).querySezUpdatesAsync(inValue);
        }
    }
}
