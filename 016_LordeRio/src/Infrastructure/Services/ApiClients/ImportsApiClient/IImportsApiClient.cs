/*
 * Async contract for imported items. One call fetches them and the other sends updates to them,
 * each with its own request and response models.
 */
using LordeRio.Infrastructure.Models.JSON.Imports.SelectImportItems;
using LordeRio.Infrastructure.Models.JSON.Imports.UpdateImportItems;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient
{
    public interface IImportsApiClient
    {
        Task<ImportItemResponse> SelectItemsAsync(ImportItemRequest requestBody);

        Task<UpdateImportItemResponse> UpdateImportItemsAsync(UpdateImportItemRequest requestBody);
    }
}
