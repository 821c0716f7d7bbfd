/*
 * Async contract for items. SelectItemsAsync fetches them and SaveItemsAsync saves them, each with
 * its own request and response pair.
 */
using LordeRio.Infrastructure.Models.JSON.Items.SaveItems;
using LordeRio.Infrastructure.Models.JSON.Items.SelectItems;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient
{
    public interface IItemsApiClient
    {
        Task<ItemResponse> SelectItemsAsync(ItemRequest requestBody);

        Task<SaveItemResponse> SaveItemsAsync(SaveItemRequest requestBody);
    }
}
