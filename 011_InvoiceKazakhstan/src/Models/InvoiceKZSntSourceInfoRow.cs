using System;
using System.ComponentModel;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A row of InvoiceKZSntSourceInfo: the service's documents already read, so that the next sync resumes after the last one.</summary>
    public class InvoiceKZSntSourceInfoRow : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        private long id;
        public long Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }
        private long sntId;
        public long SntId
        {
            get { return sntId; }
            set { sntId = value; OnPropertyChanged("SntId"); }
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
        private string direction;
        public string Direction
        {
            get { return direction; }
            set { direction = value; OnPropertyChanged("Direction"); }
        }
        private string tin;
        public string Tin
        {
            get { return tin; }
            set { tin = value; OnPropertyChanged("Tin"); }
        }

        public InvoiceKZSntSourceInfoRow()
        {
        }

        public InvoiceKZSntSourceInfoRow(DataRow _row)
        {
            Id = Convert.ToInt64(_row["ID"]);
            SntId = Convert.ToInt64(_row["SntID"]);
            RegisterNum = _row.Field<string>("RegisterNum")?.Trim();
            LastUpdateDate = _row.Field<DateTime?>("LastUpdateDate") ?? DateTime.MinValue;
            InputDate = _row.Field<DateTime?>("InputDate") ?? DateTime.MinValue;
            Direction = _row.Field<string>("Direction")?.Trim();
            Tin = _row.Field<string>("Tin")?.Trim();
        }

        public InvoiceKZSntSourceInfoRow(long id, long sntId, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string direction, string tin)
        {
            Id = id;
            SntId = sntId;
            RegisterNum = registerNum;
            LastUpdateDate = lastUpdateDate;
            InputDate = inputDate;
            Direction = direction;
            Tin = tin;
        }

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        /// <summary>The last document read (of the direction) for the session's taxpayer, or a start point before any document.</summary>
        public static InvoiceKZSntSourceInfoRow GetLastUpdateRow(string direction)
        {
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZSntSourceInfo Where Direction = ? and Tin = ? Order by LastUpdateDate desc, SntID desc", direction, Facades.SessionDataManagerFacade.getSessionTin());
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
                return new InvoiceKZSntSourceInfoRow(_ds.Tables[0].Rows[0]);
            return new InvoiceKZSntSourceInfoRow() { LastUpdateDate = new DateTime(2018, 11, 4), SntId = 0 };
        }

        public static bool HasSntSourceInfoRow(DateTime lastUpdateDate, long id, string direction, string tin)
        {
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZSntSourceInfo Where LastUpdateDate = ? And SntID = ? And Direction = ? and Tin = ?", lastUpdateDate, id, direction, tin);
            return _ds.Tables[0].Rows.Count > 0;
        }

        public static void InsertSntSourceInfoRow(InvoiceKZSntSourceInfoRow row)
        {
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct INSERT INTO InvoiceKZSntSourceInfo(SntID, RegisterNum, LastUpdateDate, InputDate, Direction, Tin) Values (?, ?, ?, ?, ?, ?)",
                row.SntId, row.RegisterNum, row.LastUpdateDate, row.InputDate, row.Direction, row.Tin);
        }
    }
}
