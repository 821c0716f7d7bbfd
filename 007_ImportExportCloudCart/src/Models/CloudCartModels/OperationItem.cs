/*
 * One order line: good id, quantity, sale price and discount as text, serialized under the
 * property names.
 */
namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class OperationItem
    {
        public string GoodID { get; set; }

        public double Qtty { get; set; }

        public double PriceOut { get; set; }

        public string DiscountApplied { get; set; }
    }
}
