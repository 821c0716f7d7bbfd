/*
 * Wraps the InvoiceService SOAP calls in static methods that report success as a bool. Each call
 * first runs SessionServiceOperationsFacade.StartSession, then builds its request from the state
 * in SessionDataManagerFacade: the session id, the current or selected invoice ids, the reason,
 * the signature and the certificate. Every call goes through one shared client, built on first
 * use. A thrown exception is shown with ShowMessage and turned into false, and the queries hand
 * back their reply through an out parameter that stays null when they fail. The status changes
 * (revoke, decline, confirm) return true only when the reply lists no errors.
 */
using System;
using System.Linq;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.InvoiceService;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>
    /// The InvoiceService calls: invoices by date range, by id and by update, and the revoke,
    /// confirm and decline of invoices. Each call opens the session first; a failure is shown and
    /// the call returns false.
    /// </summary>
    internal static class InvoiceServiceOperationsFacade
    {
        /// <summary>
        /// Built once by getServiceClient and then reused by every call. The endpoint and limits
        /// from ConfigManagerFacade are read only at the moment the client is built.
        /// </summary>
        private static InvoiceServiceClient serviceClient;

        /// <summary>
        /// Builds a SOAP 1.1 text-over-HTTPS custom binding on the first call and returns the same
        /// client on every later call.
        /// </summary>
        private static InvoiceServiceClient getServiceClient()
        {
            if (serviceClient == null)
            {
                System.ServiceModel.EndpointAddress endpointAddress = new System.ServiceModel.EndpointAddress(ConfigManagerFacade.getInvoiceService_EndpointAddress());
                System.ServiceModel.Channels.CustomBinding binding = new System.ServiceModel.Channels.CustomBinding();
                System.ServiceModel.Channels.HttpsTransportBindingElement httpBindingElement = new System.ServiceModel.Channels.HttpsTransportBindingElement();
                // Both size limits come back as int.MaxValue. WCF needs MaxBufferSize to be no
                // larger than MaxReceivedMessageSize for buffered transfer, and equal values keep
                // that rule.
                httpBindingElement.MaxReceivedMessageSize = ConfigManagerFacade.getInvoiceService_MaxReceivedMessageSize();
                httpBindingElement.MaxBufferSize = ConfigManagerFacade.getInvoiceService_MaxBufferSize();
                httpBindingElement.MaxBufferPoolSize = ConfigManagerFacade.getInvoiceService_MaxBufferPoolSize();
                httpBindingElement.AllowCookies = ConfigManagerFacade.getInvoiceService_AllowCookies();
                System.ServiceModel.Channels.TextMessageEncodingBindingElement textMessageEncoding = new System.ServiceModel.Channels.TextMessageEncodingBindingElement();
                // Array and string quotas are raised to int.MaxValue, so long invoice bodies are
                // read whole; nesting deeper than 64 elements is still refused.
                System.Xml.XmlDictionaryReaderQuotas readerQuotas = new System.Xml.XmlDictionaryReaderQuotas();
                readerQuotas.MaxArrayLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxArrayLength();
                readerQuotas.MaxStringContentLength = ConfigManagerFacade.getInvoiceService_readerQuotasMaxStringContentLength();
                readerQuotas.MaxDepth = ConfigManagerFacade.getInvoiceService_readerQuotasMaxDepth();
                textMessageEncoding.ReaderQuotas = readerQuotas;
                // MessageVersion.Soap11 gives SOAP 1.1 envelopes with no WS-Addressing headers.
                textMessageEncoding.MessageVersion = System.ServiceModel.Channels.MessageVersion.Soap11;
                // A CustomBinding needs its transport element last, so the encoder is added before
                // the HTTPS transport; in the other order the channel cannot be built.
                binding.Elements.Add(textMessageEncoding);
                binding.Elements.Add(httpBindingElement);
                serviceClient = new InvoiceServiceClient(binding, endpointAddress);
            }
            return serviceClient;
        }

        /// <summary>The invoices of one direction whose dates lie in the range.</summary>
        internal static bool QueryInvoice(out QueryInvoiceResponse response, DateTime dateFrom, DateTime dateTo, Direction direction)
        {
            // The out parameter has to be assigned on every path, including the early return when
            // the session does not open.
            response = null;
            if (!SessionServiceOperationsFacade.StartSession())
                return false;
            try
            {
                // Any Direction other than INBOUND is sent as OUTBOUND.
                response = getServiceClient().queryInvoice(new QueryInvoiceRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    criteria = new Criteria { dateFrom = dateFrom, dateTo = dateTo, direction = direction == Direction.INBOUND ? InvoiceDirection.INBOUND : InvoiceDirection.OUTBOUND }
                });
                return true;
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>The current invoice (the one last sent or chosen) as the service has it.</summary>
        internal static bool QueryInvoiceById(out QueryInvoiceResponse response)
        {
            response = null;
            if (!SessionServiceOperationsFacade.StartSession())
                return false;
            try
            {
                // Asks for exactly one invoice, the current id. With no id set, that id is 0.
                response = getServiceClient().queryInvoiceById(new QueryInvoiceByIdRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    idList = new[] { SessionDataManagerFacade.getCurrentInvoiceId() }
                });
                return true;
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>The invoices of one direction changed since the given date and invoice, a block at a time.</summary>
        internal static bool QueryUpdates(out QueryInvoiceUpdateResponse response, DateTime lastEventDate, long lastInvoiceId, InvoiceDirection direction, int limit, bool lastInvoiceIdSpecified)
        {
            response = null;
            if (!SessionServiceOperationsFacade.StartSession())
                return false;
            try
            {
                // The Specified flags decide what XmlSerializer writes. With limit 0 or below,
                // limitSpecified is false and no limit element is sent, while limit 50 sends 50.
                // With lastInvoiceIdSpecified false, lastInvoiceId is left out whatever its value.
                response = getServiceClient().queryUpdates(new QueryInvoiceUpdateRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    direction = direction,
                    lastEventDate = lastEventDate,
                    lastInvoiceId = lastInvoiceId,
                    lastInvoiceIdSpecified = lastInvoiceIdSpecified,
                    limit = limit,
                    limitSpecified = limit > 0
                });
                return true;
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>Revokes the current invoice with the reason and its signature.</summary>
        internal static bool RevokeInvoiceById()
        {
            // Revoke acts on the current invoice only, while decline and confirm act on the whole
            // selected list.
            return ChangeStatus(r => getServiceClient().revokeInvoiceById(r), new[] { SessionDataManagerFacade.getCurrentInvoiceId() });
        }

        /// <summary>Declines the selected invoices with the reason and its signature.</summary>
        internal static bool declineInvoiceById()
        {
            return ChangeStatus(r => getServiceClient().declineInvoiceById(r), SessionDataManagerFacade.getSelectedIdList());
        }

        /// <summary>Confirms (accepts) the selected invoices.</summary>
        internal static bool confirmInvoiceById()
        {
            if (!SessionServiceOperationsFacade.StartSession())
                return false;
            try
            {
                // Confirm sends just the session and the ids: no reason, signature or certificate,
                // unlike ChangeStatus.
                return Accepted(getServiceClient().confirmInvoiceById(new QueryInvoiceByIdRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    idList = SessionDataManagerFacade.getSelectedIdList()
                }));
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>
        /// Shared by revoke and decline. The delegate picks the service operation, and the request
        /// is built the same way for both.
        /// </summary>
        private static bool ChangeStatus(Func<InvoiceIdWithReasonListRequest, InvoiceChangeStatusResponse> call, long[] ids)
        {
            if (!SessionServiceOperationsFacade.StartSession())
                return false;
            try
            {
                // Every id gets the same stored reason and signature. For ids {5, 7} the request
                // holds two entries that differ only in id. The certificate is read from its key
                // store right here, so a wrong path or pin throws and is shown like a service
                // failure.
                return Accepted(call(new InvoiceIdWithReasonListRequest
                {
                    sessionId = SessionDataManagerFacade.getSessionId(),
                    x509Certificate = SessionDataManagerFacade.getX509SignCertificate(),
                    idWithReasonList = ids.Select(id => new InvoiceIdSignatureReason
                    {
                        id = id,
                        reason = SessionDataManagerFacade.getReason(),
                        signature = SessionDataManagerFacade.getInvoiceSignatureIdWithReason()
                    }).ToArray()
                }));
            }
            catch (Exception e)
            {
                SessionDataManagerFacade.ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>True when the service reported no error; the errors are shown.</summary>
        private static bool Accepted(InvoiceChangeStatusResponse response)
        {
            // A null reply or an empty error list counts as accepted. Otherwise each error's text
            // goes on its own line of one message, and the result is false.
            if (response?.errorList == null || response.errorList.Length == 0)
                return true;
            SessionDataManagerFacade.ShowMessage(string.Join("\n", response.errorList.Select(e => e.text)));
            return false;
        }
    }
}
