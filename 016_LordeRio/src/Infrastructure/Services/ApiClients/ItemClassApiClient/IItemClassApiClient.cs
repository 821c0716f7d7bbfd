/*
 * Async contract that fetches item classes through an ItemClassRequest and returns an
 * ItemClassResponse.
 */
using LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient
{
    public interface IItemClassApiClient
    {
        Task<ItemClassResponse> SelectItemsClassAsync(ItemClassRequest requestBody);
    }
}
