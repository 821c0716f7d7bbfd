/*
 * Async contract that sends a code request and returns the code response.
 */
using LordeRio.Infrastructure.Models.JSON.Code.SelectCodes;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.CodeApiClient
{
    public interface ICodeApiClient
    {
        Task<CodeResponse> SelectCodeAsync(CodeRequest codeRequest);
    }
}
