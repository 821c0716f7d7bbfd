/*
 * Sends JSON sales, buying and waiting-article data to a remote HTTP API and fetches catalog and
 * invoice data from it, returning each outcome as a Response instead of throwing on HTTP errors.
 * The constructor picks the base address and Basic token from the client ID, applies any
 * overrides, and normalizes the credentials. Each internal builder calls SendRequest, which has
 * OpenConnection fill the endpoint template and create the HttpWebRequest held in m_Request, then
 * writes any body. ReadResponse then sends that same request and reads its reply, so a builder's
 * two calls must run as a pair with no other request started between them.
 */
using EldaZo.Application.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace EldaZo.Application.Client
{
    public class MARSClient
    {
        #region CONSTANT
        private const string SERVER_ADDRESS_TEST = "https://api.sbx.mars.example/";
        private const string SERVER_ADDRESS_PRODUCTION = "https://api.mars.example/";

        /// <summary>
        /// Sent as is after "Basic " in every Authorization header; the constructor chooses which
        /// one applies.
        /// </summary>
        private const string TELBEBEX_BASE64_TOKEN_TEST = "<TEST_BASE64_TOKEN>";
        private const string TELBEBEX_BASE64_TOKEN_PRODUCTION = "<PRODUCTION_BASE64_TOKEN>";
        #endregion

        #region VARIABLES
        Uri m_RequestUri = null;
        /// <summary>
        /// Body bytes of the last request that carried data; ReadResponse copies them into
        /// RequestData for POST and PUT.
        /// </summary>
        byte[] m_PostByteArray;
        Stream m_DataStream;
        StreamReader m_Reader;
        /// <summary>
        /// Created by OpenConnection, then used by SendRequest and ReadResponse; it holds only the
        /// most recent request.
        /// </summary>
        HttpWebRequest m_Request = null;
        /// <summary>
        /// Always ends in a single slash, because every assignment trims trailing slashes and
        /// appends one.
        /// </summary>
        Uri m_BaseAddress;
        #endregion

        #region ReadOnly
        readonly string m_Country;
        readonly string m_ClientId;
        readonly string m_ApiKey;
        readonly string m_TelbebexToken;
        /// <summary>
        /// Chooses "true" or "false" for the {includeDownloaded} placeholder in the invoice list
        /// query.
        /// </summary>
        readonly bool m_IncludeDownloaded;
        #endregion

        #region Constructor
        public MARSClient(string clientId, string apiKey, string country, bool includeDownloaded = false, string serverAddress = "", string token = "")
        {
            // The ID is lowercased before the check, so a clientId beginning with "test" in any
            // case selects the test server and token; a null clientId throws here.
            if (clientId.ToLower().StartsWith("test"))
            {
                m_TelbebexToken = TELBEBEX_BASE64_TOKEN_TEST;
                m_BaseAddress = new Uri($"{SERVER_ADDRESS_TEST.TrimEnd('/')}/");
            }
            else
            {
                m_TelbebexToken = TELBEBEX_BASE64_TOKEN_PRODUCTION;
                m_BaseAddress = new Uri($"{SERVER_ADDRESS_PRODUCTION.TrimEnd('/')}/");
            }
            // The server's HTTPAddress and UserPassword settings, when given, name another
            // service and its token.
            if (!string.IsNullOrEmpty(serverAddress)) m_BaseAddress = new Uri($"{serverAddress.TrimEnd('/')}/");
            if (!string.IsNullOrEmpty(token)) m_TelbebexToken = token;

            // Removes the lowercase text "test", spaces and line breaks, so "test 123\r\n" becomes
            // "123" before it is put into URLs.
            this.m_ClientId = clientId.Replace("test", string.Empty).Replace(" ", string.Empty).Replace("\n", string.Empty).Replace("\r", string.Empty);

            // Only line breaks are removed from the key; spaces are kept.
            this.m_ApiKey = apiKey.Replace("\n", string.Empty).Replace("\r", string.Empty);

            // ServicePointManager settings are process-wide, so creating a client changes them for
            // every HttpWebRequest in the process and limits TLS to versions 1.1 and 1.2.
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

            this.m_Country = country;
            this.m_IncludeDownloaded = includeDownloaded;

        }
        #endregion

        #region Utils

        internal static string ByteToString(byte[] buff)
        {
            return Convert.ToBase64String(buff);
        }
        #endregion


        #region Connection
        /// <summary>
        /// Turns an endpoint template into the full request URI and creates the request with its
        /// method and Authorization header; no request is sent until GetRequestStream or
        /// GetResponse is called.
        /// </summary>
        private void OpenConnection(string endPoint, string method, Dictionary<string, string> parms = null)
        {
            if (parms == null)
            {
                parms = new Dictionary<string, string>();
            }

            string urlParams = string.Empty;

            // Each pair is appended as key then value, with no separator: {a:1, b:2} gives "/a1",
            // then "//a1b2", which is trimmed to "a1b2". SendRequest passes no parameters, so this
            // stays empty there.
            foreach (KeyValuePair<string, string> var in parms)
            {
                urlParams = $"/{urlParams}{var.Key}{var.Value}";
            }

            urlParams = urlParams.TrimStart('/');

            var endPointInfo = endPoint.Replace("{country}", this.m_Country).Replace("{apiKey}", this.m_ApiKey).Replace("{clientId}", this.m_ClientId);
            // The dates come from the local clock: startDate is ten days before now and endDate is
            // today, both as yyyy-MM-dd. The catalog version is always "0".
            endPoint = endPointInfo.Replace("{startDate}", DateTime.Now.AddDays(-10).ToString("yyyy-MM-dd")).
                                    Replace("{endDate}", DateTime.Now.ToString("yyyy-MM-dd")).
                                    Replace("{catalogVersion}", "0");

            if (this.m_IncludeDownloaded)
            {
                endPoint = endPoint.Replace("{includeDownloaded}", "true");
            }
            else
            {
                endPoint = endPoint.Replace("{includeDownloaded}", "false");
            }

            // Every endpoint starts with "/", so the combined URI keeps only the scheme and host
            // of the base address. Any brace placeholder left unreplaced makes string.Format throw
            // a FormatException.
            this.m_RequestUri = new Uri(this.m_BaseAddress, string.Format(endPoint + urlParams));

            this.m_Request = (HttpWebRequest)WebRequest.Create(this.m_RequestUri);
            this.m_Request.Method = method.ToUpper();
            this.m_Request.Headers.Add("Authorization", "Basic " + this.m_TelbebexToken);
        }
        #endregion

        #region Data Manipulation
        /// <summary>
        /// Sends m_Request and turns every reply into a Response. HTTP error statuses are read like
        /// successes instead of being thrown.
        /// </summary>
        private Response ReadResponse(HttpStatusCode expectedStatusCode)
        {
            // These defaults remain for any WebException status not handled below, such as a
            // timeout.
            Response finalRes = new Response
            {
                StatusCode = HttpStatusCode.InternalServerError,
                StatusDescription = "Internal Server Error",
                RawResponse = string.Empty,
                URL = this.m_Request.Address.ToString(),
                Method = this.m_Request.Method
            };

            try
            {
                // GetResponse is the call that actually sends the request and waits for the reply.
                using (HttpWebResponse resp = this.m_Request.GetResponse() as HttpWebResponse)
                {
                    HttpWebResponse httpWebResponse = resp;

                    using (StreamReader reader = new StreamReader(resp.GetResponseStream(), Encoding.UTF8))
                    {
                        finalRes.StatusCode = httpWebResponse.StatusCode;
                        finalRes.StatusDescription = $"Status Description = {httpWebResponse.StatusDescription}\r\n";
                        finalRes.RawResponse = reader.ReadToEnd();
                        // The WebHeaderCollection indexer returns null when a header is absent, so
                        // these fields can be null.
                        finalRes.TotalResources = httpWebResponse.Headers["X-WP-Total"];
                        finalRes.TotalPages = httpWebResponse.Headers["X-WP-TotalPages"];
                    }
                }
            }
            catch (WebException ex)
            {
                // ProtocolError means the server answered with an error status; its body is read
                // the same way as a successful one.
                if (ex.Status == WebExceptionStatus.ProtocolError)
                {
                    WebResponse resp = ex.Response;
                    using (resp)
                    {
                        HttpWebResponse httpWResp = (HttpWebResponse)resp;

                        // Any failure while reading the error body is swallowed, keeping whatever
                        // fields were already set.
                        try
                        {
                            m_Reader = new StreamReader(resp.GetResponseStream(), Encoding.UTF8);
                            using (this.m_Reader)
                            {
                                finalRes.StatusCode = httpWResp.StatusCode;
                                finalRes.StatusDescription = $"Status Description = {httpWResp.StatusDescription}\r\n";
                                finalRes.RawResponse = this.m_Reader.ReadToEnd();
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }

                if (ex.Status == WebExceptionStatus.NameResolutionFailure)
                {
                    // Status 0 marks a host that could not be resolved, so no request reached a
                    // server.
                    finalRes.StatusCode = 0;
                    finalRes.StatusDescription = $"Status Description = {ex.ToString()}\r\n";
                    finalRes.RawResponse = string.Empty;
                }

                if (ex.Status == WebExceptionStatus.TrustFailure)
                {
                    // 526 is used for a failed TLS certificate check; the exception text goes into
                    // the description.
                    finalRes.StatusCode = (HttpStatusCode)526;
                    finalRes.StatusDescription = $"Status Description = {ex.ToString()}\r\n";
                    finalRes.RawResponse = string.Empty;
                }
            }

            // Exceptions that are not WebExceptions are not caught above and reach the caller
            // before this point.
            if (finalRes.Method == "POST" || finalRes.Method == "PUT")
            {
                if (this.m_PostByteArray != null)
                {
                    finalRes.RequestData = Encoding.UTF8.GetString(this.m_PostByteArray);
                }
            }

            return finalRes;
        }
        #endregion

        #region Common Request Builders
        /// <summary>
        /// Each POST builder sends data as a JSON body and returns the Response whatever its
        /// status, so callers must check StatusCode themselves.
        /// </summary>
        internal Response PostSaleEvent(string data)
        {
            this.SendRequest("POST", "/epos-trader-ingestion/sales/country/{country}/apiKey/{apiKey}/clientId/{clientId}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response PostAggregatedCategorySale(string data)
        {
            this.SendRequest("POST", "/epos-trader-ingestion/sales/country/{country}/category/apiKey/{apiKey}/clientId/{clientId}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response PostAggregatedSale(string data)
        {
            this.SendRequest("POST", "/epos-trader-ingestion/sales/country/{country}/aggregated/apiKey/{apiKey}/clientId/{clientId}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response PostAggregatedPayment(string data)
        {
            this.SendRequest("POST", "/epos-trader-ingestion/sales/country/{country}/paymentType/apiKey/{apiKey}/clientId/{clientId}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response PostAggregatedBying(string data)
        {
            this.SendRequest("POST", "/epos-trader-ingestion/buying/country/{country}/apiKey/{apiKey}/clientId/{clientId}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response GetProductCatalog()
        {
            this.SendRequest("GET", "/epos-trader-catalog/catalog/country/{country}/apiKey/{apiKey}/clientId/{clientId}/catalogVersion/{catalogVersion}");
            return this.ReadResponse(HttpStatusCode.OK);
        }

        internal Response GetInvoicesList()
        {
            // The query string uses placeholders too; OpenConnection fills in the ten-day date
            // window and the includeDownloaded flag.
            this.SendRequest("GET", "/epos-trader-invoice/invoices/country/{country}/clientId/{clientId}/apiKey/{apiKey}?startDate={startDate}&endDate={endDate}&includeDownloaded={includeDownloaded}");
            return this.ReadResponse(HttpStatusCode.OK);
        }

        internal Response GetInvoiceByID(string documentId)
        {
            // The doubled braces keep {country}, {clientId} and {apiKey} as literal placeholders
            // for OpenConnection, while documentId is inserted directly.
            this.SendRequest("GET", $"/epos-trader-invoice/invoices/country/{{country}}/clientId/{{clientId}}/apiKey/{{apiKey}}/documentId/{documentId}");
            return this.ReadResponse(HttpStatusCode.OK);
        }

        internal Response ConfirmInvoice(string documentId)
        {
            // No data is passed, so SendRequest sets neither ContentLength nor ContentType and
            // writes no body.
            this.SendRequest("POST", $"/epos-trader-invoice/invoices/country/{{country}}/clientId/{{clientId}}/apiKey/{{apiKey}}/confirm/documentId/{documentId}");
            return this.ReadResponse(HttpStatusCode.Created);
        }

        internal Response SendWaitingArticle(string data)
        {
            this.SendRequest("POST", $"/epos-article-library/v1/{{country}}/waitingArticles/{{clientId}}/{{apiKey}}", data);
            return this.ReadResponse(HttpStatusCode.Created);
        }
        #endregion

        #region Request Methods
        /// <summary>
        /// The order matters: OpenConnection must create m_Request first, and ContentLength and
        /// ContentType must be set before GetRequestStream, because HttpWebRequest rejects header
        /// changes once the request has started.
        /// </summary>
        private void SendRequest(string method, string endPoint, string data = "")
        {
            this.OpenConnection(endPoint, method);
            if (!string.IsNullOrEmpty(data))
            {
                this.m_PostByteArray = Encoding.UTF8.GetBytes(data);
                this.m_Request.ContentLength = this.m_PostByteArray.Length;

                this.m_Request.ContentType = "application/json";

                this.m_DataStream = this.m_Request.GetRequestStream();
                this.m_DataStream.Write(this.m_PostByteArray, 0, this.m_PostByteArray.Length);
                // Closing the stream finishes the body; ReadResponse then calls GetResponse on the
                // same request.
                this.m_DataStream.Close();
            }
        }
        #endregion
    }
}
