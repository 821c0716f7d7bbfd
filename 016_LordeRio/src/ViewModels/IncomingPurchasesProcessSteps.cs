/*
 * Eight steps with values 0 to 7. The last six share names with CreatePurchaseSteps but sit two
 * higher, so BuyerInfo is 2 here and 0 there.
 */
namespace LordeRio.ViewModels
{
    public enum IncomingPurchasesProcessSteps
    {
        PurchasesListInfo,
        WarehousePurchaseInfo,
        BuyerInfo,
        SupplierInfo,
        InvoiceInfo,
        TransactionInfo,
        ItemsInfo,
        SummaryInfo
    }
}
