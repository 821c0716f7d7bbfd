/*
 * Sends code-selection requests for Kenya: SelectCodeAsync passes the "code/selectCodes" route and
 * the request to the inherited PostAsync and returns that task without awaiting it. Unlike the
 * other clients, this one derives from ApiClient directly rather than from a shared abstract base.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Code.SelectCodes;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.CodeApiClient
{
    /// <summary>Client for Kenya's controller; it takes the route of CodeApiClientRW.</summary>
    public class CodeApiClientKE : ApiClient, ICodeApiClient
    {
        public CodeApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        public Task<CodeResponse> SelectCodeAsync(CodeRequest codeRequest)
        {
            return PostAsync<CodeResponse>("code/selectCodes", codeRequest);
        }
    }
}
