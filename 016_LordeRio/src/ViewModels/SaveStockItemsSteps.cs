/*
 * Five steps for saving stock items, with values 0 to 4 by declaration order.
 */
namespace LordeRio.ViewModels
{
    public enum SaveStockItemsSteps
    {
        SellerInfo,
        CustomerInfo,
        TransactionInfo,
        ItemsInfo,
        SummaryInfo
    }
}
