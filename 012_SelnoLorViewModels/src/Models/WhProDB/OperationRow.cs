/*
 * Reads the rows of one warehouse document from operations and writes a row's changed quantity and
 * price back. LoadOperationRowByAcct picks the rows by Acct and OperType, converts IDs to int and
 * amounts to double, and keeps them in ID order. UpdateOperationRow saves only Qtty and PriceOut
 * for the row with the object's Id, so any other property changed in memory stays unsaved.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TelbebexUtilityCenter;

namespace SelnoLor.Models.WhProDB
{
    /// <summary>A row of a warehouse document (operations); UpdateOperationRow writes its quantity and price back.</summary>
    public class OperationRow
    {
        public int Id { get; set; }
        public int GoodId { get; set; }
        public int PartnerId { get; set; }
        public int ObjectId { get; set; }
        public int OperatorId { get; set; }
        public int LotId { get; set; }
        public double Qtty { get; set; }
        public double PriceOut { get; set; }
        public string Note { get; set; }
        public DateTime Date { get; set; }

        /// <summary>The rows of the document with this number and operation type, in their order.</summary>
        public static List<OperationRow> LoadOperationRowByAcct(int acct, int operType) =>
            GlobalData.WHPro.dbApp.ExecuteDataset("SELECT * FROM operations WHERE Acct = ? AND OperType = ? ORDER BY ID", acct, operType).Tables[0].AsEnumerable()
                .Select(r => new OperationRow
                {
                    Id = Convert.ToInt32(r["ID"]), GoodId = Convert.ToInt32(r["GoodID"]), PartnerId = Convert.ToInt32(r["PartnerID"]), ObjectId = Convert.ToInt32(r["ObjectID"]),
                    OperatorId = Convert.ToInt32(r["OperatorID"]), LotId = Convert.ToInt32(r["LotID"]), Qtty = Convert.ToDouble(r["Qtty"]), PriceOut = Convert.ToDouble(r["PriceOut"]),
                    Note = r["Note"] as string, Date = Convert.ToDateTime(r["Date"]),
                }).ToList();

        /// <summary>
        /// The statement matches by ID alone, so only the row this object was loaded from changes;
        /// the document's other rows keep their values.
        /// </summary>
        public void UpdateOperationRow()
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE operations SET Qtty = ?, PriceOut = ? WHERE ID = ?", Qtty, PriceOut, Id);
        }
    }
}
