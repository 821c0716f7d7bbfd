/*
 * Fetches the UForm XSD schema from the VstoreXsd service through one lazily built static client.
 * The client uses the same SOAP 1.1 encoder and HTTPS limits as the other facades. QueryUFormXsd
 * returns true with the reply, or false with a null response. Clear forgets the client, so the
 * next call rebuilds it.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml;
using InvoiceKazakhstan.SessionService;
using InvoiceKazakhstan.UFormWebService;
using InvoiceKazakhstan.UploadInvoiceService;
using InvoiceKazakhstan.VstoreXsdService;

namespace InvoiceKazakhstan.Facades
{
    static class VstoreXSDServiceFacade
    {
        private static VstoreXsdServiceClient serviceClient = null;

        private static VstoreXsdServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                var address = new EndpointAddress(ConfigManagerFacade.getVstoreXsdService_EndpointAddress());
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
                    new VstoreXsdServiceClient(binding, address);
            }
            return serviceClient;
        }

        public static bool QueryUFormXsd(out XsdResponse response)
        {
            // The session is started, but its result is not checked and the request carries no
            // session id, so the call goes ahead either way.
            SessionServiceOperationsFacade.StartSession();
            QueryUFormXsdRequest q = new QueryUFormXsdRequest();
            // The version string is fixed, so every call asks for "UFormV1".
            q.version = "UFormV1";

            try
            {
                response = getServiceClient().queryUFormXsd(q);
                return true;
            }
            catch (Exception)
            {
                // Exceptions are swallowed without logging or a message, so the caller sees only
                // false and a null response.
                response = null;
                return false;
            }
        }

        /// <summary>
        /// Forgets the cached client, so the next call rebuilds it.
        /// </summary>
        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
