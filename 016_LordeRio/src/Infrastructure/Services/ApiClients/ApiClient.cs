using System;
using System.Threading.Tasks;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients
{
    /// <summary>
    /// Posts a request to a route of the controller and reads its answer, as CodeApiClientRW does:
    /// the route is joined to the base URL without a separator, so the base URL ends with a slash,
    /// and a call that fails throws an Exception with the service's message.
    /// </summary>
    public abstract class ApiClient
    {
        private readonly IApiService _apiService;
        private readonly IJsonSerializerService _jsonSerializer;
        private readonly string _baseUrl;

        protected ApiClient(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL)
        {
            _apiService = apiService;
            _jsonSerializer = jsonSerializer;
            _baseUrl = baseURL;
        }

        protected async Task<T> PostAsync<T>(string route, object request)
        {
            var result = await _apiService.PostSomeDataAsync($"{_baseUrl}{route}", _jsonSerializer.Serialize(request));
            if (result.Success)
            {
                return _jsonSerializer.Deserialize<T>(result.Data);
            }

            throw new Exception(result.ErrorMessage);
        }
    }
}
