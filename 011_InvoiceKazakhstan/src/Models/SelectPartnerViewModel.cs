using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// View model of the partner picker: the warehouse's partners that are not deleted, and the one
    /// chosen (read by the caller after the dialog closes with OK).
    /// </summary>
    public class SelectPartnerViewModel : INotifyPropertyChanged
    {
        private PartnerRow selectedPartner;

        public ObservableCollection<PartnerRow> Partners { get; set; }

        public PartnerRow SelectedPartner
        {
            get { return selectedPartner; }
            set
            {
                selectedPartner = value;
                OnPropertyChanged("SelectedPartner");
            }
        }

        public SelectPartnerViewModel()
        {
            Partners = new ObservableCollection<PartnerRow>();
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Partners Where Deleted = 0 Order by Company", new object[0]).Tables[0].Rows)
            {
                Partners.Add(new PartnerRow(row));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
