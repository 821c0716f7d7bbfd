/*
 * Backs a dialog for choosing an uninvoiced sale. It holds two lists fetched from
 * SessionDataManagerFacade: one from GetUninvoicedSalesInfoList and one from
 * GetUnadpatedSalesInfoList. Sales is never filled directly; it only points at whichever of the
 * two collections IsAdaptedList selects, and each switch clears the selection. SearchCommand
 * refetches both lists and then re-applies the current flag, so Sales follows the new collections.
 */
using InvoiceKazakhstan.Facades;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SelectUninvoicedSaleViewModel : INotifyPropertyChanged
    {
        #region Поля

        private MyInvoiceInfo selectedInvoice;

        private MyInvoiceInfo selectedItem;

        private bool acctIsSelected;

        private bool isAdaptedList;
        public System.Collections.ObjectModel.ObservableCollection<Partner> partners;


        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> sales;

        private RelayCommand searchCommand;
        #endregion

        #region Свойства
        /// <summary>
        /// Both start empty, so Sales always has a collection to point at, even before anything is
        /// fetched.
        /// </summary>
        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> adaptedSales = new System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo>();
        private System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> unadaptedSales = new System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo>();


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
        /// Assigning the flag re-points Sales and sets SelectedItem to null, which also drops
        /// AcctIsSelected to false. This happens even when the value is unchanged. For example,
        /// true shows AdaptedSales and false shows UnadaptedSales.
        /// </summary>
        public bool IsAdaptedList
        {
            get { return isAdaptedList; }
            set
            {
                isAdaptedList = value;
                Sales = value ? AdaptedSales : UnadaptedSales;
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
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> Sales
        {
            get { return sales; }
            set
            {
                sales = value;
                OnPropertyChanged("Sales");
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> AdaptedSales
        {
            get { return adaptedSales; }
            set
            {
                adaptedSales = value;
                OnPropertyChanged("UnadaptedSales");
            }
        }
        public System.Collections.ObjectModel.ObservableCollection<MyInvoiceInfo> UnadaptedSales
        {
            get { return unadaptedSales; }
            set
            {
                unadaptedSales = value;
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
        /// Sales would point at the empty collection from the field initializer and stay there
        /// until a search.
        /// </summary>
        public SelectUninvoicedSaleViewModel(MyInvoiceInfo _selectedInvoice, Criteria _criteria)
        {
            SelectedInvoice = _selectedInvoice;

            AdaptedSales = SessionDataManagerFacade.GetUninvoicedSalesInfoList(_criteria);
            UnadaptedSales = SessionDataManagerFacade.GetUnadpatedSalesInfoList(_criteria);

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
                        // Each fetch replaces the collection object, so Sales still refers to the
                        // old collection until the flag is re-applied below.
                        AdaptedSales = SessionDataManagerFacade.GetUninvoicedSalesInfoList(Criteria);
                        UnadaptedSales = SessionDataManagerFacade.GetUnadpatedSalesInfoList(Criteria);
                        // The self-assignment runs the IsAdaptedList setter, so Sales picks up the
                        // freshly fetched collection for the current mode. As a side effect, every
                        // search also clears the selection.
                        IsAdaptedList = IsAdaptedList;
                    }));
            }
        }
    }
}
