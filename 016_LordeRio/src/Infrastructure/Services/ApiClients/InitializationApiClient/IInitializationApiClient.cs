/*
 * Async contract that fetches initialization information, sending an InitInfoRequest and awaiting
 * an InitInfoResponse.
 */
using LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient
{
    public interface IInitializationApiClient
    {
        Task<InitInfoResponse> SelectInitInfoAsync(InitInfoRequest requestBody);
    }
}
