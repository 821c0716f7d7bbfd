/*
 * Provides customer lookup for three country controllers through one abstract base. The base holds
 * the single route and passes its constructor arguments straight to ApiClient. The KE, RW and ZM
 * subclasses add no members, so the only difference between them is the service, serializer and
 * base URL each instance is built with. They are separate types, not separate behaviours.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Customers.SelectCustomer;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient
{
    /// <summary>
    /// The routes of ICustomersApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class CustomersApiClientBase : ApiClient, ICustomersApiClient
    {
        protected CustomersApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// Returns PostAsync's task without awaiting it, so any failure or result reaches whoever
        /// awaits the call. The request body is handed over as given.
        /// </summary>
        public Task<CustomerResponse> SelectCustomerAsync(CustomerRequest requestBody)
        {
            return PostAsync<CustomerResponse>("customers/selectCustomer", requestBody);
        }
    }

    /// <summary>
    /// Empty subclass; all of its behaviour comes from CustomersApiClientBase.
    /// </summary>
    public class CustomersApiClientKE : CustomersApiClientBase
    {
        public CustomersApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class CustomersApiClientRW : CustomersApiClientBase
    {
        public CustomersApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class CustomersApiClientZM : CustomersApiClientBase
    {
        public CustomersApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
