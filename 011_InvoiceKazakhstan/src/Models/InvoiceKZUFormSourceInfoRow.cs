using System;
using System.ComponentModel;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A row of InvoiceKZUFormSourceInfo: the service's documents already read, so that the next sync resumes after the last one.</summary>
    public class InvoiceKZUFormSourceInfoRow : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        private long id;
        public long Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }
        private long uFormId;
        public long UFormId
        {
            get { return uFormId; }
            set { uFormId = value; OnPropertyChanged("UFormId"); }
        }
        private string registerNum;
        public string RegisterNum
        {
            get { return registerNum; }
            set { registerNum = value; OnPropertyChanged("RegisterNum"); }
        }
        private DateTime lastUpdateDate;
        public DateTime LastUpdateDate
        {
            get { return lastUpdateDate; }
            set { lastUpdateDate = value; OnPropertyChanged("LastUpdateDate"); }
        }
        private DateTime inputDate;
        public DateTime InputDate
        {
            get { return inputDate; }
            set { inputDate = value; OnPropertyChanged("InputDate"); }
        }
        private string tin;
        public string Tin
        {
            get { return tin; }
            set { tin = value; OnPropertyChanged("Tin"); }
        }

        public InvoiceKZUFormSourceInfoRow()
        {
        }

        public InvoiceKZUFormSourceInfoRow(DataRow _row)
        {
            Id = Convert.ToInt64(_row["ID"]);
            UFormId = Convert.ToInt64(_row["UFormID"]);
            RegisterNum = _row.Field<string>("RegisterNum")?.Trim();
            LastUpdateDate = _row.Field<DateTime?>("LastUpdateDate") ?? DateTime.MinValue;
            InputDate = _row.Field<DateTime?>("InputDate") ?? DateTime.MinValue;
            Tin = _row.Field<string>("Tin")?.Trim();
        }

        public InvoiceKZUFormSourceInfoRow(long id, long uFormId, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string tin)
        {
            Id = id;
            UFormId = uFormId;
            RegisterNum = registerNum;
            LastUpdateDate = lastUpdateDate;
            InputDate = inputDate;
            Tin = tin;
        }

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        /// <summary>The last document read (of the direction) for the session's taxpayer, or a start point before any document.</summary>
        public static InvoiceKZUFormSourceInfoRow GetLastUpdateRow()
        {
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZUFormSourceInfo Where Tin = ? Order by LastUpdateDate desc, UFormID desc", Facades.SessionDataManagerFacade.getSessionTin());
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
                return new InvoiceKZUFormSourceInfoRow(_ds.Tables[0].Rows[0]);
            return new InvoiceKZUFormSourceInfoRow() { LastUpdateDate = new DateTime(2018, 11, 4), UFormId = 0 };
        }

        public static bool HasUFormSourceInfoRow(DateTime lastUpdateDate, long id, string tin)
        {
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZUFormSourceInfo Where LastUpdateDate = ? And UFormID = ? And Tin = ?", lastUpdateDate, id, tin);
            return _ds.Tables[0].Rows.Count > 0;
        }

        public static void InsertUFormSourceInfoRow(InvoiceKZUFormSourceInfoRow row)
        {
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct INSERT INTO InvoiceKZUFormSourceInfo(UFormID, RegisterNum, LastUpdateDate, InputDate, Tin) Values (?, ?, ?, ?, ?)",
                row.UFormId, row.RegisterNum, row.LastUpdateDate, row.InputDate, row.Tin);
        }
    }
}
