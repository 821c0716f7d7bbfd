/*
 * Talks to the CRPT server over HttpWebRequest in two flows: login and code lookup. To log in, it
 * fetches a string to sign, signs it with a certificate and exchanges the Base64 signature for a
 * bearer token. To look up a label code, it sorts the code as a unit, a block or unlabeled. Each
 * request opens through OpenConnection, sends its body through SendRequest or a direct stream
 * write, and reads the reply with ReadResponse, which fills the shared Response object. The token
 * is kept on the client and added to later requests by SendRequest. Failures come back as
 * MethodResult and as the Error text exposed through LastError.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Windows.Forms;
using TelbebexUtilityCenter.Managers;
using WarehouseProEDIConnector.Enums;
using WarehouseProEDIConnector.Helpers;
using WarehouseProEDIConnector.Models;
using WarehouseProEDIConnector.Models.CRPT.Request;
using WarehouseProEDIConnector.Models.CRPT.Response;
using WarehouseProEDIConnector.Models.Data;
using WarehouseProEDIConnector.Models.Data.General;
namespace WarehouseProEDIConnector.Client
{
    /// <summary>
    /// Reuses the Request, Response, PostByteArray and DataStream members of the base class for
    /// every call, so each call overwrites what the previous one left there; read a result before
    /// starting the next request.
    /// </summary>
    public class CRPTClient : EDIClientBase
    {
        /// <summary>
        /// Ошибка возникающая при отправке строки запроса 
        /// </summary>
        private String Error;

        /// <summary>
        /// Текущий iD токена авторизации
        /// </summary>
        public String Token { get; set; }
        private String XMLString { get; set; }
        DateTime TokenIsValidTo { get; set; }
        /// <summary>
        /// Holds the message from the latest operation. GetToken, GetDataToSign and ReadDocument
        /// set it to null on entry, so a null after a failure means no message could be taken from
        /// the reply.
        /// </summary>
        public override string LastError
        {
            get
            {
                return Error;
            }
        }
        public CRPTClient() : base()
        {
            // Uses Common.CRPTAddress when it is non-empty and falls back to the built-in host
            // otherwise; the request paths used below are relative to this address.
            BaseAddress = new Uri(Common.CRPTAddress.Length > 0 ? Common.CRPTAddress : "https://ismotp.crptech.ru");
        }

        public override void SendRequest(String ContentType = "", String Accept = "", Byte[]PostByteArray = null)
        {
            LogRes("Request:" + Request.RequestUri.AbsoluteUri);
            // The empty-string defaults leave ContentType and Accept as they already were on
            // Request, so callers pass only the headers they need.
            if (ContentType != String.Empty)
                Request.ContentType = ContentType;
            if (Accept != String.Empty)
                Request.Accept = Accept;
            // Adds the bearer header only once a token exists, so requests sent before a
            // successful login go out without it. The log line masks the token value.
            if (Token != null)
            {
                Request.Headers.Add("Authorization", "Bearer " + Token);
                LogRes("Token: ***");
            }
            // ContentLength has to be set before GetRequestStream, because HttpWebRequest rejects
            // header changes once the request stream is open. The body is logged as UTF-8 text
            // before sending.
            if (PostByteArray != null)
            {
                LogRes("Body:" + Encoding.UTF8.GetString(PostByteArray));
                Request.ContentLength = PostByteArray.Length;
                DataStream = Request.GetRequestStream();
                DataStream.Write(PostByteArray, 0, PostByteArray.Length);
                DataStream.Close();
            }
        }

        public override RequestResult ReadResponse(Encoding encoding)
        {
            try
            {
                // GetResponse throws WebException for 4xx and 5xx replies, so this block only sees
                // successful statuses. The body is decoded with the encoding the caller chose.
                using (var response = Request.GetResponse() as HttpWebResponse)
                {
                    HttpWebResponse rawResponse = response;
                    string encodedString;
                    using (StreamReader rawStreamReader = new StreamReader(response.GetResponseStream(), encoding))
                    {
                        rawStreamReader.Peek();
                        encodedString = rawStreamReader.ReadToEnd();
                        this.Response.StatusCode = rawResponse.StatusCode;
                        this.Response.StatusDescription = "Status Description = " + rawResponse.StatusDescription + "\n\r";
                        this.Response.Content = encodedString;
                    }
                }
            }
            catch (WebException webException)                                                               //обработка исключения конструкцией чтения результат
            {                                                                                               //исполнения в любом случае
                // ProtocolError means the server did answer. Its status and body are copied into
                // Response, so callers can read server error JSON the same way as a success reply.
                if (webException.Status == WebExceptionStatus.ProtocolError)
                {
                    using (var rawResponse = webException.Response)
                    {
                        HttpWebResponse err = (HttpWebResponse)rawResponse;
                        try
                        {
                            Reader = new StreamReader(rawResponse.GetResponseStream());
                            using (Reader)
                            {
                                this.Response.StatusCode = err.StatusCode;
                                this.Response.StatusDescription = "Status Description = " + err.StatusDescription + "\n\r";
                                this.Response.Content = Reader.ReadToEnd();
                            }
                        }
                        catch (Exception e)
                        {
                            // If the error body cannot be read, the exception is only logged.
                            // Response keeps the values it held before this request.
                            Logger.RegisterMessage(this, e);
                        }
                    }
                }
                // DNS, TLS, timeout and connection failures give no server response, so the status
                // is set to BadRequest to keep callers on their error path. The description ends up
                // empty because the second assignment overwrites the first.
                if (webException.Status != WebExceptionStatus.ProtocolError)
                {
                    this.Response.StatusCode = HttpStatusCode.BadRequest;
                    this.Response.Content = string.Empty;
                    this.Response.StatusDescription = "Status Description = " + webException.ToString() + "\n\r";
                    this.Response.StatusDescription = string.Empty;

                }
            }
            // Every WebException status is handled by one of the branches above.
            return Response;
        }


        public override LoginState LogIn()
        {
            // Reduces the result of GetToken to a LoginState; the error text stays available
            // through LastError.
            if (GetToken().Success)
                return LoginState.Success;
            else
                return LoginState.Failed;
        }

        /// <summary>
        /// Получить подписанный Токен 
        /// </summary>
        /// <returns></returns>
        MethodResult GetToken()
        {
            Error = null;
            // Login runs in two round trips: GetDataToSign fetches a UUID and a string, then
            // RequestAuth posts the signature of that string with the same UUID. A failure in the
            // first step skips signing entirely.
            MethodResult result = GetDataToSign();
            if (result.Success)
            {
                AuthKey _signInAuth = (AuthKey)result.Result;
                // The string is signed as its UTF-8 bytes, and the signature is sent
                // Base64-encoded.
                Byte[] Signature = X509.MakeSignature(System.Text.Encoding.UTF8.GetBytes(_signInAuth.Data));
                // A null signature stops the login before any second request is made, and the
                // caller gets the fixed signing-error message.
                if (Signature==null)
                {
                    this.Error = "Ошибка при подписи строки для входа";
                    return new MethodResult()
                    {
                        Success = false,
                        Error = Error
                    };
                }
                
                Response = RequestAuth(Convert.ToBase64String(Signature), _signInAuth.UUID);
                // On OK only the status is logged, so the body carrying the token stays out of the
                // log. Other statuses log the whole response.
                if (Response.StatusCode == HttpStatusCode.OK)
                    LogRes("Response:" + Response.StatusCode.ToString());
                else
                    LogRes(Response);
                if (Response.StatusCode == HttpStatusCode.OK)
                {
                    // The token is stored on the client, which makes SendRequest attach it to
                    // every later request of this instance.
                    Token = JsonHelper.ToClass<Models.CRPT.Response.SimpleSignIn>(Response.Content).Token;
                    Logger.RegisterMessage(this, "\nToken received");
                    return new MethodResult
                    {
                        Success = true,
                        Result = Token
                    };
                }
                else
                {
                    ProcessResponseError(Response.Content);
                    return new MethodResult
                    {
                        Success = false,
                        Error = Error
                    };
                }
            }
            // Reached only when GetDataToSign failed. Its Error text, filled by
            // ProcessResponseError, is returned with a prefix that names the server reply.
            return new MethodResult
            {
                Success = false,
                Error = "Ответ сервера ЦРПТ:\n" + Error
            };
        }

        /// <summary>
        /// Метод для получения строки для подписания
        /// </summary>
        /// <returns></returns>
        private MethodResult GetDataToSign()
        {
            Error = null;
            String path = "/api/v3/true-api/auth/key";
            OpenConnection(path, "GET");
            Request.ContentType = "application/json";
            // The key reply is decoded as code page 1251, while the sign-in and code-lookup
            // replies are read as UTF-8.
            Response = ReadResponse(Encoding.GetEncoding(1251));
            LogRes(Response);
            if (Response.StatusCode == HttpStatusCode.OK)
            {
                // ответ из строки в обьект ответа
                return new MethodResult()
                {
                    Success = true,
                    Result = JsonHelper.ToClass<AuthKey>(Response.Content)
                };
            }
            else
            {
                // A non-OK reply is turned into Error text, either the message from the server
                // JSON or the raw body.
                ProcessResponseError(Response.Content);
                return new MethodResult
                {
                    Success = false,
                    Error = Error
                };
            };
        }

        /// <summary>
        /// Получение токена для авторизации
        /// </summary>
        /// <returns></returns>
        private RequestResult RequestAuth(String signature, String uuid )
        {
            // Both values go straight into the sign-in JSON body, so a null is rejected before any
            // connection is opened.
            if (signature == null)
                throw new ArgumentNullException("signature");

            if (uuid == null)
                throw new ArgumentNullException("uuid");

            //START установка параметров для запроса авторизации
            Models.CRPT.Request.SimpleSignIn request = new Models.CRPT.Request.SimpleSignIn()                                   // формирование обьекта токена запроса
            {
                UUID = uuid,
                Data = signature
            };
            String path = "/api/v3/true-api/auth/simpleSignIn";
            OpenConnection(path, "POST");
            // The body is written here directly instead of through SendRequest. Because of that,
            // no Authorization header is added and the body is not logged, which keeps the
            // signature out of the log.
            PostByteArray = Encoding.UTF8.GetBytes(JsonHelper.FromClass<Models.CRPT.Request.SimpleSignIn>(request));        // присвоение в обьекте тела запроса
            Request.ContentLength = PostByteArray.Length;                           // длина тела запроса
            Request.ContentType = "application/json; charset=utf-8";                // формат отправки и получения 
            DataStream = Request.GetRequestStream();
            DataStream.Write(PostByteArray, 0, PostByteArray.Length);
            DataStream.Close();
            return ReadResponse(Encoding.UTF8);
            //END установка параметров для запроса авторизации

        }
        public override LoginState LogOut()
        {
            throw new NotImplementedException();
        }

        public override void GetListOfAccounts()
        {
            throw new NotImplementedException();
        }

        public override void GetListAllEmployee()
        {
            throw new NotImplementedException();
        }

        public override MethodResult GetAllDocumentsByEventsList(Models.Data.General.EDocumentStatus status, bool onlyFormalized, DateTime dateFrom, DateTime dateTo, bool onlyLabeled = false, int CurrentPage = 0, int PageSize = 20)
        {
            throw new NotImplementedException();
        }

        public override bool GetAllDocumentsByDirectionList()
        {
            throw new NotImplementedException();
        }

        public override bool CreateNewDocument()
        {
            throw new NotImplementedException();
        }

        public override bool AddAttachment()
        {
            throw new NotImplementedException();
        }

        public override bool DeleteDocument(string UUID)
        {
            throw new NotImplementedException();
        }

        public override bool HideDocument(string UUID)
        {
            throw new NotImplementedException();
        }


        public override bool RestoreDocument(string UUID)
        {
            throw new NotImplementedException();
        }

        public override MethodResult ReadDocument(string UUID)
        {
            // Posts the code as a one-element JSON array and classifies the first entry in the
            // reply that has CisInfo. The MethodResult Error field is reused to carry the count of
            // codes as text.
            Error = null;
            String path = "/api/v3/true-api/cises/info";
            OpenConnection(path, "POST");
            // Double quotes inside the code are escaped so the array stays valid JSON. For
            // example, ab"c becomes ["ab\"c"].
            PostByteArray = Encoding.UTF8.GetBytes("[\"" + UUID.Replace("\"", "\\\"") + "\"]");
            SendRequest("application/json;charset=UTF-8", "", PostByteArray);
            Response = ReadResponse(Encoding.UTF8);
            LogRes(Response);
            switch (Response.StatusCode)
            {
                case HttpStatusCode.OK:
                    List<InfoByLabelResponseSuccess> Infos = JsonHelper.ToClass<List<InfoByLabelResponseSuccess>>(Response.Content);
                    // Entries without CisInfo are skipped. If none has it, control reaches the
                    // break and the method returns the failure result with Error still null.
                    foreach (InfoByLabelResponseSuccess Info in Infos)
                        if (Info.CisInfo != null)
                        {
                            // For a LEVEL1 package the result is Block, with the first child code
                            // as DocumentID and the child count in Error. Three children give
                            // DocumentID = Child[0] and Error = "3". Without a child array the
                            // result is Block with an empty DocumentID and Error = "0".
                            if (Info.CisInfo.PackageType == "LEVEL1")
                            {
                                if(Info.CisInfo.Child!=null)
                                return new MethodResult()
                                {
                                    Success = true,
                                    Result = Common.LabelType.Block,
                                    DocumentID = Info.CisInfo.Child[0],
                                    Error = Info.CisInfo.Child.Length.ToString()
                                };
                                else
                                 return new MethodResult()
                                {
                                    Success = true,
                                    Result = Common.LabelType.Block,
                                    DocumentID = string.Empty,
                                    Error = "0"
                                };
                            }
                            // A UNIT is reported with the queried code itself as DocumentID and a
                            // count of "1".
                            if (Info.CisInfo.PackageType == "UNIT")
                                return new MethodResult()
                                {
                                    Success = true,
                                    Result = Common.LabelType.Unit,
                                    DocumentID = UUID,
                                    Error = "1"
                                };
                            // Any other package type is reported as NonLabeled, yet still with
                            // Success = true.
                            return new MethodResult()
                            {
                                Success = true,
                                Result = Common.LabelType.NonLabeled,
                                DocumentID = string.Empty,
                                Error = "1"
                            };
                        }
                    break;
                case HttpStatusCode.NotFound:
                    Logger.RegisterMessage(this, Response.Content);
                    // Each error entry becomes one line under the heading. Two entries give "Ответ
                    // ЦРПТ:\n<message1>: <cis1>\n<message2>: <cis2>".
                    List<InfoByLabelResponseError> ErrorModelList = JsonHelper.ToClass<List<InfoByLabelResponseError>>(Response.Content);
                    Error = "Ответ ЦРПТ:";
                    foreach (InfoByLabelResponseError Info in ErrorModelList)
                        Error = Error + "\n" + Info.ErrorMessage + ": " + Info.CisInfo.Cis;
                    break;
                default:
                    Logger.RegisterMessage(this, Response.Content);
                    // For any other status the caller gets a failure with no message; the body is
                    // only written to the log.
                    Error = null;
                    break;
            }
            // This is the common failure exit for NotFound, other statuses and an OK reply with no
            // usable entry. All three report NonLabeled with Success = false.
            return new MethodResult()
            {
                Error = Error,
                Success = false,
                Result = Common.LabelType.NonLabeled,
            };
        }

        public override bool PrepareAction(string UUID)
        {
            throw new NotImplementedException();
        }

        public override bool ExecuteAction(string UUID)
        {
            throw new NotImplementedException();
        }

        private void ProcessResponseError(String Content)
        {
            try
            {
                 // Prefers the Message field of the server error JSON. If parsing throws, or
                 // Message is null, Error falls back to the raw body, so it is only null when
                 // Content itself is null.
                 ErrorModel errorModel = JsonHelper.ToClass<ErrorModel>(Content);
                Error = errorModel.Message;
                if (Error != null)
                    return;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }
            Error = Content;
        }

        public override MethodResult GetInfoByContragent(ref SCompany partner, string partner_id = "", string INN = "", string KPP = "", string OGRN = "")
        {
            throw new NotImplementedException();
        }

        public override MethodResult AcceptDocument(string UUID, bool signedUPD = false)
        {
            throw new NotImplementedException();
        }

        public override MethodResult RejectDocument(string UUID, string reason)
        {
            throw new NotImplementedException();
        }
        public override void ArchiveExchangeFolder()
        {
            // Archiving is handed entirely to Common.MakeArchive with the "IN" argument.
            Common.MakeArchive("IN");
        }

        public override string ToString()
        {
            return "ЦРПТ клиент";
        }
    }
};
