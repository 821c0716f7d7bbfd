using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// View model of the older goods picker: the goods groups, the goods of the chosen group, and
    /// the chosen good. In select mode the window is used to pick a good rather than to browse.
    /// </summary>
    public class SelectGoodViewModel : INotifyPropertyChanged
    {
        private GoodGroupRow selectedGroup;
        private List<GoodRow> goods = new List<GoodRow>();
        private GoodRow selectedGood;

        public bool SelectMode { get; set; }

        public ObservableCollection<GoodGroupRow> Groups { get; set; }

        public GoodGroupRow SelectedGroup
        {
            get { return selectedGroup; }
            set
            {
                selectedGroup = value;
                // The goods of the group are read each time a group is chosen.
                Goods = value == null ? new List<GoodRow>() : GoodGroupRow.GetGoodsByGroupId(value.Id);
                OnPropertyChanged("SelectedGroup");
            }
        }

        public List<GoodRow> Goods
        {
            get { return goods; }
            set
            {
                goods = value;
                OnPropertyChanged("Goods");
            }
        }

        public GoodRow SelectedGood
        {
            get { return selectedGood; }
            set
            {
                selectedGood = value;
                OnPropertyChanged("SelectedGood");
            }
        }

        public SelectGoodViewModel() : this(false)
        {
        }

        public SelectGoodViewModel(bool selectMode)
        {
            SelectMode = selectMode;
            Groups = new ObservableCollection<GoodGroupRow>();
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From GoodsGroups Order by Code", new object[0]).Tables[0].Rows)
            {
                Groups.Add(new GoodGroupRow(row));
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
