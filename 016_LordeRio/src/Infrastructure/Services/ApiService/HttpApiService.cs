/*
 * Runs GET and POST calls against the given HttpClient and turns each outcome into an ApiResult.
 * Both public methods go through SendAsync, which logs the request, runs the send delegate inside
 * a try, reads and logs the answer, and builds the result. Exceptions are never thrown to the
 * caller; they come back as a failed result.
 */
using System;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using LordeRio.Infrastructure.Services.Logger;

namespace LordeRio.Infrastructure.Services.ApiService
{
    /// <summary>
    /// Calls the controller over HTTP. A call succeeds when the controller answers with a success
    /// status; every call and its answer go to the communication log.
    /// </summary>
    public class HttpApiService : IApiService
    {
        private readonly HttpClient _httpClient;
        /// <summary>
        /// The service creates its own logger here; it is not passed in, so every instance writes
        /// through a new Logger.
        /// </summary>
        private readonly ILogger _logger = new Logger.Logger();

        public HttpApiService(HttpClient httpClient)
        {
            _httpClient = httpClient;
        }

        public Task<ApiResult<string>> GetSomeDataAsync(string apiUrl)
        {
            // Passes null as the data, so the logged request line ends with an empty body after
            // the URL.
            return SendAsync(apiUrl, null, () => _httpClient.GetAsync(apiUrl));
        }

        public Task<ApiResult<string>> PostSomeDataAsync(string apiUrl, string data)
        {
            return SendAsync(apiUrl, data, () => _httpClient.PostAsync(apiUrl, new StringContent(data, Encoding.UTF8, "application/json")));
        }

        /// <summary>
        /// The send is a delegate so that the HTTP call starts inside the try; an exception such as
        /// a network failure or an HttpClient timeout is then caught instead of escaping.
        /// </summary>
        private async Task<ApiResult<string>> SendAsync(string apiUrl, string data, Func<Task<HttpResponseMessage>> send)
        {
            _logger.AddMessage($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {apiUrl} {data}{Environment.NewLine}");
            try
            {
                using (HttpResponseMessage response = await send())
                {
                    // The body is read before the status check, so error bodies are logged too,
                    // even though only a successful call returns them.
                    string body = await response.Content.ReadAsStringAsync();
                    _logger.AddMessage($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {(int)response.StatusCode} {body}{Environment.NewLine}");
                    // On failure Success stays false and Data null, and the message is the numeric
                    // status plus reason, e.g. a 404 gives "404 Not Found" if that is the reason
                    // phrase sent.
                    return response.IsSuccessStatusCode
                        ? new ApiResult<string> { Success = true, Data = body }
                        : new ApiResult<string> { ErrorMessage = $"{(int)response.StatusCode} {response.ReasonPhrase}" };
                }
            }
            catch (Exception ex)
            {
                // This covers failures both in sending and in reading the body; the caller sees
                // only the exception's message, not its type or stack.
                _logger.AddMessage($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {ex.Message}{Environment.NewLine}");
                return new ApiResult<string> { ErrorMessage = ex.Message };
            }
        }
    }
}
