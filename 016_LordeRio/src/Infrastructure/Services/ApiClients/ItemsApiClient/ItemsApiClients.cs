/*
 * Reads and saves items through two routes that sit under the same "items" prefix. An abstract
 * base holds both methods; each one passes its request to the inherited PostAsync and returns the
 * typed task for the caller to await. The KE, RW and ZM subclasses only forward their constructor
 * arguments, so the routes are identical for all three countries.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Items.SaveItems;
using LordeRio.Infrastructure.Models.JSON.Items.SelectItems;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient
{
    /// <summary>
    /// The routes of IItemsApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class ItemsApiClientBase : ApiClient, IItemsApiClient
    {
        protected ItemsApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// Pairs ItemRequest with ItemResponse. The response type given to PostAsync decides which
        /// model the answer is read into.
        /// </summary>
        public Task<ItemResponse> SelectItemsAsync(ItemRequest requestBody)
        {
            return PostAsync<ItemResponse>("items/selectItems", requestBody);
        }

        /// <summary>
        /// Returns PostAsync's task unawaited; this method neither checks nor changes the result.
        /// </summary>
        public Task<SaveItemResponse> SaveItemsAsync(SaveItemRequest requestBody)
        {
            return PostAsync<SaveItemResponse>("items/saveItems", requestBody);
        }
    }

    /// <summary>
    /// Declares only a constructor; all calls go through ItemsApiClientBase.
    /// </summary>
    public class ItemsApiClientKE : ItemsApiClientBase
    {
        public ItemsApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ItemsApiClientRW : ItemsApiClientBase
    {
        public ItemsApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ItemsApiClientZM : ItemsApiClientBase
    {
        public ItemsApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
