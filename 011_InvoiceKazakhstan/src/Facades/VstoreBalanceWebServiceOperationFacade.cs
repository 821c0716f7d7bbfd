/*
 * Queries the VstoreBalance web service for three things: current balance status, balance updates,
 * and product ids for registration numbers. Each method checks StartSession, fills a request with
 * the session id and its arguments, and calls one lazily built shared client. It returns true with
 * the reply, or false with a null out response. Callers must therefore test the bool before
 * touching the response. Clear resets the client, so it is rebuilt on next use.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;
using InvoiceKazakhstan.SessionService;
using InvoiceKazakhstan.UFormWebService;
using InvoiceKazakhstan.UploadInvoiceService;
using InvoiceKazakhstan.VstoreBalanceWebService;

namespace InvoiceKazakhstan.Facades
{
    static class VstoreBalanceWebServiceOperationFacade
    {
        private static VstoreBalanceWebServiceClient serviceClient = null;

        /// <summary>
        /// Built once with the same SOAP 1.1 encoder and HTTPS transport settings as the other
        /// facades; only the endpoint address differs.
        /// </summary>
        private static VstoreBalanceWebServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                var address = new EndpointAddress(ConfigManagerFacade.getVstoreBalanceWebService_EndpointAddress());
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
                serviceClient = new VstoreBalanceWebServiceClient(binding, address);
            }
            return serviceClient;
        }

        /// <summary>
        /// Requests current balance status, passing _lastBalanceId and _limit unchanged into the
        /// request.
        /// </summary>
        public static bool QueryCurrentStatus(out BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse,
                                              long _lastBalanceId,
                                              int _limit)
        {
            // Without a session, the request is never built and the out response is null.
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                BalanceQueryCurrentStatusRequest balanceQueryCurrentStatusRequest = new BalanceQueryCurrentStatusRequest();
                balanceQueryCurrentStatusRequest.sessionId = SessionDataManagerFacade.getSessionId();
                balanceQueryCurrentStatusRequest.lastBalanceId = _lastBalanceId;
                balanceQueryCurrentStatusRequest.limit = _limit;
                try
                {
                    // The reply is handed back as received; reading its contents is left to the
                    // caller.
                    balanceQueryCurrentStatusResponse = getServiceClient().queryCurrentStatus(
                                                                balanceQueryCurrentStatusRequest);
                    return true;
                }
                catch (System.Exception)
                {
                    // Unlike the other methods here, this one swallows exceptions without showing
                    // a message, so the caller sees only false and a null response.
                    balanceQueryCurrentStatusResponse = null;
                    return false;
                }
            }
            // Reached when StartSession fails; the service is not called.
            balanceQueryCurrentStatusResponse = null;
            return false;
        }

        /// <summary>
        /// Requests balance changes relative to _lastEventDate and _lastBalanceId in the given
        /// direction, with _limit as the record limit.
        /// </summary>
        public static bool QueryUpdates(out BalanceQueryUpdatesResponse balanceQueryUpdatesResponse,
                                        long _lastBalanceId,
                                        int _limit,
                                        DateTime _lastEventDate,
                                        BalanceUpdatesDirection _direction)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                BalanceQueryUpdatesRequest balanceQueryUpdatesRequest = new BalanceQueryUpdatesRequest();
                balanceQueryUpdatesRequest.sessionId = SessionDataManagerFacade.getSessionId();
                balanceQueryUpdatesRequest.lastEventDate = _lastEventDate;
                // lastBalanceIdSpecified is always set, so the id is serialised even when it is 0.
                // Callers should pass the intended id rather than rely on the element being
                // omitted.
                balanceQueryUpdatesRequest.lastBalanceIdSpecified = true;
                balanceQueryUpdatesRequest.lastBalanceId = _lastBalanceId; 
                balanceQueryUpdatesRequest.direction = _direction;
                balanceQueryUpdatesRequest.limit = _limit;
                try
                {
                    balanceQueryUpdatesResponse = getServiceClient().queryUpdates(
                                                                balanceQueryUpdatesRequest);
                    return true;
                }
                catch (System.Exception ex)
                {
                    // Failures are shown to the user here, unlike in QueryCurrentStatus.
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    balanceQueryUpdatesResponse = null;
                    return false;
                }
            }
            balanceQueryUpdatesResponse = null;
            return false;
        }

        /// <summary>
        /// Looks up product ids for the given registration numbers and passes the array into the
        /// request as it is.
        /// </summary>
        public static bool QueryProductIds(out BalanceQueryProductIdsResponse balanceQueryProductIdsResponse,
                                           string [] _registrationNumbers)
        {
            if (InvoiceKazakhstan.Facades.SessionServiceOperationsFacade.StartSession())
            {
                BalanceQueryProductIdsRequest balanceQueryProductIdsRequest = new BalanceQueryProductIdsRequest();
                balanceQueryProductIdsRequest.sessionId = SessionDataManagerFacade.getSessionId();
                balanceQueryProductIdsRequest.registrationNumbers = _registrationNumbers;
                try
                {
                    balanceQueryProductIdsResponse = getServiceClient().queryProductIds(
                                                                balanceQueryProductIdsRequest);
                    return true;
                }
                catch (System.Exception ex)
                {
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                    balanceQueryProductIdsResponse = null;
                    return false;
                }
            }
            // Reached when StartSession fails; the service is not called.
            balanceQueryProductIdsResponse = null;
            return false;
        }


        /// <summary>
        /// Forgets the cached client; the next call rebuilds it from the current configuration.
        /// </summary>
        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
