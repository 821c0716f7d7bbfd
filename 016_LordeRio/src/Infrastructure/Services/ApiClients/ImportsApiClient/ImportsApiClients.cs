/*
 * Wraps the two import-item actions of the controller in one abstract base: reading import items
 * and updating them. Each method pairs a fixed route with its own request and response model and
 * defers to the inherited PostAsync. The KE, RW and ZM subclasses only forward their constructor
 * arguments, so a caller picks the country by the instance it is given, not by any change in
 * routes.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Imports.SelectImportItems;
using LordeRio.Infrastructure.Models.JSON.Imports.UpdateImportItems;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient
{
    /// <summary>
    /// The routes of IImportsApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class ImportsApiClientBase : ApiClient, IImportsApiClient
    {
        protected ImportsApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// Same controller prefix as UpdateImportItemsAsync; only the action name and the models
        /// differ.
        /// </summary>
        public Task<ImportItemResponse> SelectItemsAsync(ImportItemRequest requestBody)
        {
            return PostAsync<ImportItemResponse>("imports/selectImportItems", requestBody);
        }

        /// <summary>
        /// Returns the unawaited task from PostAsync, so this method keeps no state between calls
        /// and adds no handling of its own.
        /// </summary>
        public Task<UpdateImportItemResponse> UpdateImportItemsAsync(UpdateImportItemRequest requestBody)
        {
            return PostAsync<UpdateImportItemResponse>("imports/updateImportItems", requestBody);
        }
    }

    /// <summary>
    /// Adds nothing to the base; it differs only in its type name.
    /// </summary>
    public class ImportsApiClientKE : ImportsApiClientBase
    {
        public ImportsApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ImportsApiClientRW : ImportsApiClientBase
    {
        public ImportsApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class ImportsApiClientZM : ImportsApiClientBase
    {
        public ImportsApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
