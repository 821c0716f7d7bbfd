namespace InvoiceKazakhstan.AuthService {
    using System.Xml.Serialization;
    using System;
    using System.ServiceModel;
    using System.Threading.Tasks;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="esf", ConfigurationName="AuthService.AuthService")]
    public interface AuthService {
        
        // CODEGEN: Контракт генерации сообщений с именем createAuthTicket не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.FaultContractAttribute(typeof(AccessDeniedFault), Action="", Name="accessDeniedException")]
        [System.ServiceModel.FaultContractAttribute(typeof(BusinessFault), Action="", Name="businessException")]
        createAuthTicketResponse1 createAuthTicket(createAuthTicket request);
        
        // CODEGEN: Контракт генерации сообщений с именем createAuthTicket не является RPC-контрактом.
        [System.ServiceModel.OperationContractAttribute(Action="", ReplyAction="*")]
        System.Threading.Tasks.Task<createAuthTicketResponse1> createAuthTicketAsync(createAuthTicket request);
    }
}
