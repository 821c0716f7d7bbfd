/*
 * Seven sale-creation steps, with values 0 to 6 by declaration order.
 */
namespace LordeRio.ViewModels
{
    public enum CreateSaleSteps
    {
        SellerInfo,
        CustomerInfo,
        InvoiceInfo,
        TransactionInfo,
        ReceiptInfo,
        ItemsInfo,
        SummaryInfo
    }
}
