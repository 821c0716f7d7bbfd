/*
 * Holds one partner-group record (Id, Code, Name) with change notification on every setter;
 * PartnerRow.LoadPartnerGroupRow creates it from the first PartnersGroups row found.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class PartnerGroupRow : System.ComponentModel.INotifyPropertyChanged
    {
        private int id;
        private string code;
        private string name;

        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }
        public string Code
        {
            get { return code; }
            set { code = value; OnPropertyChanged("Code"); }
        }
        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged("Name"); }
        }

        public PartnerGroupRow()
        {

        }
        public PartnerGroupRow(int _id, string _code, string _name)
        {
            Id = _id;
            Code = _code;
            Name = _name;
        }

        /// <summary>
        /// Code and Name are trimmed via ?., so a padded "A1  " becomes "A1" and DBNull stays null;
        /// ID must be a non-null Int32.
        /// </summary>
        public PartnerGroupRow(DataRow _goodRow)
        {
            Id = _goodRow.Field<int>("ID");
            Code = _goodRow.Field<string>("Code")?.Trim();
            Name = _goodRow.Field<string>("Name")?.Trim();
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// PropertyChanged is null while nothing subscribes, so the check lets setters run before
        /// any binding exists.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
