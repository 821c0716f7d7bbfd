namespace InvoiceKazakhstan.UFormWebService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class UFormWebServiceClient : System.ServiceModel.ClientBase<UFormWebService>, UFormWebService {
        
        public UFormWebServiceClient() {
        }
        
        public UFormWebServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public UFormWebServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public UFormWebServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public UFormWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryUFormStatusByIdResponse UFormWebService.queryUFormStatusById(queryUFormStatusById request) {
            return base.Channel.queryUFormStatusById(request);
        }
        
        public UFormStatusResponse queryUFormStatusById(UFormByIdRequest queryUFormStatusByIdRequest) {
            queryUFormStatusById inValue = new queryUFormStatusById();
            inValue.queryUFormStatusByIdRequest = queryUFormStatusByIdRequest;
            queryUFormStatusByIdResponse retVal = ((UFormWebService)(this)).queryUFormStatusById(inValue);
            return retVal.queryUFormStatusByIdResponse1;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryUFormStatusByIdResponse> UFormWebService.queryUFormStatusByIdAsync(queryUFormStatusById request) {
            return base.Channel.queryUFormStatusByIdAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryUFormStatusByIdResponse> queryUFormStatusByIdAsync(UFormByIdRequest queryUFormStatusByIdRequest) {
            queryUFormStatusById inValue = new queryUFormStatusById();
            inValue.queryUFormStatusByIdRequest = queryUFormStatusByIdRequest;
            return ((UFormWebService)(this)).queryUFormStatusByIdAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        cancelUFormByIdResponse UFormWebService.cancelUFormById(cancelUFormById request) {
            return base.Channel.cancelUFormById(request);
        }
        
        public UFormChangeStatusResponse cancelUFormById(UFormByIdWithReasonRequest cancelUFormByIdRequest) {
            cancelUFormById inValue = new cancelUFormById();
            inValue.cancelUFormByIdRequest = cancelUFormByIdRequest;
            cancelUFormByIdResponse retVal = ((UFormWebService)(this)).cancelUFormById(inValue);
            return retVal.cancelUFormByIdResponse1;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<cancelUFormByIdResponse> UFormWebService.cancelUFormByIdAsync(cancelUFormById request) {
            return base.Channel.cancelUFormByIdAsync(request);
        }
        
        public System.Threading.Tasks.Task<cancelUFormByIdResponse> cancelUFormByIdAsync(UFormByIdWithReasonRequest cancelUFormByIdRequest) {
            cancelUFormById inValue = new cancelUFormById();
            inValue.cancelUFormByIdRequest = cancelUFormByIdRequest;
            return ((UFormWebService)(this)).cancelUFormByIdAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryUFormByIdResponse UFormWebService.queryUFormById(queryUFormById request) {
            return base.Channel.queryUFormById(request);
        }
        
        public QueryUFormResponse queryUFormById(UFormByIdRequest queryUFormByIdRequest) {
            queryUFormById inValue = new queryUFormById();
            inValue.queryUFormByIdRequest = queryUFormByIdRequest;
            queryUFormByIdResponse retVal = ((UFormWebService)(this)).queryUFormById(inValue);
            return retVal.queryUFormByIdResponse1;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryUFormByIdResponse> UFormWebService.queryUFormByIdAsync(queryUFormById request) {
            return base.Channel.queryUFormByIdAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryUFormByIdResponse> queryUFormByIdAsync(UFormByIdRequest queryUFormByIdRequest) {
            queryUFormById inValue = new queryUFormById();
            inValue.queryUFormByIdRequest = queryUFormByIdRequest;
            return ((UFormWebService)(this)).queryUFormByIdAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryUFormErrorByIdResponse UFormWebService.queryUFormErrorById(queryUFormErrorById request) {
            return base.Channel.queryUFormErrorById(request);
        }
        
        public UFormErrorByIdResponse queryUFormErrorById(UFormErrorByIdRequest uFormErrorByIdRequest) {
            queryUFormErrorById inValue = new queryUFormErrorById();
            inValue.uFormErrorByIdRequest = uFormErrorByIdRequest;
            queryUFormErrorByIdResponse retVal = ((UFormWebService)(this)).queryUFormErrorById(inValue);
            return retVal.uFormErrorByIdResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryUFormErrorByIdResponse> UFormWebService.queryUFormErrorByIdAsync(queryUFormErrorById request) {
            return base.Channel.queryUFormErrorByIdAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryUFormErrorByIdResponse> queryUFormErrorByIdAsync(UFormErrorByIdRequest uFormErrorByIdRequest) {
            queryUFormErrorById inValue = new queryUFormErrorById();
            inValue.uFormErrorByIdRequest = uFormErrorByIdRequest;
            return ((UFormWebService)(this)).queryUFormErrorByIdAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        uploadUFormResponse1 UFormWebService.uploadUForm(uploadUForm request) {
            return base.Channel.uploadUForm(request);
        }
        
        public UploadUFormResponse uploadUForm(UploadUFormRequest uploadUFormRequest) {
            uploadUForm inValue = new uploadUForm();
            inValue.uploadUFormRequest = uploadUFormRequest;
            uploadUFormResponse1 retVal = ((UFormWebService)(this)).uploadUForm(inValue);
            return retVal.uploadUFormResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<uploadUFormResponse1> UFormWebService.uploadUFormAsync(uploadUForm request) {
            return base.Channel.uploadUFormAsync(request);
        }
        
        public System.Threading.Tasks.Task<uploadUFormResponse1> uploadUFormAsync(UploadUFormRequest uploadUFormRequest) {
            uploadUForm inValue = new uploadUForm();
            inValue.uploadUFormRequest = uploadUFormRequest;
            return ((UFormWebService)(this)).uploadUFormAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryUpdatesResponse UFormWebService.queryUpdates(queryUpdates request) {
            return base.Channel.queryUpdates(request);
        }
        
        public UFormQueryUpdatesResponse queryUpdates(UFormQueryUpdatesRequest queryUpdatesRequest) {
            queryUpdates inValue = new queryUpdates();
            inValue.queryUpdatesRequest = queryUpdatesRequest;
            queryUpdatesResponse retVal = ((UFormWebService)(this)).queryUpdates(inValue);
            return retVal.uFormQueryUpdatesResponse;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<queryUpdatesResponse> UFormWebService.queryUpdatesAsync(queryUpdates request) {
            return base.Channel.queryUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<queryUpdatesResponse> queryUpdatesAsync(UFormQueryUpdatesRequest queryUpdatesRequest) {
            queryUpdates inValue = new queryUpdates();
            inValue.queryUpdatesRequest = queryUpdatesRequest;
            return ((UFormWebService)(this)).queryUpdatesAsync(inValue);
        }
    }
}
