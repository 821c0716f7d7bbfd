using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.ServiceModel;

namespace InvoiceKazakhstan.SignatureService
{
    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class LocalServiceClient : ClientBase<LocalService>, LocalService
    {
        public LocalServiceClient()
        {
        }

        public LocalServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName)
        {
        }

        public LocalServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }

        public LocalServiceClient(string endpointConfigurationName, EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }

        public LocalServiceClient(System.ServiceModel.Channels.Binding binding, EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        signIdWithReasonListResponse LocalService.signIdWithReasonList(signIdWithReasonList request)
        {
            return base.Channel.signIdWithReasonList(request);
        }

        public ListSignatureResponse signIdWithReasonList(ListWithReasonSignatureRequest idWithReasonListRequest)
        {
            signIdWithReasonList inValue = new signIdWithReasonList();
            inValue.idWithReasonListRequest = idWithReasonListRequest;
            signIdWithReasonListResponse retVal = ((LocalService)(this)).signIdWithReasonList(inValue);
            return retVal.listSignatureResponse;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        generateDocumentSignatureResponse LocalService.generateDocumentSignature(generateDocumentSignature request)
        {
            return base.Channel.generateDocumentSignature(request);
        }

        public DocumentSignatureResponse generateDocumentSignature(DocumentSignatureRequest documentSignatureRequest)
        {
            generateDocumentSignature inValue = new generateDocumentSignature();
            inValue.documentSignatureRequest = documentSignatureRequest;
            generateDocumentSignatureResponse retVal = ((LocalService)(this)).generateDocumentSignature(inValue);
            return retVal.documentSignatureResponse;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        signIdListResponse LocalService.signIdList(signIdList request)
        {
            return base.Channel.signIdList(request);
        }

        public ListSignatureResponse signIdList(ListSignatureRequest idListRequest)
        {
            signIdList inValue = new signIdList();
            inValue.idListRequest = idListRequest;
            signIdListResponse retVal = ((LocalService)(this)).signIdList(inValue);
            return retVal.listSignatureResponse;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        generateSignatureResponse LocalService.generateSignature(generateSignature request)
        {
            return base.Channel.generateSignature(request);
        }

        public SignatureResponse generateSignature(SignatureRequest signatureRequest)
        {
            generateSignature inValue = new generateSignature();
            inValue.signatureRequest = signatureRequest;
            generateSignatureResponse retVal = ((LocalService)(this)).generateSignature(inValue);
            return retVal.signatureResponse;
        }
    }
}
