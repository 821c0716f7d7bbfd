/*
 * Async contract for purchases. One call fetches purchase and sales transactions, and the other
 * saves a purchase. Both take a request model and return a Task of the matching response.
 */
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SelectTransactionsPurchaseSales;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient
{
    public interface ITransactionsPurchaseApiClient
    {
        Task<TransactionsPurchaseSalesResponse> SelectTransactionsPurchaseSalesAsync(TransactionsPurchaseSalesRequest requestBody);

        Task<SavePurchaseResponse> SavePurchaseAsync(SavePurchaseRequest requestBody);
    }
}
