/*
 * Saves sales transactions through one route under the "trnsSales" prefix, defined in an abstract
 * base. The base passes its constructor arguments to ApiClient and sends SaveSalesRequest through
 * the inherited PostAsync, returning the typed task unawaited. The KE, RW and ZM subclasses
 * declare nothing but constructors, so the route is the same for all three.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.TransactionsSales.SaveSales;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient
{
    /// <summary>
    /// The routes of ITransactionsSaleApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class TransactionsSaleApiClientBase : ApiClient, ITransactionsSaleApiClient
    {
        protected TransactionsSaleApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// The only method here; it adds no checks and leaves error handling to whatever PostAsync
        /// and the caller do.
        /// </summary>
        public Task<SaveSalesResponse> SaveSalesAsync(SaveSalesRequest requestBody)
        {
            return PostAsync<SaveSalesResponse>("trnsSales/saveSales", requestBody);
        }
    }

    /// <summary>
    /// Empty subclass; its behaviour is TransactionsSaleApiClientBase's.
    /// </summary>
    public class TransactionsSaleApiClientKE : TransactionsSaleApiClientBase
    {
        public TransactionsSaleApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class TransactionsSaleApiClientRW : TransactionsSaleApiClientBase
    {
        public TransactionsSaleApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class TransactionsSaleApiClientZM : TransactionsSaleApiClientBase
    {
        public TransactionsSaleApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
