/*
 * Backs a dialog for choosing an uninvoiced delivery. It holds two lists fetched from
 * SessionDataManagerFacade: one from GetUninvoicedAdaptedDeliveriesInfoList and one from
 * GetUnadpatedDeliveriesInfoList. Deliveries is never filled directly; it only points at whichever
 * of the two collections IsAdaptedList selects, and each switch clears the selection.
 * SearchCommand refetches both lists and then re-applies the current flag, so Deliveries follows
 * the new collections.
 */
using InvoiceKazakhstan.Facades;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SelectUninvoicedDeliveryViewModel : INotifyPropertyChanged
    {
        #region Поля

        private MyInvoiceInfo selectedInvoice;

        private MyInvoiceInfo selectedItem;

        private bool acctIsSelected;

        private bool isAdaptedList;
        public System.Collections.ObjectModel.ObservableCollection<Partner> partners;


        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> deliveries;

        private RelayCommand searchCommand;
        #endregion

        #region Свойства
        /// <summary>
        /// Both start empty, so Deliveries always has a collection to point at, even before
        /// anything is fetched.
        /// </summary>
        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> adaptedDeliveries = new System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo>();
        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> unadaptedDeliveries = new System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo>();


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
        /// A non-null item sets AcctIsSelected to true and null sets it to false. The flag's change
        /// is raised before SelectedItem's.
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

        /// <summary>
        /// Assigning the flag re-points Deliveries and sets SelectedItem to null, which also drops
        /// AcctIsSelected to false. This happens even when the value is unchanged. For example,
        /// true shows AdaptedDeliveries and false shows UnadaptedDeliveries.
        /// </summary>
        public bool IsAdaptedList
        {
            get { return isAdaptedList; }
            set
            {
                isAdaptedList = value;
                Deliveries = value ? AdaptedDeliveries : UnadaptedDeliveries;
                SelectedItem = null;
                OnPropertyChanged("IsAdaptedList");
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
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> AdaptedDeliveries
        {
            get { return adaptedDeliveries; }
            set
            {
                adaptedDeliveries = value;
                OnPropertyChanged("UnadaptedDeliveries");
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> UnadaptedDeliveries
        {
            get { return unadaptedDeliveries; }
            set
            {
                unadaptedDeliveries = value;
                OnPropertyChanged("UnadaptedDeliveries");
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
        /// Both lists are fetched with _criteria before IsAdaptedList is set. In the other order,
        /// Deliveries would point at the empty collection from the field initializer and stay there
        /// until a search.
        /// </summary>
        public SelectUninvoicedDeliveryViewModel(MyInvoiceInfo _selectedInvoice, Criteria _criteria)
        {
            SelectedInvoice = _selectedInvoice;

            AdaptedDeliveries = SessionDataManagerFacade.GetUninvoicedAdaptedDeliveriesInfoList(_criteria);
            UnadaptedDeliveries = SessionDataManagerFacade.GetUnadpatedDeliveriesInfoList(_criteria);

            Criteria = _criteria;
            IsAdaptedList = true;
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
                // Created on the first read, and the same instance is returned after that.
                return searchCommand ??
                    (searchCommand = new RelayCommand(obj =>
                    {
                        // Each fetch replaces the collection object, so Deliveries still refers to
                        // the old collection until the flag is re-applied below.
                        AdaptedDeliveries = SessionDataManagerFacade.GetUninvoicedAdaptedDeliveriesInfoList(Criteria);
                        UnadaptedDeliveries = SessionDataManagerFacade.GetUnadpatedDeliveriesInfoList(Criteria);
                        // The self-assignment runs the IsAdaptedList setter, so Deliveries picks
                        // up the freshly fetched collection for the current mode. As a side
                        // effect, every search also clears the selection.
                        IsAdaptedList = IsAdaptedList;
                    }));
            }
        }
    }
}
