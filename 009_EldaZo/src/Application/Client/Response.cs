/*
 * Carries the result of one HTTP call: its status, the raw reply body and paging totals as text,
 * plus the URL, method and data that were sent.
 */
using System.Net;

namespace EldaZo.Application.Client
{
    public class Response
    {
        public HttpStatusCode StatusCode { get; set; }
        public string StatusDescription { get; set; }
        public string RawResponse { get; set; }
        public string TotalResources { get; set; }
        public string TotalPages { get; set; }
        public string URL { get; set; }
        public string Method { get; set; }
        public string RequestData { get; set; }
    }
}
