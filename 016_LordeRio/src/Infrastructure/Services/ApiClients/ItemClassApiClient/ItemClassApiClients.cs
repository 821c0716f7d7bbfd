/*
 * Retrieves item classes through one route kept in an abstract base, which every country subclass
 * inherits as is. The base passes its service, serializer and base URL straight to ApiClient and
 * lets the inherited PostAsync carry out the request. KE, RW and ZM declare nothing beyond
 * constructors, so they differ only in the values they are built with.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient
{
    /// <summary>
    /// The routes of IItemClassApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class ItemClassApiClientBase : ApiClient, IItemClassApiClient
    {
        protected ItemClassApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// The route keeps the controller's casing, "itemClass/selectItemsClass"; the request
        /// object is passed on without changes and the task is returned unawaited.
        /// </summary>
        public Task<ItemClassResponse> SelectItemsClassAsync(ItemClassRequest requestBody)
        {
            return PostAsync<ItemClassResponse>("itemClass/selectItemsClass", requestBody);
        }
    }

    /// <summary>
    /// Empty subclass; its behaviour is entirely ItemClassApiClientBase's.
    /// </summary>
    public class ItemClassApiClientKE : ItemClassApiClientBase
    {
        public ItemClassApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ItemClassApiClientRW : ItemClassApiClientBase
    {
        public ItemClassApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ItemClassApiClientZM : ItemClassApiClientBase
    {
        public ItemClassApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
