/*
 * Backs a dialog that lists deliveries for a search criteria object and tracks the row the user
 * picks, next to an invoice handed in by the caller. The constructor loads the list once from
 * SessionDataManagerFacade with the given criteria. SearchCommand reloads it with whatever
 * Criteria holds at that moment. Each load replaces the Deliveries collection instead of editing
 * it, and raises a change so a bound view rebinds. Picking a row also sets AcctIsSelected, which a
 * view can bind to.
 */
using InvoiceKazakhstan.Facades;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SelectReturnDeliveryViewModel : INotifyPropertyChanged
    {
        #region Поля

        private MyInvoiceInfo selectedInvoice;

        private MyInvoiceInfo selectedItem;

        private bool acctIsSelected;

        public System.Collections.ObjectModel.ObservableCollection<Partner> partners;
        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> deliveries;

        private RelayCommand searchCommand;
        #endregion

        #region Свойства
        public MyInvoiceInfo SelectedInvoice
        {

            get { return selectedInvoice; }
            set
            {
                selectedInvoice = value;
                OnPropertyChanged("SelectedInvoice");
            }
        }

        /// <summary>
        /// A non-null item sets AcctIsSelected to true and null sets it to false, so the flag
        /// always mirrors whether a row is chosen. The flag's change is raised before
        /// SelectedItem's own change.
        /// </summary>
        public MyInvoiceInfo SelectedItem
        {
            get { return selectedItem; }
            set
            {
                selectedItem = value;
                if (value != null)
                {
                    AcctIsSelected = true;
                }
                else
                {
                    AcctIsSelected = false;
                }

                OnPropertyChanged("SelectedItem");
            }

        }

        public bool AcctIsSelected
        {
            get { return acctIsSelected; }
            set
            {
                acctIsSelected = value;

                OnPropertyChanged("AcctIsSelected");
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<Partner> Partners
        {
            get { return partners; }
            set
            {
                partners = value;
                OnPropertyChanged("Partners");
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> Deliveries
        {
            get { return deliveries; }
            set
            {
                deliveries = value;
                OnPropertyChanged("Deliveries");
            }
        }

        public Criteria Criteria
        {
            get { return criteria; }
            set
            {
                criteria = value;
                OnPropertyChanged("Criteria");
            }
        }

        private Criteria criteria = new Criteria();
        #endregion

        #region Конструкторы
        /// <summary>
        /// Deliveries are fetched with the _criteria argument before Criteria is assigned. Criteria
        /// then holds the very object the caller passed, so edits made to it through this view
        /// model are visible to the caller too.
        /// </summary>
        public SelectReturnDeliveryViewModel(MyInvoiceInfo _selectedInvoice, Criteria _criteria)
        {
            SelectedInvoice = _selectedInvoice;

            Deliveries = SessionDataManagerFacade.GetDeliveriesInfoList(_criteria);

            Criteria = _criteria;
        }
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;
        // Создаем событие PropertyChanged
        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        public RelayCommand SearchCommand
        {
            get
            {
                // The command is created on the first read, and that same instance is returned
                // from then on. Each run fetches a fresh collection for the current Criteria and
                // assigns it to Deliveries, which raises the Deliveries change.
                return searchCommand ??
                    (searchCommand = new RelayCommand(obj =>
                    {
                        Deliveries = SessionDataManagerFacade.GetDeliveriesInfoList(Criteria);
                    }));
            }
        }
    }
}
