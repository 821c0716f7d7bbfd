/*
 * Maps rows of InvoiceKZSntSourceInfo, adding the service's SNT id and a direction text to the
 * fields held by the base class. GetLastUpdateRow picks the point to read from for one direction
 * and the session's taxpayer. HasSntSourceInfoRow tests whether a document with a given update
 * time is already stored, and InsertSntSourceInfoRow writes a new row.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A row of InvoiceKZSntSourceInfo: the service's documents already read, so that the next sync resumes after the last one.</summary>
    public class InvoiceKZSntSourceInfoRow : InvoiceKZSourceInfoRow
    {
        private long sntId;
        public long SntId
        {
            get { return sntId; }
            set { sntId = value; OnPropertyChanged("SntId"); }
        }
        private string direction;
        public string Direction
        {
            get { return direction; }
            set { direction = value; OnPropertyChanged("Direction"); }
        }

        public InvoiceKZSntSourceInfoRow()
        {
        }

        public InvoiceKZSntSourceInfoRow(DataRow _row) : base(_row)
        {
            // Convert.ToInt64 accepts any integer column type; a DBNull value throws.
            SntId = Convert.ToInt64(_row["SntID"]);
            Direction = _row.Field<string>("Direction")?.Trim();
        }

        public InvoiceKZSntSourceInfoRow(long id, long sntId, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string direction, string tin) : base(id, registerNum, lastUpdateDate, inputDate, tin)
        {
            SntId = sntId;
            Direction = direction;
        }

        /// <summary>The last document read (of the direction) for the session's taxpayer, or a start point before any document.</summary>
        public static InvoiceKZSntSourceInfoRow GetLastUpdateRow(string direction)
        {
            // The newest LastUpdateDate wins, and among rows with the same time the higher SntID
            // wins. Example: rows (T, 8) and (T, 9) give 9.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZSntSourceInfo Where Direction = ? and Tin = ? Order by LastUpdateDate desc, SntID desc", direction, Facades.SessionDataManagerFacade.getSessionTin());
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
                return new InvoiceKZSntSourceInfoRow(_ds.Tables[0].Rows[0]);
            // With no rows, the fallback carries a fixed start date and SntId 0, while Direction,
            // Tin and RegisterNum stay null.
            return new InvoiceKZSntSourceInfoRow() { LastUpdateDate = new DateTime(2018, 11, 4), SntId = 0 };
        }

        public static bool HasSntSourceInfoRow(DateTime lastUpdateDate, long id, string direction, string tin)
        {
            // All four values must match exactly, including the time part of LastUpdateDate.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZSntSourceInfo Where LastUpdateDate = ? And SntID = ? And Direction = ? and Tin = ?", lastUpdateDate, id, direction, tin);
            return _ds.Tables[0].Rows.Count > 0;
        }

        public static void InsertSntSourceInfoRow(InvoiceKZSntSourceInfoRow row)
        {
            // Id is not written. Direction and Tin are inserted exactly as the row holds them.
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct INSERT INTO InvoiceKZSntSourceInfo(SntID, RegisterNum, LastUpdateDate, InputDate, Direction, Tin) Values (?, ?, ?, ?, ?, ?)",
                row.SntId, row.RegisterNum, row.LastUpdateDate, row.InputDate, row.Direction, row.Tin);
        }
    }
}
