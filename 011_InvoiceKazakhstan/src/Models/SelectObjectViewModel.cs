using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// View model of the object (point of sale / store) picker: the warehouse's objects that are not
    /// deleted, and the one chosen (read by the caller after the dialog closes with OK).
    /// </summary>
    public class SelectObjectViewModel : INotifyPropertyChanged
    {
        private ObjectRow selectedObject;

        public ObservableCollection<ObjectRow> Objects { get; set; }

        public ObjectRow SelectedObject
        {
            get { return selectedObject; }
            set
            {
                selectedObject = value;
                OnPropertyChanged("SelectedObject");
            }
        }

        public SelectObjectViewModel()
        {
            Objects = new ObservableCollection<ObjectRow>();
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Objects Where Deleted = 0 Order by Name", new object[0]).Tables[0].Rows)
            {
                Objects.Add(new ObjectRow(row));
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
