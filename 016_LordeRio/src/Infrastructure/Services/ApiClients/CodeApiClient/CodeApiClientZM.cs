/*
 * Implements the same code lookup as CodeApiClientRW, with identical logic. The request is
 * serialized to JSON and posted to code/selectCodes under this client's base URL. A successful
 * result is deserialized into a CodeResponse, and any failure becomes an exception.
 */
using LordeRio.Infrastructure.Models.JSON.Code.SelectCodes;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;
using System;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.CodeApiClient
{
    public class CodeApiClientZM : ICodeApiClient
    {
        private readonly IApiService _apiService;
        private readonly IJsonSerializerService _jsonSerializer;
        private readonly string _baseUrl;

        public CodeApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL)
        {
            _apiService = apiService;
            _jsonSerializer = jsonSerializer;
            _baseUrl = baseURL;
        }

        public async Task<CodeResponse> SelectCodeAsync(CodeRequest codeRequest)
        {
            // No slash is inserted, so a base URL such as "svc/" yields "svc/code/selectCodes".
            string url = $"{_baseUrl}code/selectCodes";
            string jsonRequest = _jsonSerializer.Serialize(codeRequest);
            var result = await _apiService.PostSomeDataAsync(url, jsonRequest);

            if (result.Success)
            {
                return _jsonSerializer.Deserialize<CodeResponse>(result.Data);
            }

            // A failure carries only the service's error message, wrapped in a plain Exception.
            throw new Exception(result.ErrorMessage);
        }
    }
}
