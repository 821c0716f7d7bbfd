/*
 * Wraps the UForm SOAP service in static methods. Each method opens a session, builds a request
 * carrying the current session id, calls one lazily created shared client and reports failures
 * through SessionDataManagerFacade.ShowMessage. Every public method first calls
 * SessionServiceOperationsFacade.StartSession; when that fails, it returns false and sets any out
 * response to null. Results come back as a bool plus an out response, so callers must check the
 * bool before reading the response. Clear drops the cached client, so the next call rebuilds it
 * from the current configuration.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;
using InvoiceKazakhstan.SessionService;
using InvoiceKazakhstan.UFormWebService;

namespace InvoiceKazakhstan.Facades
{
    public class UFormWebServiceOperationsFacade
    {
        /// <summary>
        /// Shared by every call in this facade. getServiceClient creates it on first use, and only
        /// Clear resets it.
        /// </summary>
        private static UFormWebServiceClient serviceClient = null;

        /// <summary>
        /// Builds a SOAP 1.1 text-encoded binding over HTTPS. Its reader quotas and message size
        /// limits come from the getInvoiceService_* settings, which the other service facades also
        /// use. The encoder goes in at index 0 and the transport at index 1, because a WCF custom
        /// binding needs its transport element last.
        /// </summary>
        private static UFormWebServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                var address = new EndpointAddress(ConfigManagerFacade.getUFormWebService_EndpointAddress());
                var binding = new CustomBinding();
                TextMessageEncodingBindingElement textElement = new TextMessageEncodingBindingElement();
                XmlDictionaryReaderQuotas quotas = new XmlDictionaryReaderQuotas();
                quotas.MaxStringContentLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxStringContentLength();
                quotas.MaxArrayLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxArrayLength();
                quotas.MaxDepth = ConfigManagerFacade.getInvoiceService_readerQuotasMaxDepth();
                textElement.ReaderQuotas = quotas;
                textElement.MessageVersion = MessageVersion.Soap11;
                binding.Elements.Insert(0, textElement);
                HttpsTransportBindingElement messageElement = new HttpsTransportBindingElement();
                messageElement.MaxReceivedMessageSize = ConfigManagerFacade.getInvoiceService_MaxReceivedMessageSize();
                messageElement.MaxBufferSize = ConfigManagerFacade.getInvoiceService_MaxBufferSize();
                messageElement.MaxBufferPoolSize = ConfigManagerFacade.getInvoiceService_MaxBufferPoolSize();
                messageElement.AllowCookies = ConfigManagerFacade.getInvoiceService_AllowCookies();
                binding.Elements.Insert(1, messageElement);
                serviceClient =
                    new UFormWebServiceClient(binding, address);
            }
            return serviceClient;
        }

        /// <summary>
        /// Uploads the given forms along with the session's X.509 signing certificate. It returns
        /// true only when the service declines none of them. Otherwise it joins every error text of
        /// every declined entry, one per line, and shows the result; two declined forms with one
        /// and two errors give a three-line message. It then returns false, while the out response
        /// still holds the service reply.
        /// </summary>
        public static bool uploadUForm(out UploadUFormResponse uploadUFormResponse, UFormUploadInfo[] info)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UploadUFormRequest uploadUForm = new UploadUFormRequest();
                uploadUForm.sessionId = SessionDataManagerFacade.getSessionId();
                uploadUForm.uFormInfoList = info;
                uploadUForm.x509Certificate = SessionDataManagerFacade.getX509SignCertificate();

                try
                {
                    uploadUFormResponse = getServiceClient().uploadUForm(uploadUForm);
                    if (uploadUFormResponse.declinedList.Length == 0)
                    {
                        return true;
                    }
                    else
                    {
                        string msgDeclined = string.Empty;
                        foreach (var resp in uploadUFormResponse.declinedList)
                        {
                            foreach (var error in resp.errorList)
                            {
                                msgDeclined += error.text + "\n";
                            }
                        }
                        SessionDataManagerFacade.ShowMessage(msgDeclined);
                        return false;
                    }
                }
                catch (System.Exception ex)
                {
                    // Any exception from the call or from reading the response, such as a missing
                    // declinedList, lands here. The out response is null only on this path and on
                    // the failed-session path.
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    uploadUFormResponse = null;
                    return false;
                }
            }
            // Reached only when StartSession fails.
            uploadUFormResponse = null;
            return false;
        }

        /// <summary>
        /// Sends a request that holds only the session id and discards the reply, so true means
        /// only that the call did not throw.
        /// </summary>
        public static bool queryUFormById()
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormByIdRequest uFormById = new UFormByIdRequest();
                uFormById.sessionId = SessionDataManagerFacade.getSessionId();

                try
                {
                    getServiceClient().queryUFormById(uFormById);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Fetches the forms whose ids are in idList. True means the call returned, and the out
        /// response then holds the reply.
        /// </summary>
        public static bool queryUFormById(out QueryUFormResponse queryUFormResponse, long[] idList)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormByIdRequest uFormById = new UFormByIdRequest();
                uFormById.sessionId = SessionDataManagerFacade.getSessionId();
                uFormById.idList = idList;

                try
                {
                    queryUFormResponse = getServiceClient().queryUFormById(uFormById);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    queryUFormResponse = null;
                    return false;
                }
            }
            queryUFormResponse = null;
            return false;
        }

        /// <summary>
        /// Like the parameterless queryUFormById, it sends only the session id and ignores the
        /// reply. Its result reflects only whether the call threw.
        /// </summary>
        public static bool queryUFormStatusById()
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormByIdRequest queryUFormStatusById = new UFormByIdRequest();
                queryUFormStatusById.sessionId = SessionDataManagerFacade.getSessionId();

                try
                {
                    getServiceClient().queryUFormStatusById(queryUFormStatusById);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Sends a UFormByIdWithReasonRequest with only the session id set and ignores the reply.
        /// True means that no exception occurred.
        /// </summary>
        public static bool cancelUFormById()
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormByIdWithReasonRequest cancelUFormByID = new UFormByIdWithReasonRequest();
                cancelUFormByID.sessionId = SessionDataManagerFacade.getSessionId();

                try
                {
                    getServiceClient().cancelUFormById(cancelUFormByID);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Fetches error details for the forms in _idList. It follows the same session check,
        /// exception handling and null-on-failure rules as queryUFormById.
        /// </summary>
        public static bool queryUFormErrorById(out UFormErrorByIdResponse uFormErrorByIdResponse, long[] _idList)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormErrorByIdRequest uFormErrorByIdRequest = new UFormErrorByIdRequest();
                uFormErrorByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                uFormErrorByIdRequest.idList = _idList;

                try
                {
                    uFormErrorByIdResponse = getServiceClient().queryUFormErrorById(uFormErrorByIdRequest);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    uFormErrorByIdResponse = null;
                    return false;
                }
            }
            uFormErrorByIdResponse = null;
            return false;

        }

        /// <summary>
        /// Asks for form changes since _date, passing _lastUformId and _limit along with it.
        /// </summary>
        public static bool queryUpdates(out UFormQueryUpdatesResponse uFormQueryUpdatesResponse,
                                        DateTime _date, long _lastUformId = 0, int _limit = 0,
                                        bool _lastUFormIdSpecified = true, bool _limitSpecified = true)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                UFormQueryUpdatesRequest uFormQueryUpdatesRequest = new UFormQueryUpdatesRequest();
                uFormQueryUpdatesRequest.sessionId = SessionDataManagerFacade.getSessionId();
                uFormQueryUpdatesRequest.lastEventDate = _date;
                uFormQueryUpdatesRequest.lastUFormId = _lastUformId;
                // The *Specified flags tell the generated XML serializer whether to emit the
                // optional element. With the defaults of true, zeros are sent explicitly; passing
                // false leaves lastUFormId or limit out of the message.
                uFormQueryUpdatesRequest.lastUFormIdSpecified = _lastUFormIdSpecified;
                uFormQueryUpdatesRequest.limit = _limit;
                uFormQueryUpdatesRequest.limitSpecified = _limitSpecified;

                try
                {
                    uFormQueryUpdatesResponse = getServiceClient().queryUpdates(uFormQueryUpdatesRequest);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    uFormQueryUpdatesResponse = null;
                    return false;
                }
            }
            uFormQueryUpdatesResponse = null;
            return false;
        }

        /// <summary>
        /// Forgets the cached client, so the next call builds a new one and picks up any changed
        /// endpoint or limit settings.
        /// </summary>
        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
