/*
 * Carries export settings: goods and object group lists, the object, the price kinds for regular
 * and discounted prices, and whether zero store quantities are ignored.
 */
using TelbebexUtilityCenter;

namespace ImportExportCloudCart.Models.ApplicationModels
{
    internal struct ExportParameters
    {
        internal string GoodsGroupList { get; set; }

        internal string ObjectsGroupsList { get; set; }

        internal string Object { get; set; }

        internal MIPrices Price { get; set; }

        internal MIPrices PriceWithDiscount { get; set; }

        internal bool IgnoreZeroStoreQuantity { get; set; }
    }
}
