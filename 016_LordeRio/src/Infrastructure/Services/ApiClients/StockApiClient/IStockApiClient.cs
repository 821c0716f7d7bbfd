/*
 * Async contract for stock. Two calls save stock items and stock master data, and one fetches
 * stock records, each with its own request and response models.
 */
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockMaster;
using LordeRio.Infrastructure.Models.JSON.Stock.SelectStockItems;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.StockApiClient
{
    public interface IStockApiClient
    {
        Task<SaveStockResponse> SaveStockItemsAsync(SaveStockRequest requestBody);
        Task<SaveStockMasterResponse> SaveStockMasterAsync(SaveStockMasterRequest requestBody);
        /// <summary>
        /// This fetch uses the StockMovementRequest and StockMovementResponse models from the
        /// SelectStockItems namespace.
        /// </summary>
        Task<StockMovementResponse> SelectStockItemsAsync(StockMovementRequest requestBody);
    }
}
