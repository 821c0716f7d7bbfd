/*
 * Maps rows of InvoiceKZEsfSourceInfo, adding the service's invoice id and a direction text to the
 * fields held by the base class. GetLastUpdateRow picks the point to read from for one direction
 * and the session's taxpayer. HasEsfSourceInfoRow tests whether a document with a given update
 * time is already stored, and InsertEsfSourceInfoRow writes a new row.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A row of InvoiceKZEsfSourceInfo: the service's documents already read, so that the next sync resumes after the last one.</summary>
    public class InvoiceKZEsfSourceInfoRow : InvoiceKZSourceInfoRow
    {
        private long invoiceId;
        public long InvoiceId
        {
            get { return invoiceId; }
            set { invoiceId = value; OnPropertyChanged("InvoiceId"); }
        }
        private string direction;
        public string Direction
        {
            get { return direction; }
            set { direction = value; OnPropertyChanged("Direction"); }
        }

        public InvoiceKZEsfSourceInfoRow()
        {
        }

        public InvoiceKZEsfSourceInfoRow(DataRow _row) : base(_row)
        {
            // Convert.ToInt64 accepts any integer column type; a DBNull value throws.
            InvoiceId = Convert.ToInt64(_row["InvoiceID"]);
            Direction = _row.Field<string>("Direction")?.Trim();
        }

        public InvoiceKZEsfSourceInfoRow(long id, long invoiceId, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string direction, string tin) : base(id, registerNum, lastUpdateDate, inputDate, tin)
        {
            InvoiceId = invoiceId;
            Direction = direction;
        }

        /// <summary>The last document read (of the direction) for the session's taxpayer, or a start point before any document.</summary>
        public static InvoiceKZEsfSourceInfoRow GetLastUpdateRow(string direction)
        {
            // The newest LastUpdateDate wins, and among rows with the same time the higher
            // InvoiceID wins. Example: rows (T, 12) and (T, 15) give 15.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZEsfSourceInfo Where Direction = ? and Tin = ? Order by LastUpdateDate desc, InvoiceID desc", direction, Facades.SessionDataManagerFacade.getSessionTin());
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
                return new InvoiceKZEsfSourceInfoRow(_ds.Tables[0].Rows[0]);
            // With no rows, the fallback carries a fixed start date and InvoiceId 0, while
            // Direction, Tin and RegisterNum stay null.
            return new InvoiceKZEsfSourceInfoRow() { LastUpdateDate = new DateTime(2018, 11, 4), InvoiceId = 0 };
        }

        public static bool HasEsfSourceInfoRow(DateTime lastUpdateDate, long id, string direction, string tin)
        {
            // All four values must match exactly, including the time part of LastUpdateDate.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZEsfSourceInfo Where LastUpdateDate = ? And InvoiceID = ? And Direction = ? and Tin = ?", lastUpdateDate, id, direction, tin);
            return _ds.Tables[0].Rows.Count > 0;
        }

        public static void InsertEsfSourceInfoRow(InvoiceKZEsfSourceInfoRow row)
        {
            // Id is not written. Direction and Tin are inserted exactly as the row holds them.
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct INSERT INTO InvoiceKZEsfSourceInfo(InvoiceID, RegisterNum, LastUpdateDate, InputDate, Direction, Tin) Values (?, ?, ?, ?, ?, ?)",
                row.InvoiceId, row.RegisterNum, row.LastUpdateDate, row.InputDate, row.Direction, row.Tin);
        }
    }
}
