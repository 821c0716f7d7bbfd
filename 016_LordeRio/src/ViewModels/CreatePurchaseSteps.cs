/*
 * Six purchase-creation steps with implicit values 0 to 5 in declaration order.
 */
namespace LordeRio.ViewModels
{
    public enum CreatePurchaseSteps
    {
        BuyerInfo,
        SupplierInfo,
        InvoiceInfo,
        TransactionInfo,
        ItemsInfo,
        SummaryInfo
    }
}
