/*
 * Defines the shared base for EDI clients: concrete subclasses supply the network exchange, login,
 * archiving and every document operation, while this class supplies URL building and optional
 * logging. A call flows through OpenConnection, which turns an endpoint and parameters into a new
 * HttpWebRequest stored in Request, with RequestUri kept alongside. BaseAddress must be set before
 * OpenConnection, because the endpoint is resolved relative to it. The public properties hold the
 * request, response and document state that the overriding members share between calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using WarehouseProEDIConnector.Enums;
using WarehouseProEDIConnector.Models.Data;

namespace WarehouseProEDIConnector.Client
{
    public abstract class EDIClientBase : IEDIClient
    {
        //--------------------------------------------------------------------------
        // ABSTRACTS
        //--------------------------------------------------------------------------
        public abstract string LastError { get; }

        public abstract void SendRequest(string ContentType, string Accept = "", byte[] PostByteArray = null);

        public abstract Models.Data.RequestResult ReadResponse(Encoding en);

        public abstract LoginState LogIn();

        public abstract LoginState LogOut();

        public abstract void ArchiveExchangeFolder();

        public abstract override string ToString();

        //---------------
        // STANDARD
        public RequestResult Response = new Models.Data.RequestResult();
        public string NewDocumentID { get; set; }
        public List<Models.Data.DocumentModel> DocumentsList { get; set; }

        public Models.Data.DocumentModel Document { get; set; }

        //--------------------------------------------------------------------------
        // PROPERTIES
        //--------------------------------------------------------------------------
        public Uri BaseAddress { get; set; }
        /// <summary>
        /// Set by OpenConnection to BaseAddress combined with the endpoint, without the query
        /// string.
        /// </summary>
        public Uri RequestUri { get; set; }
        public StreamReader Reader { get; set; }
        /// <summary>
        /// Replaced by a fresh request on every OpenConnection call, so state from a previous call
        /// is not carried over.
        /// </summary>
        public HttpWebRequest Request { get; set; }
        public string PostData { get; set; }
        public byte[] PostByteArray { get; set; }
        public Stream DataStream { get; set; }
        //--------------------------------------------------------------------------
        // API'S METHODS
        //--------------------------------------------------------------------------

        //---------------
        // STANDARD
        // LIST of bills
        public abstract void GetListOfAccounts();

        public abstract void GetListAllEmployee();

        /// <summary>
        /// Default page is 1, matching IEDIClient.
        /// </summary>
        public abstract MethodResult GetAllDocumentsByEventsList(Models.Data.General.EDocumentStatus status, bool onlyFormalized, DateTime dateFrom, DateTime dateTo, bool onlyLabeled = false, int CurrentPage = 1, int PageSize = 20);

        public abstract bool GetAllDocumentsByDirectionList();



        public abstract bool CreateNewDocument();

        public abstract bool AddAttachment();

        /// <summary>
        /// Удалить документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        public abstract bool DeleteDocument(string UUID);

        /// <summary>
        /// Скрыть документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        public abstract bool HideDocument(string UUID);


        /// <summary>
        /// Восстановить документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        public abstract bool RestoreDocument(string UUID);

        public abstract MethodResult ReadDocument(string UUID);

        public abstract bool PrepareAction(string UUID);

        public abstract bool ExecuteAction(string UUID);

        //---------------
        // INFO
        public abstract MethodResult GetInfoByContragent(ref Models.Data.General.SCompany partner, string partner_id = "", string INN = "",
                                                         string KPP = "", string OGRN = "");

        //---------------
        // ACTIONS

        public abstract MethodResult AcceptDocument(string UUID, bool signedUPD = false);

        public abstract MethodResult RejectDocument(string UUID, string reason);


        //--------------------------------------------------------------------------
        // ANCHORS
        //--------------------------------------------------------------------------
        public virtual void OpenConnection(string Endpoint, string method, IDictionary<string, string> parameters = null)
        {
            // Runs first because it may replace a null parameters with an empty dictionary.
            var query = PrepareParameters(ref parameters);

            RequestUri = new Uri(BaseAddress, Endpoint);
            // The "?" is appended even when the query is empty, so a call with no parameters
            // yields a URL ending in a bare "?".
            Request = (HttpWebRequest)HttpWebRequest.Create(RequestUri?.ToString() + "?" + query);
            // A null method throws here.
            Request.Method = method.ToUpper();
            // The user agent carries the application version, so each request identifies the
            // running build.
            Request.UserAgent = "Telbebex Utility Center/" + TelbebexUtilityCenter.GlobalData.Version;
        }

        /// <summary>
        /// Builds a URL query string. Values are percent-escaped with Uri.EscapeDataString and keys
        /// are inserted as given. Because the dictionary is passed by ref, a null argument is
        /// replaced with an empty dictionary that the caller sees afterward. For example, {"a": "x
        /// y", "b": "1"} becomes "a=x%20y&amp;b=1", in the dictionary's enumeration order. A null
        /// value makes EscapeDataString throw.
        /// </summary>
        public string PrepareParameters(ref IDictionary<string, string> pars)
        {
            string query = string.Empty;

            if (pars == null)
                pars = new Dictionary<string, string>();

            if (pars.Count > 0)
            {
                foreach (var kvp in pars)
                {
                    query += kvp.Key + "=" + Uri.EscapeDataString(kvp.Value) + "&";
                }

                // Each pair was followed by '&', so the trailing separator is removed; an empty
                // dictionary skips this block and returns an empty string.
                query = query.TrimEnd('&');
            }

            return query;
        }


        /// <summary>
        /// Writes to the logger only when Common.ExtendedLog is on; otherwise the text is dropped.
        /// </summary>
        public virtual void LogRes(string str)
        {
            if (Common.ExtendedLog)
            {
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, str);
            }
        }

        /// <summary>
        /// Composes a multi-line entry in a fixed order: status code, description, content,
        /// session. Null parts are skipped, and the status code is always written. The extra "\n"
        /// after most parts leaves a blank line between them.
        /// </summary>
        public virtual void LogRes(RequestResult res)
        {
            if (Common.ExtendedLog && res != null)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(res.StatusCode + "\n");

                if (res.StatusDescription != null)
                    sb.AppendLine(res.StatusDescription + "\n");

                if (res.Content != null)
                    sb.AppendLine(res.Content);

                if (res.Session != null)
                    sb.AppendLine(res.Session + "\n");

                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, sb.ToString());
            }
        }
    }
}
