/*
 * Async contract with a single call that saves sales, sending SaveSalesRequest and awaiting
 * SaveSalesResponse.
 */
using LordeRio.Infrastructure.Models.JSON.TransactionsSales.SaveSales;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient
{
    public interface ITransactionsSaleApiClient
    {
        Task<SaveSalesResponse> SaveSalesAsync(SaveSalesRequest requestBody);
    }
}
