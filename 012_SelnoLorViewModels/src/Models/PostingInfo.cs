using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SelnoLor.Helper;
using SelnoLor.Models.Ozon;
using SelnoLor.Models.WhProDB;

namespace SelnoLor.Models
{
    /// <summary>
    /// An Ozon FBS posting as the manager shows it, with its side in the warehouse: the partner
    /// of its customer, the sale written for it (Acct, empty while there is none), the delivery
    /// cost on that sale and whether the sale is paid. Amounts are text in the thread's culture:
    /// Ozon_price is what Ozon takes (its commission), Payout_price what it pays for the posting,
    /// Wh_price the sale's amount in the warehouse.
    /// </summary>
    public class PostingInfo
    {
        public string PostingNumber { get; set; }
        public string Status { get; set; }
        public string Customer { get; set; }
        public List<PostingProductInfo> ProductInfos { get; set; } = new List<PostingProductInfo>();
        public PartnerRow WhPartnerRow { get; set; }
        public string Acct { get; set; } = "";
        public bool PaymentCompleted { get; set; }
        public bool IsLotsFilled { get; private set; }
        public string Delivery_price { get; set; } = 0.0.ToString("F");
        public string Payout_price { get; set; }
        public string Ozon_price { get; set; }
        public string Wh_price { get; set; }

        /// <summary>The sale's amount: the products at their Ozon prices less the delivery cost (none when it isn't a number).</summary>
        public static double TryToCalcWhAmount(PostingInfo posting)
        {
            double.TryParse(posting.Delivery_price, out double delivery);
            return posting.ProductInfos.Sum(p => p.Price * p.Quantity) - delivery;
        }

        /// <summary>
        /// Plans the lots each product is sold from: the lots of its good in the chosen location,
        /// taken in list order as far as their free stock goes, up to the product's quantity.
        /// </summary>
        public void FillLots()
        {
            foreach (var product in ProductInfos)
            {
                double needed = product.Quantity;
                product.LotPlanList = SessionDataManager.LotList
                    .Where(lot => product.WhGoodRow != null && lot.GoodId == product.WhGoodRow.Id && lot.ObjectId == SessionDataManager.CurrentWhObject.Id)
                    .Select(lot =>
                    {
                        double qtty = Math.Max(0, Math.Min(needed, lot.Qtty - lot.ReservedQtty));
                        needed -= qtty;
                        return new StoreRow { Id = lot.Id, GoodId = lot.GoodId, ObjectId = lot.ObjectId, LotId = lot.LotId, Lot = lot.Lot, Qtty = lot.Qtty, CurrentQtty = qtty };
                    }).ToList();
            }
            IsLotsFilled = true;
        }

        /// <summary>The posting with its products' goods and its sale in the warehouse.</summary>
        public static explicit operator PostingInfo(postingv3FbsPosting posting)
        {
            var info = new PostingInfo
            {
                PostingNumber = posting.posting_number,
                Status = posting.status,
                // FBS postings mostly come without their buyer: those are sold to Ozon.
                Customer = posting.customer?.name ?? "Ozon",
                ProductInfos = posting.products.Select(p => new PostingProductInfo
                {
                    Name = p.name, OfferId = p.offer_id, Sku = p.sku, Quantity = p.quantity,
                    Price = double.Parse(p.price, CultureInfo.InvariantCulture), WhGoodRow = GoodRow.LoadGoodRowByAlias(p.name),
                }).ToList(),
                Payout_price = (posting.financial_data?.products.Sum(p => p.payout) ?? 0).ToString("F"),
                Ozon_price = (posting.financial_data?.products.Sum(p => p.commission_amount) ?? 0).ToString("F"),
            };
            DbHelper.FillWhData(info);
            info.Wh_price = TryToCalcWhAmount(info).ToString("F");
            return info;
        }
    }
}
