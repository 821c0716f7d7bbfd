/*
 * Backs the balance picker dialog: it holds the balances to choose from and the one chosen, and
 * raises PropertyChanged when the choice changes.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using Operations;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the balance picker: the balances (products) of a virtual-warehouse store and
    /// the one chosen.
    /// </summary>
    public class SelectBalanceViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Null until the view selects a balance.
        /// </summary>
        private BalanceExtended selectedBalance;

        public ObservableCollection<BalanceExtended> Balances { get; set; }

        public BalanceExtended SelectedBalance
        {
            get { return selectedBalance; }
            set
            {
                selectedBalance = value;
                OnPropertyChanged("SelectedBalance");
            }
        }

        /// <summary>
        /// Keeps the caller's collection instance rather than copying it, so the caller's later
        /// changes appear in the list.
        /// </summary>
        public SelectBalanceViewModel(ObservableCollection<BalanceExtended> balances)
        {
            Balances = balances;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            // With no subscriber, nothing is raised.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
