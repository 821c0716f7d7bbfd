using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Infrastructure.Services.ApiClients.CodeApiClient;
using LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient;
using LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient;
using LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient;
using LordeRio.Infrastructure.Services.ApiClients.StockApiClient;
using LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient;
using LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient;
using LordeRio.Infrastructure.Services.WhDataService;
using static Telbebex.Common.CommonModule;

namespace LordeRio.Infrastructure.Models.Data
{
    /// <summary>
    /// What the started server shares with its window: the controller's address and the taxpayer
    /// it works for (set by the start once the controller accepted it), the clients of the
    /// country's controller and the warehouse. Requests name "Admin" as their registrant and
    /// modifier, as the item registration does.
    /// </summary>
    public static class SD
    {
        public static IWhDataService WhDataService;
        public static string BaseUrl;
        public static TCountry Country;
        public static string TIN;
        public static string BranchID;
        public static string DeviceSeiralNo;
        public static string RegistrantID = "Admin";
        public static string RegistrantName = "Admin";
        public static string ModifierID = "Admin";
        public static string ModifierName = "Admin";

        public static IInitializationApiClient InitializationApiClient;
        public static ICodeApiClient CodeApiClient;
        public static ICustomersApiClient CustomersApiClient;
        public static INoticesApiClient NoticesApiClient;
        public static IItemClassApiClient ItemClassApiClient;
        public static IItemsApiClient ItemsApiClient;
        public static IBranchesApiClient BranchesApiClient;
        public static IImportsApiClient ImportsApiClient;
        public static ITransactionsSaleApiClient TransactionsSaleApiClient;
        public static ITransactionsPurchaseApiClient TransactionsPurchaseApiClient;
        public static IStockApiClient StockApiClient;
    }
}
