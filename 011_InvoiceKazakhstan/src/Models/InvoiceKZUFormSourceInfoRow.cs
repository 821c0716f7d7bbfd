/*
 * Maps rows of InvoiceKZUFormSourceInfo, adding the service's UForm id to the base fields; these
 * rows carry no direction. GetLastUpdateRow picks the point to read from for the session's
 * taxpayer. HasUFormSourceInfoRow tests whether a form with a given update time is already stored,
 * and InsertUFormSourceInfoRow writes a new row.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A row of InvoiceKZUFormSourceInfo: the service's documents already read, so that the next sync resumes after the last one.</summary>
    public class InvoiceKZUFormSourceInfoRow : InvoiceKZSourceInfoRow
    {
        private long uFormId;
        public long UFormId
        {
            get { return uFormId; }
            set { uFormId = value; OnPropertyChanged("UFormId"); }
        }

        public InvoiceKZUFormSourceInfoRow()
        {
        }

        public InvoiceKZUFormSourceInfoRow(DataRow _row) : base(_row)
        {
            // Convert.ToInt64 accepts any integer column type; a DBNull value throws.
            UFormId = Convert.ToInt64(_row["UFormID"]);
        }

        public InvoiceKZUFormSourceInfoRow(long id, long uFormId, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string tin) : base(id, registerNum, lastUpdateDate, inputDate, tin)
        {
            UFormId = uFormId;
        }

        /// <summary>The last document read (of the direction) for the session's taxpayer, or a start point before any document.</summary>
        public static InvoiceKZUFormSourceInfoRow GetLastUpdateRow()
        {
            // The query filters on the session's Tin only. The newest LastUpdateDate wins, and
            // among rows with the same time the higher UFormID wins.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZUFormSourceInfo Where Tin = ? Order by LastUpdateDate desc, UFormID desc", Facades.SessionDataManagerFacade.getSessionTin());
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
                return new InvoiceKZUFormSourceInfoRow(_ds.Tables[0].Rows[0]);
            // With no rows, the fallback carries a fixed start date and UFormId 0, while Tin and
            // RegisterNum stay null.
            return new InvoiceKZUFormSourceInfoRow() { LastUpdateDate = new DateTime(2018, 11, 4), UFormId = 0 };
        }

        public static bool HasUFormSourceInfoRow(DateTime lastUpdateDate, long id, string tin)
        {
            // All three values must match exactly, including the time part of LastUpdateDate.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZUFormSourceInfo Where LastUpdateDate = ? And UFormID = ? And Tin = ?", lastUpdateDate, id, tin);
            return _ds.Tables[0].Rows.Count > 0;
        }

        public static void InsertUFormSourceInfoRow(InvoiceKZUFormSourceInfoRow row)
        {
            // Id is not written, and Tin is inserted exactly as the row holds it.
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct INSERT INTO InvoiceKZUFormSourceInfo(UFormID, RegisterNum, LastUpdateDate, InputDate, Tin) Values (?, ?, ?, ?, ?)",
                row.UFormId, row.RegisterNum, row.LastUpdateDate, row.InputDate, row.Tin);
        }
    }
}
