using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TelbebexUtilityCenter;

namespace SelnoLor.Models.WhProDB
{
    /// <summary>
    /// A lot of a good in a location (a row of store) with its quantity, what the stock check has
    /// reserved of it (ReservedQtty) and, in a product's lot plan, what the sale takes from it
    /// (CurrentQtty).
    /// </summary>
    public class StoreRow
    {
        public int Id { get; set; }
        public int GoodId { get; set; }
        public int ObjectId { get; set; }
        public int LotId { get; set; }
        public string Lot { get; set; }
        public double Qtty { get; set; }
        public double ReservedQtty { get; set; }
        public double CurrentQtty { get; set; }

        /// <summary>The lots in stock, in the order they came in.</summary>
        public static List<StoreRow> LoadLotList() =>
            GlobalData.WHPro.dbApp.ExecuteDataset("SELECT s.ID, s.GoodID, s.ObjectID, s.LotID, s.Qtty, l.Lot FROM store s LEFT JOIN lots l ON l.ID = s.LotID WHERE s.Qtty > 0 ORDER BY s.ID").Tables[0].AsEnumerable()
                .Select(r => new StoreRow
                {
                    Id = Convert.ToInt32(r["ID"]), GoodId = Convert.ToInt32(r["GoodID"]), ObjectId = Convert.ToInt32(r["ObjectID"]), LotId = Convert.ToInt32(r["LotID"]),
                    Lot = r["Lot"] as string, Qtty = Convert.ToDouble(r["Qtty"]),
                }).ToList();
    }
}
