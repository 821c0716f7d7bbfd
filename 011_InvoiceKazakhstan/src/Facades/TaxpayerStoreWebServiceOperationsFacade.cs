/*
 * Calls the taxpayer store SOAP service to list stores, create them, change their status and list
 * them by taxpayer TIN. It follows the same pattern as SntWebServiceOperationFacade: each request
 * carries the session id from SessionDataManagerFacade, goes through one lazily cached client, and
 * yields a bool with the response in an out parameter where there is one. getTaxpayerStoreList and
 * createTaxpayerStore send only after StartSession returns true. changeStatusTaxpayerStore and
 * getTaxpayerStoreByTin call StartSession and then send whatever it returns. Clear drops the
 * cached client.
 */
using InvoiceKazakhstan.TaxpayerStoreWebService;
using System;

namespace InvoiceKazakhstan.Facades
{
    internal static class TaxpayerStoreWebServiceOperationsFacade
    {
        /// <summary>
        /// Separate from the SNT client; null until first use and again after Clear.
        /// </summary>
        private static TaxpayerStoreWebServiceClient serviceClient;
        /// <summary>
        /// Builds the same binding as the SNT client, with the SOAP 1.1 text encoder added before
        /// the HTTPS transport, which must be last. Only the endpoint address differs, so the
        /// InvoiceService size and quota settings apply to both services.
        /// </summary>
        private static TaxpayerStoreWebServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                // The endpoint has its own setting. An invalid or missing URI throws here, inside
                // the caller's try block.
                System.ServiceModel.EndpointAddress endpointAddress = new System.ServiceModel.EndpointAddress(ConfigManagerFacade.getTaxpayerStoreWebService_EndpointAddress());
                System.ServiceModel.Channels.CustomBinding binding = new System.ServiceModel.Channels.CustomBinding();

                System.ServiceModel.Channels.HttpsTransportBindingElement httpBindingElement = new System.ServiceModel.Channels.HttpsTransportBindingElement();
                httpBindingElement.MaxReceivedMessageSize = ConfigManagerFacade.getInvoiceService_MaxReceivedMessageSize();
                httpBindingElement.MaxBufferSize = ConfigManagerFacade.getInvoiceService_MaxBufferSize();
                httpBindingElement.MaxBufferPoolSize = ConfigManagerFacade.getInvoiceService_MaxBufferPoolSize();
                httpBindingElement.AllowCookies = ConfigManagerFacade.getInvoiceService_AllowCookies();

                System.ServiceModel.Channels.TextMessageEncodingBindingElement textMessageEncoding = new System.ServiceModel.Channels.TextMessageEncodingBindingElement();
                System.Xml.XmlDictionaryReaderQuotas readerQuotas = new System.Xml.XmlDictionaryReaderQuotas();
                readerQuotas.MaxArrayLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxArrayLength();
                readerQuotas.MaxStringContentLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxStringContentLength();
                readerQuotas.MaxDepth = ConfigManagerFacade.getInvoiceService_readerQuotasMaxDepth();
                textMessageEncoding.ReaderQuotas = readerQuotas;
                textMessageEncoding.MessageVersion = System.ServiceModel.Channels.MessageVersion.Soap11;

                binding.Elements.Add(textMessageEncoding);
                binding.Elements.Add(httpBindingElement);

                serviceClient = new TaxpayerStoreWebServiceClient(binding, endpointAddress);
            }

            return serviceClient;
        }

        /// <summary>
        /// функция для работы списком созданных для выставления счетов-фактур в таблице tax_store наборов товаров
        /// </summary>
        /// <param name="listTaxpayerStoreResponse">ответ</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool getTaxpayerStoreList(out ListTaxpayerStoreResponse listTaxpayerStoreResponse)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                TaxpayerStoreListRequest taxpayerStoreListRequest = new TaxpayerStoreListRequest();
                taxpayerStoreListRequest.sessionId = SessionDataManagerFacade.getSessionId();
                try
                {
                    // The service's answer is the list of stores available for the current
                    // session.
                    listTaxpayerStoreResponse = getServiceClient().list(taxpayerStoreListRequest);
                    return true;
                }
                catch (Exception)
                {
                    // No message is shown for a failed call here; the caller gets only false and a
                    // null response.
                    listTaxpayerStoreResponse = null;
                    return false;
                }
            }
            listTaxpayerStoreResponse = null;
            return false;
        }

        /// <summary>
        /// создание набора товаров/услуг для выставления счета-фактуры
        /// </summary>
        /// <param name="_storeList">список параметров для создания/редактирования склада выставителя счета-фактуры</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool createTaxpayerStore(TaxpayerStoreCreateParams[] _storeList)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                TaxpayerStoreCreateRequest taxpayerStoreCreateRequest = new TaxpayerStoreCreateRequest();
                taxpayerStoreCreateRequest.sessionId = SessionDataManagerFacade.getSessionId();
                taxpayerStoreCreateRequest.storeList = _storeList;

                try
                {
                    // The create response is not kept, so true means only that the call did not
                    // throw.
                    getServiceClient().create(taxpayerStoreCreateRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// изменение статуса наборов товаров/услуг
        /// </summary>
        /// <param name="_actionList">список параметров</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool changeStatusTaxpayerStore(TaxpayerStoreAction[] _actionList)
        {
            // The return value is not used, so the request below is built and sent with whatever
            // session id getSessionId gives afterwards.
            SessionServiceOperationsFacade.StartSession();

            TaxpayerStoreChangeStatusRequest taxpayerStoreChangeStatusRequest = new TaxpayerStoreChangeStatusRequest();
            taxpayerStoreChangeStatusRequest.sessionId = SessionDataManagerFacade.getSessionId();
            taxpayerStoreChangeStatusRequest.actionList = _actionList;

            try
            {
                getServiceClient().changeStatus(taxpayerStoreChangeStatusRequest);
                return true;
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>
        /// получение списка наборов товаров для выставления счета-фактуры для ИП и ТОО(у ТОО есть филиалы)
        /// </summary>
        /// <param name="taxpayerStoreListByTinResponse">ответ</param>
        /// <param name="_taxpayerTin">ИИН/БИН плательщика</param>
        /// <param name="_taxpayerProjectCode">Код проекта</param>
        /// <param name="_taxpayerProjectCodeSpecified">true/false указывать ли _taxpayerProjectCode</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool getTaxpayerStoreByTin(out TaxpayerStoreListByTinResponse taxpayerStoreListByTinResponse, string _taxpayerTin, Nullable<long> _taxpayerProjectCode, Nullable<bool> _taxpayerProjectCodeSpecified)
        {
            // As in changeStatusTaxpayerStore, the request is sent whatever StartSession returns.
            SessionServiceOperationsFacade.StartSession();

            TaxpayerStoreListByTinRequest taxpayerStoreListByTinRequest = new TaxpayerStoreListByTinRequest();
            taxpayerStoreListByTinRequest.sessionId = SessionDataManagerFacade.getSessionId();
            taxpayerStoreListByTinRequest.taxpayerTin = _taxpayerTin;
            // Each optional value is copied only when it is given; otherwise the request field
            // keeps its default. For a code to be marked as specified, the flag has to be passed
            // as true along with it.
            if (_taxpayerProjectCode.HasValue)
                taxpayerStoreListByTinRequest.taxpayerProjectCode = _taxpayerProjectCode.Value;
            if (_taxpayerProjectCodeSpecified.HasValue)
                taxpayerStoreListByTinRequest.taxpayerProjectCodeSpecified = _taxpayerProjectCodeSpecified.Value;

            try
            {
                // Any exception from the call is shown and turned into false with a null response.
                taxpayerStoreListByTinResponse = getServiceClient().getTaxpayerStoreByTin(taxpayerStoreListByTinRequest);
                return true;
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                taxpayerStoreListByTinResponse = null;
                return false;
            }
        }

        /// <summary>
        /// Drops the cached client so the next call rebuilds it from the current configuration.
        /// </summary>
        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
