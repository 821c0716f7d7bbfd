/*
 * BranchesApiClientBase holds the four branch routes; each one posts its request body to a fixed
 * route under the base URL through ApiClient.PostAsync and reads back the typed response.
 * BranchesApiClientKE, BranchesApiClientRW and BranchesApiClientZM add nothing and differ only in
 * type, so which controller is reached depends solely on the baseURL each is given.
 */
using System.Threading.Tasks;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheCustomers;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheInsurances;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheUsers;
using LordeRio.Infrastructure.Models.JSON.Branches.SelectBranches;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;

namespace LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient
{
    /// <summary>
    /// The routes of IBranchesApiClient, which the controllers of Kenya, Rwanda and Zambia
    /// take alike.
    /// </summary>
    public abstract class BranchesApiClientBase : ApiClient, IBranchesApiClient
    {
        protected BranchesApiClientBase(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }

        /// <summary>
        /// The Task from PostAsync is returned without awaiting it. Because PostAsync is async, a
        /// failed call surfaces as an Exception only when the caller awaits this Task.
        /// </summary>
        public Task<BranchResponse> SelectBranchesAsync(BranchRequest requestBody)
        {
            // With a base URL ending in "/api/", this posts to ".../api/branches/selectBranches";
            // each route string is sent exactly as written.
            return PostAsync<BranchResponse>("branches/selectBranches", requestBody);
        }

        public Task<SaveBranchUserResponse> SaveBrancheUsersAsync(SaveBranchUserRequest requestBody)
        {
            return PostAsync<SaveBranchUserResponse>("branches/saveBrancheUsers", requestBody);
        }

        public Task<SaveBranchInsuranceResponse> SaveBrancheInsurancesAsync(SaveBranchInsuranceRequest requestBody)
        {
            return PostAsync<SaveBranchInsuranceResponse>("branches/saveBrancheInsurances", requestBody);
        }

        public Task<SaveBranchCustomerResponse> SaveBrancheCustomersAsync(SaveBranchCustomerRequest requestBody)
        {
            return PostAsync<SaveBranchCustomerResponse>("branches/saveBrancheCustomers", requestBody);
        }
    }

    public class BranchesApiClientKE : BranchesApiClientBase
    {
        public BranchesApiClientKE(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class BranchesApiClientRW : BranchesApiClientBase
    {
        public BranchesApiClientRW(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }

    public class BranchesApiClientZM : BranchesApiClientBase
    {
        public BranchesApiClientZM(IApiService apiService, IJsonSerializerService jsonSerializer, string baseURL) : base(apiService, jsonSerializer, baseURL)
        {
        }
    }
}
