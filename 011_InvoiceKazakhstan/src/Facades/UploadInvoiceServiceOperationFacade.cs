/*
 * Sends invoices to the upload service through one lazily built static client, configured like the
 * other facades' clients. Each SendInvoice overload starts a session and assembles a sync request
 * from three things SessionDataManagerFacade holds: the session id, the signing certificate and
 * the invoice list. It sends the request and hands the reply to setCurrentInvoiceId, whose bool
 * becomes the result. Clear resets the client.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;
using InvoiceKazakhstan.SessionService;
using InvoiceKazakhstan.UFormWebService;
using InvoiceKazakhstan.UploadInvoiceService;

namespace InvoiceKazakhstan.Facades
{
    static class UploadInvoiceServiceOperationFacade
    {
        private static UploadInvoiceServiceClient serviceClient = null;

        /// <summary>
        /// Uses the same binding as the UForm facade: a SOAP 1.1 text encoder first, HTTPS
        /// transport last, and limits from the shared getInvoiceService_* settings. Only the
        /// endpoint differs.
        /// </summary>
        private static UploadInvoiceServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                var address = new EndpointAddress(ConfigManagerFacade.getUploadService_EndpointAddress());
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
                    new UploadInvoiceServiceClient(binding, address);
            }
            return serviceClient;
        }

        internal static bool SendInvoice()
        {
            // The StartSession result is not checked here, so the request is sent with whatever
            // session id the data manager holds.
            SessionServiceOperationsFacade.StartSession();
            SyncInvoiceRequest syncInvoice = new SyncInvoiceRequest();
            syncInvoice.sessionId = SessionDataManagerFacade.getSessionId();
            syncInvoice.x509Certificate = SessionDataManagerFacade.getX509SignCertificate();
            syncInvoice.invoiceUploadInfoList = SessionDataManagerFacade.getInvoiceUploadInfoList();
            try
            {
                // The result is whatever setCurrentInvoiceId returns for the reply. Only
                // exceptions from building the client or from the call produce a shown message.
                return SessionDataManagerFacade.setCurrentInvoiceId(getServiceClient().syncInvoice(syncInvoice));
            }
            catch (System.Exception ex)
            {
                SessionDataManagerFacade.ShowMessage(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Works like SendInvoice, but first stores sign as the signature of the first upload
        /// entry, so the list must hold at least one entry. That assignment sits outside the try,
        /// so an empty or null list throws to the caller instead of returning false.
        /// </summary>
        internal static bool SendInvoice(string sign)
        {
            SessionServiceOperationsFacade.StartSession();
            SyncInvoiceRequest syncInvoice = new SyncInvoiceRequest();
            syncInvoice.sessionId = SessionDataManagerFacade.getSessionId();
            syncInvoice.x509Certificate = SessionDataManagerFacade.getX509SignCertificate();
            syncInvoice.invoiceUploadInfoList = SessionDataManagerFacade.getInvoiceUploadInfoList();
            syncInvoice.invoiceUploadInfoList[0].signature = sign;
            try
            {
                return SessionDataManagerFacade.setCurrentInvoiceId(getServiceClient().syncInvoice(syncInvoice));
            }
            catch (System.Exception ex)
            {
                SessionDataManagerFacade.ShowMessage(ex.Message);
                return false;
            }
        }

        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
