/*
 * Runs an HTTP server on one port and routes each request by path to CRPTContext, then writes the
 * JSON it produces. StartAsync creates and starts an HttpListener and runs the accept loop of
 * HandleIncomingConnections on a background task. For each request, ProcessRequest calls
 * GetRequestResult, which picks an endpoint through ParseEndpoint and fills a RequestResult and
 * RootModel; ProcessRequest then writes the status, headers and body. OnStatusChanged reports
 * RUNNING, IDLE, BUSY and STOPPED to the owner. Stop clears the loop flag and closes the listener.
 */
using TelbebexUtilityCenter.Managers.Wrappers;
using System;
using System.Net;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using WarehouseProCRPTConnector.Application.Models;
using WarehouseProCRPTConnector.Context;
using WarehouseProCRPTConnector.Events;
using WarehouseProCRPTConnector.Extensions;
using WarehouseProCRPTConnector.Helpers;

namespace WarehouseProCRPTConnector
{
    internal class Listener
    {
        /// <summary>
        /// Created anew by each StartAsync call and null before the first one, which is why Stop
        /// uses ?. on it.
        /// </summary>
        private HttpListener listener;
        public delegate void OnStatusChangedHandler(object sender, StatusChangedEventArgs e);
        public event OnStatusChangedHandler OnStatusChanged;
        private readonly string m_URL;
        private readonly CRPTContext m_CRPTContext;
        internal string CertificatePassword { get; set; }
        internal string CertificatePath { get; set; }
        internal bool UseHttps { get; set; }
        private readonly IServerLogManager _serverLogManager;

        /// <summary>
        /// Loop condition for HandleIncomingConnections; StartAsync sets it and Stop clears it.
        /// </summary>
        private bool m_RunServer = true;

        /// <summary>
        /// Only stores the dependencies and builds the prefix from the port; nothing listens until
        /// StartAsync.
        /// </summary>
        public Listener(IServerLogManager serverLogManager, CRPTContext crptcontext, int port)
        {
            _serverLogManager = serverLogManager;
            m_CRPTContext = crptcontext;
            m_URL = $"http://+:{port}/";
        }

        // Handle the connections from the clients
        private async Task HandleIncomingConnections()
        {
            try
            {
                // These are process-wide ServicePointManager settings for outgoing connections,
                // not for this listener, which serves plain http.
                System.Net.ServicePointManager.Expect100Continue = true;
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
                while (m_RunServer)
                {
                    // Raise a running state to IDLE
                    OnStatusChanged?.Invoke(this, new StatusChangedEventArgs(TelbebexUtilityCenter.ServerActiveState.IDLE));
                    // Wait for the client's request
                    Task<HttpListenerContext> t = listener.GetContextAsync();
                    // Blocks the background thread until a client request arrives or the listener
                    // is closed.
                    t.Wait();
                    // Continue when the client sends a request
                    HttpListenerContext listenerContext = t.Result;
                    // StartNew wraps the async method, so the await only waits for the outer task.
                    // ProcessRequest runs up to its first await before the loop accepts the next
                    // request, which means writing one response can overlap with handling the next
                    // request.
                    await Task.Factory.StartNew(() => ProcessRequest(listenerContext));
                }
            }
            catch (OperationCanceledException)
            {
                // this exception is raised when cancelation is requested while waiting for a request
            }
            catch (ObjectDisposedException)
            {
                // this exception is raised when the listener is disposed while waiting for a request
            }
            finally
            {
                // Whichever way the loop ends, Stop runs and raises STOPPED, which the owner
                // answers by calling StopWorking.
                Stop();
            }
        }

        // Perform the client's request
        private async Task ProcessRequest(HttpListenerContext listenerContext)
        {
            OnStatusChanged?.Invoke(this, new StatusChangedEventArgs(TelbebexUtilityCenter.ServerActiveState.BUSY));
            // Gives handler code on this thread fixed formatting, with . as the decimal separator
            // and dd.MM.yyyy short dates.
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture("bg-BG");

            RequestResult requestResult = new RequestResult { AdditionalHeaders = new System.Collections.Generic.Dictionary<string, string>() };
            // Stays empty on a 404, so that reply goes out with no body.
            byte[] data = new byte[0];
            HttpListenerResponse resp = listenerContext.Response;
            requestResult = GetRequestResult(listenerContext);
            // A 404 sends no body, content type or CORS headers, even though GetRequestResult
            // built an error JSON; GET /foo, for example, returns a bare 404.
            if (requestResult.StatusCode != HttpStatusCode.NotFound)
            {
                data = Encoding.UTF8.GetBytes(requestResult.Response);
                _serverLogManager.WriteHtmlArea("Response: " + requestResult.Response, false);
                resp.ContentType = "application/json";
                // Browser pages from any origin may call the endpoints with these methods and
                // headers.
                resp.Headers["Access-Control-Allow-Methods"] = "GET, POST, PUT";
                resp.Headers["Access-Control-Allow-Origin"] = "*";
                resp.Headers["Access-Control-Allow-Headers"] = "Origin, X-Requested-With, Content-Type, Accept";
            }

            resp.StatusCode = (int)requestResult.StatusCode;
            resp.ContentEncoding = Encoding.UTF8;
            resp.Headers["Server"] = $@"Telbebex Utility Center CRPT Connector";

            // Copied after the defaults, so a handler's header replaces a default of the same
            // name.
            foreach (var header in requestResult.AdditionalHeaders)
            {
                resp.Headers[header.Key] = header.Value;
            }

            // Preflight requests get an empty body and status 200 whatever the handler returned.
            // OPTIONS /check-code keeps the CORS headers set above, but OPTIONS /foo gets 200
            // without them, because the 404 branch skipped those headers.
            if (listenerContext.Request.HttpMethod == "OPTIONS")
            {
                data = Encoding.UTF8.GetBytes("");
                resp.StatusCode = 200;
            }

            // HttpListenerResponse needs the length set before the first write to the output
            // stream.
            resp.ContentLength64 = data.Length;
            if (resp.OutputStream.CanWrite)
            {
                await resp.OutputStream.WriteAsync(data, 0, data.Length);
            }
            
            // Sends the response and releases the request context.
            resp.Close();
        }

        /// <summary>
        /// Starts from a 400 "Unprocessable request." reply, so a path that sets nothing still
        /// answers. Unknown paths get 404, and the three known endpoints go to CRPTContext. Any
        /// exception becomes 500, with ex.ToString() as the message, so the reply includes the
        /// stack trace.
        /// </summary>
        private RequestResult GetRequestResult(HttpListenerContext listenerContext)
        {
            RequestResult requestResult = new RequestResult { AdditionalHeaders = new System.Collections.Generic.Dictionary<string, string>() };
            RootModel rootModel = new RootModel();
            requestResult.StatusCode = HttpStatusCode.BadRequest;
            requestResult.Response = rootModel.ResponseWithError(ErrorCodes.UnknownError, "Unprocessable request.");
            try
            {
                HttpListenerRequest request = listenerContext.Request;
                APIEndpoint endpoint = ParseEndpoint(request.Url.AbsolutePath);
                switch (endpoint)
                {
                    case APIEndpoint.Unknown:
                        requestResult.StatusCode = HttpStatusCode.NotFound;
                        requestResult.Response = rootModel.ResponseWithError(ErrorCodes.InvalidEndpoint, "Endpoint not found: " + request.Url.AbsolutePath + ".");
                        break;
                    case APIEndpoint.Base:
                        // Passed by ref because RequestResult is a struct; without ref, the
                        // handler's status and body would be lost.
                        m_CRPTContext.ProcessBase(request, ref requestResult, ref rootModel);
                        break;
                    case APIEndpoint.CheckCode:
                        m_CRPTContext.ProcessCheckCode(request, ref requestResult, ref rootModel);
                        break;
                    case APIEndpoint.AttachToTap:
                        m_CRPTContext.ProcessAttachToTap(request, ref requestResult, ref rootModel);
                        break;
                    default:
                        requestResult.StatusCode = HttpStatusCode.BadRequest;
                        requestResult.Response = rootModel.ResponseWithError(ErrorCodes.UnknownError, "Unprocessable request.");
                        break;
                }
            }
            catch (Exception ex)
            {
                requestResult.StatusCode = HttpStatusCode.InternalServerError;
                requestResult.Response = rootModel.ResponseWithError(ErrorCodes.InternalError, ex.ToString());
            }

            return requestResult;
        }

        /// <summary>
        /// The prefix checks ignore case, while the root path must equal "/" exactly.
        /// "/Check-Code/1" and "/check-codes" both map to CheckCode, "/attach-to-tap" maps to
        /// AttachToTap, "/" maps to Base, and "/base" maps to Unknown.
        /// </summary>
        private APIEndpoint ParseEndpoint(string absolutePath)
        {
            if (absolutePath.ToLower().StartsWith("/check-code"))
                return APIEndpoint.CheckCode;
            if (absolutePath.ToLower().StartsWith("/attach-to-tap"))
                return APIEndpoint.AttachToTap;
            if (absolutePath.Equals("/"))
                return APIEndpoint.Base;
            else
                return APIEndpoint.Unknown;
        }

        /// <summary>
        /// Returns without waiting for the loop. listener.Start throws here if the prefix cannot be
        /// bound, and the owner's StartListener catches that. RUNNING is raised before the loop
        /// begins.
        /// </summary>
        internal void StartAsync()
        {
            this.m_RunServer = true;
            this.listener = new HttpListener();
            listener.Prefixes.Add(m_URL);
            listener.Start();
            this.OnStatusChanged?.Invoke(this, new StatusChangedEventArgs(TelbebexUtilityCenter.ServerActiveState.RUNNING));

            // The loop holds a thread-pool thread for as long as the server runs, blocking on the
            // async method's result.
            Task.Factory.StartNew(() => HandleIncomingConnections().GetAwaiter().GetResult());
        }
        
        /// <summary>
        /// Closing the listener ends a pending wait for a request. If that wait then fails, the
        /// loop's finally calls Stop a second time and STOPPED is raised again. The owner
        /// unsubscribes before calling Stop, so it does not see that second event.
        /// </summary>
        internal void Stop()
        {
            m_RunServer = false;
            listener?.Close();
            this.OnStatusChanged?.Invoke(this, new StatusChangedEventArgs(TelbebexUtilityCenter.ServerActiveState.STOPPED));
        }
    }
}
