/*
 * Calls a WooCommerce REST API. Each public method first calls SendRequest, which builds a fresh
 * request for its endpoint and writes any body as JSON. It then calls ReadResponse, which turns
 * whatever came back into a Response. The two steps share m_Request and m_PostByteArray, so
 * ReadResponse must follow its own SendRequest, and calls on one instance have to run one after
 * another. Errors from the web layer come back as a status in Response rather than as exceptions.
 */
using Newtonsoft.Json;
using System;
using System.IO;
using System.Net;
using System.Text;
using WooCommerceDataExchange.Models;

namespace WooCommerceDataExchange.Client
{
    /// <summary>
    /// The shop's WooCommerce REST API (wp-json/wc/v3) under the site's address, signed in with
    /// the REST key (consumer key and secret) by Basic authentication.
    /// </summary>
    public class WCClient
    {
        #region CONSTANT
        /// <summary>
        /// The trailing slash matters: new Uri(base, "orders") resolves to …/wc/v3/orders, but
        /// without the slash it would replace the last segment and give …/wc/orders.
        /// </summary>
        private const string API_PATH = "wp-json/wc/v3/";
        #endregion

        #region VARIABLES
        /// <summary>
        /// The request opened by the last SendRequest; ReadResponse reads it.
        /// </summary>
        HttpWebRequest m_Request = null;
        byte[] m_PostByteArray;
        #endregion

        #region ReadOnly
        readonly Uri m_BaseAddress;
        readonly string m_Authorization;
        #endregion

        /// <summary>How request bodies are written: what is not set (null) is left out, so that the shop keeps its value.</summary>
        public JsonSerializerSettings Settings { get; } = new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore };

        #region Constructor
        public WCClient(string siteAddress, string consumerKey, string consumerSecret)
        {
            // The API lies under the site's own path, e.g. https://shop.example/store/wp-json/wc/v3/.
            m_BaseAddress = new Uri($"{(siteAddress ?? string.Empty).Trim().TrimEnd('/')}/{API_PATH}");
            // Credentials are joined as "key:secret", encoded as UTF-8 and then in Base64: for
            // example, "ck:cs" becomes "Basic Y2s6Y3M=". The value is computed once and reused for
            // every request.
            m_Authorization = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes($"{consumerKey}:{consumerSecret}"));
        }
        #endregion

        #region Common Request Builders
        /// <summary>
        /// A 2xx status shows that both the address and the key were accepted; a bad key comes back
        /// as the shop's 401 with its body.
        /// </summary>
        public Response Authorization()
        {
            SendRequest("GET", "system_status");
            return ReadResponse();
        }

        public Response GetOrders(int page, int perPage, string status)
        {
            // Only status is escaped, because page and perPage are integers. The response's
            // TotalPages tells the caller how many pages to walk.
            SendRequest("GET", $"orders?page={page}&per_page={perPage}&status={Uri.EscapeDataString(status)}");
            return ReadResponse();
        }

        public Response ChangeOrdersStatus(int orderId, OrderStatusModel status)
        {
            SendRequest("PUT", $"orders/{orderId}", status);
            return ReadResponse();
        }

        public Response GetProducts(int page, int perPage)
        {
            SendRequest("GET", $"products?page={page}&per_page={perPage}");
            return ReadResponse();
        }

        public Response GetVariations(int productId)
        {
            // Asks for a single page of up to 100 variations, with no page parameter.
            SendRequest("GET", $"products/{productId}/variations?per_page=100");
            return ReadResponse();
        }

        public Response GetCategories(int page, int perPage)
        {
            SendRequest("GET", $"products/categories?page={page}&per_page={perPage}");
            return ReadResponse();
        }

        public Response PostNewCategory(CategoryModel category)
        {
            SendRequest("POST", "products/categories", category);
            return ReadResponse();
        }

        public Response CreateNewProduct(ProductModel product)
        {
            SendRequest("POST", "products", product);
            return ReadResponse();
        }

        public Response BatchUpdateProducts(BatchListModel<BatchProductUpdateModel> batch)
        {
            // Serializes as {"update":[…]}; with Settings, unset fields are left out of each
            // record.
            SendRequest("POST", "products/batch", batch);
            return ReadResponse();
        }

        public Response BatchUpdateVariation(BatchListModel<BatchProductUpdateModel> batch, int productId)
        {
            SendRequest("POST", $"products/{productId}/variations/batch", batch);
            return ReadResponse();
        }

        public Response BatchUpdateCategories(BatchListModel<BatchCategoryUpdateModel> batch)
        {
            SendRequest("POST", "products/categories/batch", batch);
            return ReadResponse();
        }
        #endregion

        #region Request Methods
        /// <summary>
        /// Opens the request and writes the body, if there is one, as JSON. The body stays for
        /// the response's RequestBody.
        /// </summary>
        private void SendRequest(string method, string endPoint, object body = null)
        {
            // A new request is made for each call, because an HttpWebRequest can be sent only
            // once. The endpoint is resolved relative to the base address.
            m_Request = (HttpWebRequest)WebRequest.Create(new Uri(m_BaseAddress, endPoint));
            m_Request.Method = method;
            // Set as a header, so the credentials go out with the first request instead of waiting
            // for a 401 challenge.
            m_Request.Headers.Add("Authorization", m_Authorization);
            // Cleared so that a GET after a POST does not report the earlier body in RequestBody.
            m_PostByteArray = null;
            if (body != null)
            {
                m_PostByteArray = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body, Settings));
                m_Request.ContentType = "application/json";
                // ContentLength must be set before GetRequestStream, and it counts bytes, not
                // characters: "é" is two bytes in UTF-8.
                m_Request.ContentLength = m_PostByteArray.Length;
                using (Stream stream = m_Request.GetRequestStream())
                    stream.Write(m_PostByteArray, 0, m_PostByteArray.Length);
            }
        }
        #endregion

        #region Data Manipulation
        /// <summary>
        /// The response always carries a status: the shop's, with its body, also for 4xx/5xx; 500
        /// when no answer came.
        /// </summary>
        private Response ReadResponse()
        {
            // Starts at 500 so that a call which gets no answer still returns a status.
            Response finalRes = new Response
            {
                StatusCode = HttpStatusCode.InternalServerError,
                StatusDescription = "Internal Server Error",
                URL = m_Request.RequestUri.ToString(),
                Method = m_Request.Method,
                RequestBody = m_PostByteArray == null ? string.Empty : Encoding.UTF8.GetString(m_PostByteArray)
            };
            HttpWebResponse resp = null;
            try
            {
                // GetResponse throws WebException for 4xx and 5xx answers as well as for failures
                // to connect.
                resp = (HttpWebResponse)m_Request.GetResponse();
            }
            catch (WebException ex)
            {
                // ex.Response is null when nothing answered, for example on a name lookup failure
                // or a timeout; the exception's message then becomes the description.
                resp = ex.Response as HttpWebResponse;
                if (resp == null) finalRes.StatusDescription = ex.Message;
            }
            if (resp != null)
            {
                using (resp)
                using (StreamReader reader = new StreamReader(resp.GetResponseStream(), Encoding.UTF8))
                {
                    finalRes.StatusCode = resp.StatusCode;
                    finalRes.StatusDescription = resp.StatusDescription;
                    finalRes.RawResponse = reader.ReadToEnd();
                    // Null when the header is absent, as it is on answers that are not lists.
                    finalRes.TotalPages = resp.Headers["X-WP-TotalPages"];
                }
            }
            return finalRes;
        }
        #endregion
    }
}
