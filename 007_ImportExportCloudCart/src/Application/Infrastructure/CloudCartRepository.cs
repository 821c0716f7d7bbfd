/*
 * Posts form-encoded requests to a CloudCart-style endpoint using connection settings (identifier,
 * password, base address) held in static properties shared by every caller, so they must be set
 * before SendRequest runs. SendRequest appends the endpoint name taken from the SyncType's
 * Description to the normalized base address and adds the credentials plus one type-specific
 * field. It then applies process-wide TLS settings and returns the raw response body as bytes.
 */
using ImportExportCloudCart.Application.Helpers;
using System;
using System.Collections.Specialized;
using System.Net;

namespace ImportExportCloudCart.Application.Infrastructure
{
    static class CloudCartRepository
    {
        private static string _webAddress;

        public static string APIIdentifier { get; set; }
        public static string Password { get; set; }
        public static string WebAddress
        {
            get
            {
                return _webAddress;
            }
            set
            {
                if (value != null && !value.ToLower().StartsWith("http"))
                {
                    value = "https://" + value;
                }
                if (value != null && !value.ToLower().EndsWith("/"))
                    value += "/";

                _webAddress = value;
            }
        }

        /// <summary>
        /// Method that is sends web requests to the webaddress
        /// </summary>
        /// <param name="type">Represents the type of the request</param>
        /// <param name="startIndex">Is the start index of the product if we are syncing only products</param>
        /// <param name="lastSync">The time from last sync</param>
        /// <param name="xml">XML data if exists</param>
        /// <returns></returns>
        internal static byte[] SendRequest(SyncType type, int startIndex = 0, double lastSync = 0, string xml = "")
        {
            // Falls back to the enum member's name when it has no Description attribute.
            string command = Common.GetDescription(type);
            string url = WebAddress + command + "?_disableRedirect=11278";
            var values = new NameValueCollection
            {
                { "identifier", APIIdentifier },
                { "password", Password }
            };

            // Each handled type adds exactly one extra form field; any other type throws here,
            // before any network call is made.
            switch (type)
            {
                case SyncType.GetAllProducts:
                    values["start_index"] = startIndex.ToString();
                    break;
                case SyncType.SyncOrders:
                    values["last_sync"] = lastSync.ToString();
                    break;
                case SyncType.UploadProducts:
                    values["xml"] = xml;
                    break;
                case SyncType.UploadStoreQuantities:
                    values["xml"] = xml;
                    break;
                case SyncType.SyncIds:
                    values["xml"] = xml;
                    break;
                case SyncType.UploadOpertionsUSN:
                    values["xml"] = xml;
                    break;
                default:
                    throw new ArgumentOutOfRangeException(nameof(type));
            }

            // ServicePointManager settings are global, so they also apply to every other
            // connection made later in the process.
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 |
                SecurityProtocolType.Tls12;

            using (var client = new WebClient())
            {
                // UploadValues sends an application/x-www-form-urlencoded POST and returns the
                // response body; an HTTP error status surfaces as a WebException.
                return client.UploadValues(url, "POST", values);
            }
        }

        /// <summary>
        /// Method used to check all the required fields
        /// </summary>
        private static void ValidationFields()
        {
            // Because the WebAddress setter prefixes any non-null value, WebAddress is empty only
            // when it was never set or was set to null.
            if (string.IsNullOrEmpty(APIIdentifier))
                throw new ArgumentNullException("Property 'APIIdentifier' can't be null.");
            if (string.IsNullOrEmpty(Password))
                throw new ArgumentNullException("Property 'Password' can't be null.");
            if (string.IsNullOrEmpty(WebAddress))
                throw new ArgumentNullException("Property 'WebAddress' can't be null.");
        }
    }
}
