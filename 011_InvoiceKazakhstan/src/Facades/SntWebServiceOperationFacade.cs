/*
 * Sends SNT documents to a SOAP web service and also queries, marks as viewed, changes status,
 * deletes, and reads the statuses, errors and history of them. Each method returns a bool and,
 * where there is one, passes the service response through an out parameter. Each method first
 * calls SessionServiceOperationsFacade.StartSession. It then builds a request with the session id
 * from SessionDataManagerFacade and sends it through one client, which getServiceClient builds
 * lazily from ConfigManagerFacade settings and caches in a static field. If the session can't be
 * started or the call throws, the out value is null and false is returned. Exception messages go
 * to SessionDataManagerFacade.ShowMessage.
 */
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.SntWebService;
using System;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>
    /// Static, so the single client cached in serviceClient is shared by every caller in the
    /// process.
    /// </summary>
    internal static class SntWebServiceOperationFacade
    {
        /// <summary>
        /// Null until the first getServiceClient call and again after Clear. While it is set, every
        /// request reuses it, so configuration changes take effect only after Clear.
        /// </summary>
        private static SntWebServiceClient serviceClient;
        /// <summary>
        /// Builds the client on first use and returns the same instance afterwards. The binding is
        /// a SOAP 1.1 text encoder over HTTPS, with size limits and reader quotas read from
        /// ConfigManagerFacade's InvoiceService settings.
        /// </summary>
        private static SntWebServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                // An invalid or missing URI string makes this constructor throw. Every method
                // calls getServiceClient inside its try block, so that case surfaces as a shown
                // message and a false result.
                System.ServiceModel.EndpointAddress endpointAddress = new System.ServiceModel.EndpointAddress(ConfigManagerFacade.getSntWebService_EndpointAddress());
                System.ServiceModel.Channels.CustomBinding binding = new System.ServiceModel.Channels.CustomBinding();

                // HTTPS transport, so the configured endpoint must use the https scheme. A
                // response larger than MaxReceivedMessageSize makes the call throw.
                System.ServiceModel.Channels.HttpsTransportBindingElement httpBindingElement = new System.ServiceModel.Channels.HttpsTransportBindingElement();
                httpBindingElement.MaxReceivedMessageSize = ConfigManagerFacade.getInvoiceService_MaxReceivedMessageSize();
                // In the default buffered transfer mode, WCF requires MaxBufferSize to equal
                // MaxReceivedMessageSize, so these two settings have to agree or building the
                // channel fails.
                httpBindingElement.MaxBufferSize = ConfigManagerFacade.getInvoiceService_MaxBufferSize();
                httpBindingElement.MaxBufferPoolSize = ConfigManagerFacade.getInvoiceService_MaxBufferPoolSize();
                // When true, cookies set by the service are kept and sent back on later calls made
                // through this same cached client.
                httpBindingElement.AllowCookies = ConfigManagerFacade.getInvoiceService_AllowCookies();

                System.ServiceModel.Channels.TextMessageEncodingBindingElement textMessageEncoding = new System.ServiceModel.Channels.TextMessageEncodingBindingElement();
                // The quotas bound the XML the encoder will read: the longest array, the longest
                // string content and the deepest nesting. A response that exceeds any of them
                // fails to deserialize, and the call throws.
                System.Xml.XmlDictionaryReaderQuotas readerQuotas = new System.Xml.XmlDictionaryReaderQuotas();
                readerQuotas.MaxArrayLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxArrayLength();
                readerQuotas.MaxStringContentLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxStringContentLength();
                readerQuotas.MaxDepth = ConfigManagerFacade.getInvoiceService_readerQuotasMaxDepth();
                textMessageEncoding.ReaderQuotas = readerQuotas;
                // SOAP 1.1 envelopes with no WS-Addressing headers.
                textMessageEncoding.MessageVersion = System.ServiceModel.Channels.MessageVersion.Soap11;

                // Order matters: in a CustomBinding the transport element has to be the last one,
                // so the encoder goes in before the HTTPS element.
                binding.Elements.Add(textMessageEncoding);
                binding.Elements.Add(httpBindingElement);

                serviceClient = new SntWebServiceClient(binding, endpointAddress);
            }

            return serviceClient;
        }

        /// <summary>
        /// отправка счета-фактуры
        /// </summary>
        /// <param name="response">ответ</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        internal static bool UploadSnt(out UploadSntResponse response)
        {
            // Unlike the other methods, this try also covers StartSession and the reads from
            // SessionDataManagerFacade, so their exceptions are caught too. The stack trace is
            // also written to the log.
            try
            {
                if (SessionServiceOperationsFacade.StartSession())
                {
                    UploadSntRequest request = new UploadSntRequest();

                    request.sessionId = SessionDataManagerFacade.getSessionId();
                    request.x509Certificate = SessionDataManagerFacade.getX509SignCertificate();
                    // The certificate and the documents to upload come from the session data, not
                    // from arguments, so they must be prepared there before this is called.
                    request.sntInfoList = SessionDataManagerFacade.getSntUploadInfoList();

                    // True means only that the call returned without an exception. Whatever the
                    // service reports for each document is inside response.
                    response = getServiceClient().uploadSnt(request);
                    return true;
                }
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                SessionDataManagerFacade.WriteLog(e.StackTrace);
            }
            // Reached when StartSession returns false or when any step in the try throws.
            response = null;
            return false;
        }

        /// <summary>
        /// запрос исходящих и/или входящих счетов-фактур по id
        /// </summary>
        /// <param name="querySntResponse"></param>
        /// <param name="id"></param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool QuerySntById(out QuerySntResponse querySntResponse, long[] id)
        {
            // StartSession and the request building sit outside the try, so an exception from them
            // propagates to the caller. Only the service call itself is guarded.
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntQueryByIdRequest sntQueryByIdRequest = new SntQueryByIdRequest();
                sntQueryByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                // The array is passed on as given; a null or empty array is not checked here.
                sntQueryByIdRequest.idList = id;
                try
                {
                    querySntResponse = getServiceClient().querySntById(sntQueryByIdRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    querySntResponse = null;
                    return false;
                }
            }
            querySntResponse = null;
            return false;
        }

        /// <summary>
        /// запрос статусов по id счетов-фактур
        /// </summary>
        /// <param name="sntStatusResponse"></param>
        /// <param name="_idList">массив  id счетов-фактур</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool querySntStatusById(out SntStatusResponse sntStatusResponse, long[] _idList)
        {
            // Same flow as QuerySntById, but the service answers with the statuses of the given
            // ids.
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntQueryByIdRequest sntQueryByIdRequest = new SntQueryByIdRequest();
                sntQueryByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                sntQueryByIdRequest.idList = _idList;
                try
                {
                    sntStatusResponse = getServiceClient().querySntStatusById(sntQueryByIdRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntStatusResponse = null;
                    return false;
                }
            }
            sntStatusResponse = null;
            return false;
        }

        /// <summary>
        /// запрос списка ошибок, привязанных к conversationId отправленного документа
        /// </summary>
        /// <param name="sntErrorResponse">ответ</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool querySntErrorById(out SntErrorResponse sntErrorResponse)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntQueryByIdRequest sntQueryByIdRequest = new SntQueryByIdRequest();
                sntQueryByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                // The ids are not an argument here: they come from
                // SessionDataManagerFacade.getSntIdList, so the session data must already hold the
                // ids whose errors are wanted.
                sntQueryByIdRequest.idList = SessionDataManagerFacade.getSntIdList();
                try
                {
                    sntErrorResponse = getServiceClient().querySntErrorById(sntQueryByIdRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntErrorResponse = null;
                    return false;
                }
            }
            else
            {
                sntErrorResponse = null;
                return false;
            }
        }

        /// <summary>
        /// отметка о просмотре счетов-фактур по id
        /// </summary>
        /// <param name="sntChangeStatusResponse">ответ</param>
        /// <param name="_idList">массив  id счетов-фактур</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool queryViewSnt(out SntChangeStatusResponse sntChangeStatusResponse, long[] _idList)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntQueryByIdRequest sntQueryByIdRequest = new SntQueryByIdRequest();
                sntQueryByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                sntQueryByIdRequest.idList = _idList;
                try
                {
                    // Asks the service to mark the given ids as viewed; its answer comes back as
                    // an SntChangeStatusResponse.
                    sntChangeStatusResponse = getServiceClient().queryViewSnt(sntQueryByIdRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntChangeStatusResponse = null;
                    return false;
                }
            }
            sntChangeStatusResponse = null;
            return false;
        }

        /// <summary>
        /// преводит счет на следующий статус
        /// </summary>
        /// <param name="sntActionInfos">массив действий над счетами-фактурами</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool changeStatus(SntActionInfo[] sntActionInfos)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntChangeStatusRequest sntChangeStatusRequest = new SntChangeStatusRequest();
                sntChangeStatusRequest.sessionId = SessionDataManagerFacade.getSessionId();
                // All the actions go to the service together in one request.
                sntChangeStatusRequest.sntActionInfoList = sntActionInfos;

                SntChangeStatusResponse sntChangeStatusResponse = new SntChangeStatusResponse();

                try
                {
                    // The service response is not kept, so the caller learns only whether the call
                    // threw, not how each action came out.
                    getServiceClient().changeStatus(sntChangeStatusRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    return false;
                }

            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// удаление(логическое удаление) ранее созданного неотправленного счета-фактуры
        /// </summary>
        /// <param name="deleteSntByIdResponse"></param>
        /// <param name="_sntActionInfos">Массив  id счетов-фактур</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool queryDeleteSnt(out DeleteSntByIdResponse deleteSntByIdResponse, SntActionInfo[] _sntActionInfos)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntChangeStatusRequest sntChangeStatusRequest = new SntChangeStatusRequest();
                sntChangeStatusRequest.sessionId = SessionDataManagerFacade.getSessionId();
                sntChangeStatusRequest.sntActionInfoList = _sntActionInfos;
                try
                {
                    // Deletion reuses the SntChangeStatusRequest shape: the action infos, not
                    // plain ids, select the documents, and the answer is a DeleteSntByIdResponse.
                    deleteSntByIdResponse = getServiceClient().queryDeleteSnt(sntChangeStatusRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    deleteSntByIdResponse = null;
                    return false;
                }
            }
            else
            {
                deleteSntByIdResponse = null;
                return false;
            }
        }

        /// <summary>
        /// запрос обновления статусов исходящих ранее созданных счетов-фактур
        /// </summary>
        /// <param name="sntQueryUpdatesResponse">ответ</param>
        /// <param name="criteria">параметры пакета для запроса</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool queryUpdate(out SntQueryUpdatesResponse sntQueryUpdatesResponse, SntCriteria criteria)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                // lastEventDate is the later of criteria.lastEventDate and criteria.dateFrom. If
                // lastEventDate is earlier, Compare returns a negative value and dateFrom is sent;
                // equal values also send dateFrom, so no update before dateFrom is asked for.
                // direction and lastSntId are always flagged as specified. limitSpecified is true
                // only when limit > 0, so a limit of 0 or less is marked as not specified.
                SntQueryUpdatesRequest sntQueryUpdatesRequest = new SntQueryUpdatesRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    directionSpecified = true,
                    direction = criteria.direction,
                    lastEventDate = DateTime.Compare(criteria.lastEventDate, criteria.dateFrom) > 0 ? criteria.lastEventDate : criteria.dateFrom,
                    lastSntIdSpecified = true,
                    lastSntId = criteria.lastSntId,
                    limit = criteria.limit,
                    limitSpecified = criteria.limit > 0
                };
                try
                {
                    sntQueryUpdatesResponse = getServiceClient().queryUpdate(sntQueryUpdatesRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntQueryUpdatesResponse = null;
                    return false;
                }
            }
            sntQueryUpdatesResponse = null;
            return false;
        }

        /// <summary>
        /// запрос обновления статусов исходящих ранее созданных счетов-фактур
        /// </summary>
        /// <param name="sntQueryUpdatesResponse">ответ</param>
        /// <param name="_from">дата, начиная с которой запрашиваются обновления</param>
        /// <param name="_direction">направление счетов-фактур</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool queryUpdate(out SntQueryUpdatesResponse sntQueryUpdatesResponse, DateTime _from, Direction _direction)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                // Direction.INBOUND maps to SntDirection.INBOUND, and any other value maps to
                // OUTBOUND. There is no limit and no dateFrom floor here. lastSntId is not
                // assigned, so the default of its type is sent while flagged as specified.
                SntQueryUpdatesRequest sntQueryUpdatesRequest = new SntQueryUpdatesRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    directionSpecified = true,
                    direction = _direction == Direction.INBOUND ? SntDirection.INBOUND : SntDirection.OUTBOUND,
                    lastEventDate = _from,
                    lastSntIdSpecified = true,
                };
                try
                {
                    sntQueryUpdatesResponse = getServiceClient().queryUpdate(sntQueryUpdatesRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntQueryUpdatesResponse = null;
                    return false;
                }
            }
            else
            {
                // Only this overload logs and shows a message when the session can't be opened;
                // the other methods just return false in that case.
                SessionDataManagerFacade.WriteLog("Не удалось открыть сессию");
                SessionDataManagerFacade.ShowMessage("Не удалось открыть сессию");
                sntQueryUpdatesResponse = null;
                return false;
            }
        }

        /// <summary>
        /// запрос истории изменений ранее созданного счета-фактуры
        /// </summary>
        /// <param name="sntHistoryQueryByIdResponse">ответ</param>
        /// <param name="_idList">массив  id счетов-фактур</param>
        /// <returns>true - всё прошло успешно, false - не прошло</returns>
        public static bool querySntHistoryById(out SntHistoryQueryByIdResponse sntHistoryQueryByIdResponse, long[] _idList)
        {
            if (SessionServiceOperationsFacade.StartSession())
            {
                SntHistoryQueryByIdRequest sntHistoryQueryByIdRequest = new SntHistoryQueryByIdRequest();
                sntHistoryQueryByIdRequest.sessionId = SessionDataManagerFacade.getSessionId();
                sntHistoryQueryByIdRequest.idList = _idList;
                try
                {
                    // Same pattern as QuerySntById, with its own request type, returning the
                    // change history of the given ids.
                    sntHistoryQueryByIdResponse = getServiceClient().querySntHistoryById(sntHistoryQueryByIdRequest);
                    return true;
                }
                catch (Exception e)
                {
                    SessionDataManagerFacade.ShowMessage(e.Message);
                    sntHistoryQueryByIdResponse = null;
                    return false;
                }
            }
            sntHistoryQueryByIdResponse = null;
            return false;
        }

        /// <summary>
        /// Drops the cached client, so the next call to any method here rebuilds it from the
        /// current configuration.
        /// </summary>
        internal static void Clear()
        {
            serviceClient = null;
        }
    }
}
