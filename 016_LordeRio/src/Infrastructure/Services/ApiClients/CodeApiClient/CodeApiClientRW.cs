/*
 * Fetches codes from a remote service. SelectCodeAsync serializes the request to JSON, posts it to
 * the selectCodes endpoint under the configured base URL, and deserializes the reply into a
 * CodeResponse.
 */
using LordeRio.Infrastructure.Models.JSON.Code.SelectCodes;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;
using System;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.CodeApiClient
{
    public class CodeApiClientRW : ICodeApiClient
    {
        private readonly IApiService _apiService;
        private readonly IJsonSerializerService _jsonSerializer;
        private readonly string _baseUrl;

        public CodeApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL)
        {
            _apiService = apiService;
            _jsonSerializer = jsonSerializer;
            _baseUrl = baseURL;
        }

        public async Task<CodeResponse> SelectCodeAsync(CodeRequest codeRequest)
        {
            // The base URL is joined with no separator, so it must end with a slash: "api/" gives
            // "api/code/selectCodes".
            string url = $"{_baseUrl}code/selectCodes";
            string jsonRequest = _jsonSerializer.Serialize(codeRequest);
            var result = await _apiService.PostSomeDataAsync(url, jsonRequest);
            if (result.Success)
            {
                return _jsonSerializer.Deserialize<CodeResponse>(result.Data);
            }

            // A failed call surfaces as a plain Exception carrying the service's error message.
            throw new Exception(result.ErrorMessage);
        }
    }
}
