/*
 * Holds the fields shared by the three source-info row types and raises PropertyChanged from each
 * setter. Derived classes build it either from a DataRow, reading ID, RegisterNum, LastUpdateDate,
 * InputDate and Tin, or from explicit values. Their parameterless constructors use the protected
 * empty one and set fields afterwards.
 */
using System;
using System.ComponentModel;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// What the rows of the mirror tables (InvoiceKZEsfSourceInfo, InvoiceKZSntSourceInfo,
    /// InvoiceKZUFormSourceInfo) share: a service's document already read, so that the next sync
    /// resumes after the last one.
    /// </summary>
    public abstract class InvoiceKZSourceInfoRow : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        private long id;
        public long Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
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

        protected InvoiceKZSourceInfoRow()
        {
        }

        protected InvoiceKZSourceInfoRow(DataRow _row)
        {
            // Convert.ToInt64 accepts any integer column type for ID.
            Id = Convert.ToInt64(_row["ID"]);
            RegisterNum = _row.Field<string>("RegisterNum")?.Trim();
            // A null date column becomes DateTime.MinValue rather than throwing; the same applies
            // to InputDate.
            LastUpdateDate = _row.Field<DateTime?>("LastUpdateDate") ?? DateTime.MinValue;
            InputDate = _row.Field<DateTime?>("InputDate") ?? DateTime.MinValue;
            // Strings are trimmed, and a null column stays null.
            Tin = _row.Field<string>("Tin")?.Trim();
        }

        protected InvoiceKZSourceInfoRow(long id, string registerNum, DateTime lastUpdateDate, DateTime inputDate, string tin)
        {
            Id = id;
            RegisterNum = registerNum;
            LastUpdateDate = lastUpdateDate;
            InputDate = inputDate;
            Tin = tin;
        }

        public void OnPropertyChanged(string prop = "")
        {
            // Nothing is raised when no one is subscribed.
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
