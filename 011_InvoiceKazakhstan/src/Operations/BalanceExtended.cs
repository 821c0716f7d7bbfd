using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Models;

namespace Operations
{
    /// <summary>
    /// A balance of the virtual warehouse with the good's SNT data kept for it in
    /// InvoiceKZBalanceInfo (category, capacity, excise, packing, datamatrix) and the warehouse
    /// good it is matched to.
    /// </summary>
    public class BalanceExtended : InvoiceKazakhstan.Models.Balance
    {
        public SntProductCategory category { get; set; }
        public double containerCapacity { get; set; }
        public double containerCountInPack { get; set; }
        public double quantityInPack { get; set; }
        public double exciseRate { get; set; }
        public int truOriginCode { get; set; }
        public string productType { get; set; }
        public string datamatrix { get; set; }
        public int whProductId { get; set; }

        public new BalanceExtended Clone()
        {
            var b = new BalanceExtended
            {
                category = category, containerCapacity = containerCapacity, containerCountInPack = containerCountInPack,
                quantityInPack = quantityInPack, exciseRate = exciseRate, truOriginCode = truOriginCode,
                productType = productType, datamatrix = datamatrix, whProductId = whProductId
            };
            Balance copy = base.Clone();
            foreach (var prop in typeof(InvoiceKazakhstan.Models.Balance).GetProperties())
                if (prop.CanWrite && prop.Name != "TmpQuantity")
                    prop.SetValue(b, prop.GetValue(copy));
            b.TmpQuantity = copy.TmpQuantity;
            return b;
        }
    }
}
