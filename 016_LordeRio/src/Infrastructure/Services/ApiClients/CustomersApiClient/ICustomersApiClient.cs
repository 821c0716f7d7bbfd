/*
 * Async contract for customer lookup: a CustomerRequest goes in and a CustomerResponse comes back.
 */
using LordeRio.Infrastructure.Models.JSON.Customers.SelectCustomer;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient
{
    public interface ICustomersApiClient
    {
        Task<CustomerResponse> SelectCustomerAsync(CustomerRequest requestBody);
    }
}
