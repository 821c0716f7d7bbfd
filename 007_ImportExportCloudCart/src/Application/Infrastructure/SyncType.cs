using System.ComponentModel;

namespace ImportExportCloudCart.Application.Infrastructure
{
    /// <summary>
    /// The shop's exchange requests. The Description is the request's path under the shop's web
    /// address (CloudCartRepository.SendRequest).
    /// </summary>
    internal enum SyncType
    {
        [Description("warehousepro/products")]
        GetAllProducts,
        [Description("warehousepro/orders")]
        SyncOrders,
        [Description("warehousepro/upload-products")]
        UploadProducts,
        [Description("warehousepro/upload-quantities")]
        UploadStoreQuantities,
        [Description("warehousepro/sync-ids")]
        SyncIds,
        [Description("warehousepro/upload-operations-usn")]
        UploadOpertionsUSN
    }
}
