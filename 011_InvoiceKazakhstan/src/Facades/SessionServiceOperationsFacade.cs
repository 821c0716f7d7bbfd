using System;
using InvoiceKazakhstan.SessionService;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>
    /// Opens and closes the IS ESF session that every other service call carries. A session that
    /// is still open is reused; otherwise a new one is created for the taxpayer's TIN with the
    /// authentication certificate from the key store.
    /// </summary>
    internal static class SessionServiceOperationsFacade
    {
        private static SessionServiceClient serviceClient;

        private static SessionServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                System.ServiceModel.EndpointAddress endpointAddress = new System.ServiceModel.EndpointAddress(ConfigManagerFacade.getSessionService_EndpointAddress());
                System.ServiceModel.Channels.CustomBinding binding = new System.ServiceModel.Channels.CustomBinding();
                System.ServiceModel.Channels.TextMessageEncodingBindingElement textMessageEncoding = new System.ServiceModel.Channels.TextMessageEncodingBindingElement();
                textMessageEncoding.MessageVersion = System.ServiceModel.Channels.MessageVersion.Soap11;
                System.ServiceModel.Channels.HttpsTransportBindingElement httpBindingElement = new System.ServiceModel.Channels.HttpsTransportBindingElement();
                httpBindingElement.MaxReceivedMessageSize = ConfigManagerFacade.getInvoiceService_MaxReceivedMessageSize();
                httpBindingElement.MaxBufferSize = ConfigManagerFacade.getInvoiceService_MaxBufferSize();
                binding.Elements.Add(textMessageEncoding);
                binding.Elements.Add(httpBindingElement);
                serviceClient = new SessionServiceClient(binding, endpointAddress);
                serviceClient.ClientCredentials.UserName.UserName = SessionDataManagerFacade.getUserTin();
                serviceClient.ClientCredentials.UserName.Password = SessionDataManagerFacade.getPassword();
            }
            return serviceClient;
        }

        /// <summary>
        /// Makes sure a session is open: true when the current one is still open or a new one was
        /// created. A failure is shown and logged.
        /// </summary>
        internal static bool StartSession()
        {
            try
            {
                string sessionId = SessionDataManagerFacade.getSessionId();
                if (!string.IsNullOrEmpty(sessionId))
                {
                    currentSessionStatusResponse status = getServiceClient().currentSessionStatus(new currentSessionStatusRequest { sessionId = sessionId });
                    if (status != null && status.status == "OPEN")
                        return true;
                }

                createSessionResponse response = getServiceClient().createSession(new createSessionRequest
                {
                    tin = SessionDataManagerFacade.getUserTin(),
                    x509Certificate = SessionDataManagerFacade.getX509AuthCertificate()
                });
                SessionDataManagerFacade.setSessionId(response.sessionId);
                return !string.IsNullOrEmpty(response.sessionId);
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.setSessionId("");
                SessionDataManagerFacade.ShowMessage(e.Message);
                SessionDataManagerFacade.WriteLog(e.Message);
                return false;
            }
        }

        /// <summary>Closes the current session, if any; the next call opens a new one.</summary>
        internal static void CloseSession()
        {
            try
            {
                string sessionId = SessionDataManagerFacade.getSessionId();
                if (!string.IsNullOrEmpty(sessionId))
                    getServiceClient().closeSession(new closeSessionRequest { sessionId = sessionId });
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.WriteLog(e.Message);
            }
            SessionDataManagerFacade.setSessionId("");
            serviceClient = null;
        }
    }
}
