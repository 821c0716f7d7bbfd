namespace WarehouseProEDIConnector.Models.Data
{
    using System.Net;

    /// <summary>
    /// Represents Http request result.
    /// </summary>
    public class RequestResult
    {
        /// <summary>
        /// Gets or sets the HTTP status code.
        /// </summary>
        /// <value>
        /// The HTTP status code.
        /// </value>
        public HttpStatusCode StatusCode { get; set; }

        /// <summary>
        /// Gets or sets the status description.
        /// </summary>
        /// <value>
        /// The status description.
        /// </value>
        public string StatusDescription { get; set; }

        /// <summary>
        /// Gets or sets the content.
        /// </summary>
        /// <value>
        /// The content.
        /// </value>
        public string Content { get; set; }

        /// <summary>
        /// Gets or sets the session (cookies).
        /// </summary>
        /// <value>
        /// The session.
        /// </value>
        public string Session { get; set; }
    }
}
