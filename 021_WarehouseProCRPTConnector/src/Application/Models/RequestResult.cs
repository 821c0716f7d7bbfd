/*
 * Carries an HTTP status, a response body and extra headers from the endpoint handlers to
 * Listener. Because it is a struct, handlers receive it by ref so that their changes reach the
 * caller.
 */
using System.Collections.Generic;
using System.Net;

namespace WarehouseProCRPTConnector.Application.Models
{
    internal struct RequestResult
    {
        internal HttpStatusCode StatusCode { get; set; }
        internal string Response { get; set; }
        internal Dictionary<string, string> AdditionalHeaders { get; set; }
    }

}
