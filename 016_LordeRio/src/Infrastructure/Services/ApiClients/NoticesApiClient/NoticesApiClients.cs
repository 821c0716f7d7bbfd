/*
 * Selects notices through a single route defined once in an abstract base. The constructor
 * arguments pass straight through to ApiClient, and the method hands its request to the inherited
 * PostAsync. The three country subclasses are empty apart from constructors, so they share the
 * route and differ only in how they are constructed.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Notices.SelectNotices;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient
{
    /// <summary>
    /// The routes of INoticesApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class NoticesApiClientBase : ApiClient, INoticesApiClient
    {
        protected NoticesApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// Hands the request and the "notices/selectNotices" route to PostAsync and returns the
        /// resulting task without awaiting it.
        /// </summary>
        public Task<NoticeResponse> SelectNoticesAsync(NoticeRequest requestBody)
        {
            return PostAsync<NoticeResponse>("notices/selectNotices", requestBody);
        }
    }

    /// <summary>
    /// No members beyond the constructor; its behaviour is NoticesApiClientBase's.
    /// </summary>
    public class NoticesApiClientKE : NoticesApiClientBase
    {
        public NoticesApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class NoticesApiClientRW : NoticesApiClientBase
    {
        public NoticesApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class NoticesApiClientZM : NoticesApiClientBase
    {
        public NoticesApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
