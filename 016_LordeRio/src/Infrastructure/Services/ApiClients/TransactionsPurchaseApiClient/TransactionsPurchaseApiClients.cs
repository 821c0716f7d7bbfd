/*
 * Handles purchase transactions through an abstract base that holds two routes under the
 * "trnsPurchase" prefix: one selects purchase sales, the other saves purchases. Each method pairs
 * its request model with a response model and defers to the inherited PostAsync, returning the
 * task for the caller to await. The KE, RW and ZM subclasses only forward their constructor
 * arguments, so the three countries share the routes and differ only in the base URL and services
 * they are built with.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SelectTransactionsPurchaseSales;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient
{
    /// <summary>
    /// The routes of ITransactionsPurchaseApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class TransactionsPurchaseApiClientBase : ApiClient, ITransactionsPurchaseApiClient
    {
        protected TransactionsPurchaseApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// The route's action is "selectTrnsPurchaseSales", spelled with the same "trns" short form
        /// as its prefix; the path has to match the controller exactly.
        /// </summary>
        public Task<TransactionsPurchaseSalesResponse> SelectTransactionsPurchaseSalesAsync(TransactionsPurchaseSalesRequest requestBody)
        {
            return PostAsync<TransactionsPurchaseSalesResponse>("trnsPurchase/selectTrnsPurchaseSales", requestBody);
        }

        /// <summary>
        /// Hands SavePurchaseRequest to PostAsync on "trnsPurchase/savePurchases" and returns the
        /// task as is, with no checks on the answer.
        /// </summary>
        public Task<SavePurchaseResponse> SavePurchaseAsync(SavePurchaseRequest requestBody)
        {
            return PostAsync<SavePurchaseResponse>("trnsPurchase/savePurchases", requestBody);
        }
    }

    /// <summary>
    /// Declares only a constructor; every call runs through TransactionsPurchaseApiClientBase.
    /// </summary>
    public class TransactionsPurchaseApiClientKE : TransactionsPurchaseApiClientBase
    {
        public TransactionsPurchaseApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class TransactionsPurchaseApiClientRW : TransactionsPurchaseApiClientBase
    {
        public TransactionsPurchaseApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class TransactionsPurchaseApiClientZM : TransactionsPurchaseApiClientBase
    {
        public TransactionsPurchaseApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
