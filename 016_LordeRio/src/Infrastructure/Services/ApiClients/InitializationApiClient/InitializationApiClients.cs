/*
 * Fetches the initialization information through a single route held in an abstract base. The
 * constructor arguments go unchanged to ApiClient, and the one method hands its request to the
 * inherited PostAsync. The three country subclasses declare only constructors, so any difference
 * between Kenya, Rwanda and Zambia comes from the base URL and services passed in when they are
 * built.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient
{
    /// <summary>
    /// The routes of IInitializationApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class InitializationApiClientBase : ApiClient, IInitializationApiClient
    {
        protected InitializationApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// The route prefix is "initializer", not the class's own "Initialization" wording; a
        /// change here must match the controller's path exactly.
        /// </summary>
        public Task<InitInfoResponse> SelectInitInfoAsync(InitInfoRequest requestBody)
        {
            return PostAsync<InitInfoResponse>("initializer/selectInitInfo", requestBody);
        }
    }

    /// <summary>
    /// Holds no members of its own; everything it does comes from InitializationApiClientBase.
    /// </summary>
    public class InitializationApiClientKE : InitializationApiClientBase
    {
        public InitializationApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class InitializationApiClientRW : InitializationApiClientBase
    {
        public InitializationApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class InitializationApiClientZM : InitializationApiClientBase
    {
        public InitializationApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
