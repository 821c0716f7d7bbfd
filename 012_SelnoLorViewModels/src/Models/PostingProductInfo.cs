using System.Collections.Generic;
using SelnoLor.Models.WhProDB;

namespace SelnoLor.Models
{
    /// <summary>
    /// A product of a posting: what Ozon sold, the warehouse good it is (by its name's alias) and,
    /// in lot mode, the lots the sale takes it from.
    /// </summary>
    public class PostingProductInfo
    {
        public string Name { get; set; }
        public string OfferId { get; set; }
        public long Sku { get; set; }
        public double Quantity { get; set; }
        public double Price { get; set; }
        public GoodRow WhGoodRow { get; set; }
        public List<StoreRow> LotPlanList { get; set; } = new List<StoreRow>();
    }
}
