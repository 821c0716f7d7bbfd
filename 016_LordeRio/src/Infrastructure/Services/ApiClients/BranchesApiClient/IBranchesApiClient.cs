/*
 * Async client contract for branch data. One call fetches branches, and three calls save a
 * branch's users, insurances and customers. Each call takes its own request model and returns a
 * Task of the matching response model, which callers await.
 */
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheCustomers;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheInsurances;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheUsers;
using LordeRio.Infrastructure.Models.JSON.Branches.SelectBranches;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient
{
    public interface IBranchesApiClient
    {
        Task<BranchResponse> SelectBranchesAsync(BranchRequest requestBody);

        Task<SaveBranchUserResponse> SaveBrancheUsersAsync(SaveBranchUserRequest requestBody);

        Task<SaveBranchInsuranceResponse> SaveBrancheInsurancesAsync(SaveBranchInsuranceRequest requestBody);

        Task<SaveBranchCustomerResponse> SaveBrancheCustomersAsync(SaveBranchCustomerRequest requestBody);
    }
}
