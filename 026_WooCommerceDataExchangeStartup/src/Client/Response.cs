using System.Net;

namespace WooCommerceDataExchange.Client
{
    /// <summary>
    /// Result of one call of the shop's REST API: status, body, the page count of a list
    /// (X-WP-TotalPages) and the request that was sent.
    /// </summary>
    public class Response
    {
        public HttpStatusCode StatusCode { get; set; }
        public string StatusDescription { get; set; }
        public string RawResponse { get; set; } = string.Empty;
        public string TotalPages { get; set; }
        public string URL { get; set; }
        public string Method { get; set; }
        public string RequestBody { get; set; }
    }
}
