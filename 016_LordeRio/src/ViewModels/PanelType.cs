/*
 * Panel kinds with values 0 to 17 in declaration order. The blank lines only group them, so
 * inserting a member renumbers every member after it.
 */
namespace LordeRio.ViewModels
{
    public enum PanelType
    {
        WhItems,
        BrirevanItems,
        BrirevanImportItems,
        BrirevanStockItems,
        Customers,
        Branches,
        Notices,

        Purchases,

        UpdateImportItem,

        Importation,

        SaveStockMaster,
        SaveStockItems,
        NewBranchInsurance,
        NewBranchUser,
        NewBranchCustomer,
        NewPurchase,
        NewSale,

        Settings
    }
}
