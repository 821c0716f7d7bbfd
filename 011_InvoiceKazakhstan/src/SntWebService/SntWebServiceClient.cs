namespace InvoiceKazakhstan.SntWebService {
    using System.ServiceModel;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SntWebServiceClient : System.ServiceModel.ClientBase<SntWebService>, SntWebService {

        public SntWebServiceClient() {
        }

        public SntWebServiceClient(string endpointConfigurationName) :
                base(endpointConfigurationName) {
        }

        public SntWebServiceClient(string endpointConfigurationName, string remoteAddress) :
                base(endpointConfigurationName, remoteAddress) {
        }

        public SntWebServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) :
                base(endpointConfigurationName, remoteAddress) {
        }

        public SntWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) :
                base(binding, remoteAddress) {
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        querySntErrorByIdResponse SntWebService.querySntErrorById(querySntErrorById request) {
            return base.Channel.querySntErrorById(request);
        }

        public SntErrorResponse querySntErrorById(SntQueryByIdRequest sntQueryErrorByIdRequest) {
            querySntErrorById inValue = new querySntErrorById();
            inValue.sntQueryErrorByIdRequest = sntQueryErrorByIdRequest;
            querySntErrorByIdResponse retVal = ((SntWebService)(this)).querySntErrorById(inValue);
            return retVal.sntQueryErrorByIdResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        uploadSntResponse1 SntWebService.uploadSnt(uploadSnt request) {
            return base.Channel.uploadSnt(request);
        }

        public UploadSntResponse uploadSnt(UploadSntRequest sntUploadRequest) {
            uploadSnt inValue = new uploadSnt();
            inValue.sntUploadRequest = sntUploadRequest;
            uploadSntResponse1 retVal = ((SntWebService)(this)).uploadSnt(inValue);
            return retVal.sntUploadResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryStatusByRegnumResponse SntWebService.queryStatusByRegnum(queryStatusByRegnum request) {
            return base.Channel.queryStatusByRegnum(request);
        }

        public SntQueryStatusByRegnumResponse queryStatusByRegnum(SntQueryStatusByRegnumRequest sntQueryStatusByRegnumRequest) {
            queryStatusByRegnum inValue = new queryStatusByRegnum();
            inValue.sntQueryStatusByRegnumRequest = sntQueryStatusByRegnumRequest;
            queryStatusByRegnumResponse retVal = ((SntWebService)(this)).queryStatusByRegnum(inValue);
            return retVal.sntQueryStatusByRegnumResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryViewSntResponse SntWebService.queryViewSnt(queryViewSnt request) {
            return base.Channel.queryViewSnt(request);
        }

        public SntChangeStatusResponse queryViewSnt(SntQueryByIdRequest sntViewRequest) {
            queryViewSnt inValue = new queryViewSnt();
            inValue.sntViewRequest = sntViewRequest;
            queryViewSntResponse retVal = ((SntWebService)(this)).queryViewSnt(inValue);
            return retVal.sntViewResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryUpdateResponse SntWebService.queryUpdate(queryUpdate request) {
            return base.Channel.queryUpdate(request);
        }

        public SntQueryUpdatesResponse queryUpdate(SntQueryUpdatesRequest sntQueryUpdatesRequest) {
            queryUpdate inValue = new queryUpdate();
            inValue.sntQueryUpdatesRequest = sntQueryUpdatesRequest;
            queryUpdateResponse retVal = ((SntWebService)(this)).queryUpdate(inValue);
            return retVal.sntQueryUpdatesResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        querySntHistoryByIdResponse SntWebService.querySntHistoryById(querySntHistoryById request) {
            return base.Channel.querySntHistoryById(request);
        }

        public SntHistoryQueryByIdResponse querySntHistoryById(SntHistoryQueryByIdRequest sntHistoryQueryByIdRequest) {
            querySntHistoryById inValue = new querySntHistoryById();
            inValue.sntHistoryQueryByIdRequest = sntHistoryQueryByIdRequest;
            querySntHistoryByIdResponse retVal = ((SntWebService)(this)).querySntHistoryById(inValue);
            return retVal.sntHistoryQueryByIdResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        querySntStatusByIdResponse SntWebService.querySntStatusById(querySntStatusById request) {
            return base.Channel.querySntStatusById(request);
        }

        public SntStatusResponse querySntStatusById(SntQueryByIdRequest sntQueryStatusByIdRequest) {
            querySntStatusById inValue = new querySntStatusById();
            inValue.sntQueryStatusByIdRequest = sntQueryStatusByIdRequest;
            querySntStatusByIdResponse retVal = ((SntWebService)(this)).querySntStatusById(inValue);
            return retVal.sntQueryStatusByIdResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryDeleteSntResponse SntWebService.queryDeleteSnt(queryDeleteSnt request) {
            return base.Channel.queryDeleteSnt(request);
        }

        public DeleteSntByIdResponse queryDeleteSnt(SntChangeStatusRequest sntDeleteRequest) {
            queryDeleteSnt inValue = new queryDeleteSnt();
            inValue.sntDeleteRequest = sntDeleteRequest;
            queryDeleteSntResponse retVal = ((SntWebService)(this)).queryDeleteSnt(inValue);
            return retVal.sntDeleteResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        changeStatusResponse SntWebService.changeStatus(changeStatus request) {
            return base.Channel.changeStatus(request);
        }

        public SntChangeStatusResponse changeStatus(SntChangeStatusRequest sntChangeStatusRequest) {
            changeStatus inValue = new changeStatus();
            inValue.sntChangeStatusRequest = sntChangeStatusRequest;
            changeStatusResponse retVal = ((SntWebService)(this)).changeStatus(inValue);
            return retVal.sntChangeStatusResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        queryByRegnumResponse SntWebService.queryByRegnum(queryByRegnum request) {
            return base.Channel.queryByRegnum(request);
        }

        public SntQueryByRegnumResponse queryByRegnum(SntQueryByRegnumRequest sntQueryByRegnumRequest) {
            queryByRegnum inValue = new queryByRegnum();
            inValue.sntQueryByRegnumRequest = sntQueryByRegnumRequest;
            queryByRegnumResponse retVal = ((SntWebService)(this)).queryByRegnum(inValue);
            return retVal.sntQueryByRegnumResponse;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        querySntByIdResponse SntWebService.querySntById(querySntById request) {
            return base.Channel.querySntById(request);
        }

        public QuerySntResponse querySntById(SntQueryByIdRequest sntQueryByIdRequest) {
            querySntById inValue = new querySntById();
            inValue.sntQueryByIdRequest = sntQueryByIdRequest;
            querySntByIdResponse retVal = ((SntWebService)(this)).querySntById(inValue);
            return retVal.sntQueryByIdResponse;
        }
    }
}
