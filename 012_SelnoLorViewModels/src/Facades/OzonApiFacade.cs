/*
 * Sends the two FBS posting calls to the Ozon Seller API and reads each JSON answer into its
 * response type. Both public methods build a request body and pass it, with its endpoint path, to
 * Post. Post adds the Client-Id and Api-Key headers from Settings and blocks until the shared
 * client has the answer. On success it deserializes the answer; otherwise it logs the path, status
 * and body and returns a new empty instance, whose result is null.
 */
using System.Net.Http;
using System.Text;
using Newtonsoft.Json;
using SelnoLor.Helper;
using SelnoLor.Models.Ozon.PostingFbsGet;
using SelnoLor.Models.Ozon.PostingFbsListV3;
using SelnoLor.Properties;

namespace SelnoLor.Facades
{
    /// <summary>
    /// The calls of the Ozon Seller API that the manager makes, on the account of Settings. A
    /// refused call is logged and answers with no result.
    /// </summary>
    public static class OzonApiFacade
    {
        /// <summary>
        /// One client serves every call, so connections are reused instead of opening a new client
        /// per request.
        /// </summary>
        private static readonly HttpClient client = new HttpClient();

        public static postingv3GetFbsPostingListResponse PostingFbsListV3(string dir, postingv3GetFbsPostingListRequestFilter filter, long limit, long offset, Models.Ozon.PostingFbsListV3.postingv3FbsPostingWithParams with)
        {
            // Paging works by offset: with limit 50, offset 100 asks for the third page.
            return Post<postingv3GetFbsPostingListResponse>("/v3/posting/fbs/list", new postingv3GetFbsPostingListRequest { dir = dir, filter = filter, limit = limit, offset = offset, with = with });
        }

        public static postingv3GetFbsPostingResponse PostingFbsGet(string postingNumber, Models.Ozon.PostingFbsGet.postingv3FbsPostingWithParams with)
        {
            return Post<postingv3GetFbsPostingResponse>("/v3/posting/fbs/get", new postingv3GetFbsPostingRequest { posting_number = postingNumber, with = with });
        }

        private static T Post<T>(string path, object body) where T : new()
        {
            // TrimEnd keeps a base URL that ends in "/" from doubling the slash before the path.
            // Ignoring nulls leaves unset fields, such as a null order_id, out of the JSON instead
            // of sending them as null.
            var request = new HttpRequestMessage(HttpMethod.Post, Settings.OzonApiUrl.TrimEnd('/') + path)
            {
                Content = new StringContent(JsonConvert.SerializeObject(body, new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore }), Encoding.UTF8, "application/json"),
            };
            request.Headers.Add("Client-Id", Settings.ClientId);
            request.Headers.Add("Api-Key", Settings.ApiKey);
            // Result blocks the calling thread until the request is done.
            using (HttpResponseMessage response = client.SendAsync(request).Result)
            {
                string text = response.Content.ReadAsStringAsync().Result;
                if (response.IsSuccessStatusCode)
                    return JsonConvert.DeserializeObject<T>(text);
                LogHelper.WriteLog($"Ozon {path}: {(int)response.StatusCode} {text}");
                // The new() constraint lets a refusal return an empty object, not throw.
                return new T();
            }
        }
    }
}
