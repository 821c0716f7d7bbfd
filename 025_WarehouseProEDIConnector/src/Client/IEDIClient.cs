/*
 * Declares the contract that every EDI client in the connector implements. It covers session
 * control through LogIn and LogOut, listing, reading and changing documents, counterparty lookup,
 * and accepting or rejecting documents. It also includes the low-level request steps and logging.
 * Document, DocumentsList and NewDocumentID are settable properties, so document data can be read
 * and replaced between calls.
 */
using System;
using System.Collections.Generic;
using System.Text;
using WarehouseProEDIConnector.Enums;

namespace WarehouseProEDIConnector.Client
{
    public interface IEDIClient
    {
        string LastError { get; }

        string NewDocumentID { get; set; }

        List<Models.Data.DocumentModel> DocumentsList { get; set; }

        Models.Data.DocumentModel Document { get; set; }

        LoginState LogIn();

        LoginState LogOut();

        void ArchiveExchangeFolder();

        //---------------
        // LIST of bills
        Models.Data.MethodResult GetAllDocumentsByEventsList(Models.Data.General.EDocumentStatus status, bool onlyFormalized, DateTime dateFrom, DateTime dateTo, bool onlyLabeled = false, int currentPage = 1, int pageSize = 20);

        /// <summary>
        /// Reports success only as a bool, so any error detail has to be read from LastError.
        /// </summary>
        bool GetAllDocumentsByDirectionList();



        //---------------
        // INFO
        Models.Data.MethodResult GetInfoByContragent(ref Models.Data.General.SCompany partner, string partner_id = "", string INN = "",
                                                     string KPP = "", string OGRN = "");

        //---------------
        // ACTIONS

        Models.Data.MethodResult AcceptDocument(string UUID, bool signedUPD = false);

        /// <summary>
        /// Unlike the bool-returning operations, this and AcceptDocument return a MethodResult.
        /// </summary>
        Models.Data.MethodResult RejectDocument(string UUID, string reason);

        //---------------
        // STANDARD
        bool CreateNewDocument();

        bool AddAttachment();

        /// <summary>
        /// Удалить документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        bool DeleteDocument(string UUID);

        /// <summary>
        /// Скрыть документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        bool HideDocument(string UUID);


        /// <summary>
        /// Восстановить документ
        /// </summary>
        /// <param name="UUID">Идентификатор документа</param>
        /// <returns>Успешность операции</returns>
        bool RestoreDocument(string UUID);


        Models.Data.MethodResult ReadDocument(string UUID);

        bool PrepareAction(string UUID);

        bool ExecuteAction(string UUID);

        /// <summary>
        /// EDIClientBase implements this by building a new request from its base address, the
        /// endpoint and an escaped query string.
        /// </summary>
        void OpenConnection(string Endpoint, string Method, IDictionary<string, string> parms=null);

        void SendRequest(string ContentType, string Accept = "", byte[] PostByteArray = null);

        Models.Data.RequestResult ReadResponse(Encoding encoding);

        /// <summary>
        /// EDIClientBase writes both overloads only when extended logging is enabled.
        /// </summary>
        void LogRes(Models.Data.RequestResult res);
        void LogRes(string err);

        /// <summary>
        /// Listed so implementers must describe themselves; EDIClientBase redeclares it abstract to
        /// force an override.
        /// </summary>
        string ToString();
    }
}
