/*
 * Covers three stock actions from one abstract base: saving stock items, saving the stock master,
 * and selecting stock items, the last answered with a stock movement model. Each method sends its
 * request through the inherited PostAsync on a fixed route and returns the typed task unawaited.
 * The KE, RW and ZM subclasses add no members, so all three countries use the same routes and
 * models.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockMaster;
using LordeRio.Infrastructure.Models.JSON.Stock.SelectStockItems;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.StockApiClient
{
    /// <summary>
    /// The routes of IStockApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class StockApiClientBase : ApiClient, IStockApiClient
    {
        protected StockApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        public Task<SaveStockResponse> SaveStockItemsAsync(SaveStockRequest requestBody)
        {
            return PostAsync<SaveStockResponse>("stock/saveStockItems", requestBody);
        }

        /// <summary>
        /// This route uses the "stockMaster" prefix, unlike the two "stock" routes beside it, so it
        /// reaches a different controller path.
        /// </summary>
        public Task<SaveStockMasterResponse> SaveStockMasterAsync(SaveStockMasterRequest requestBody)
        {
            return PostAsync<SaveStockMasterResponse>("stockMaster/saveStockMaster", requestBody);
        }

        /// <summary>
        /// The route says "selectStockItems" but the models are StockMovementRequest and
        /// StockMovementResponse. Any change to the route or the models has to keep the two
        /// matched.
        /// </summary>
        public Task<StockMovementResponse> SelectStockItemsAsync(StockMovementRequest requestBody)
        {
            return PostAsync<StockMovementResponse>("stock/selectStockItems", requestBody);
        }
    }

    /// <summary>
    /// Empty subclass; all three stock calls come from StockApiClientBase.
    /// </summary>
    public class StockApiClientKE : StockApiClientBase
    {
        public StockApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class StockApiClientRW : StockApiClientBase
    {
        public StockApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class StockApiClientZM : StockApiClientBase
    {
        public StockApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
