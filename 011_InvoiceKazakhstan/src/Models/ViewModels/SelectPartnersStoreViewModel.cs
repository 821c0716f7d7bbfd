/*
 * Backs a window for picking one store of a taxpayer. Stores come either from the list passed to
 * the constructor or from GetCustomerStoresCommand, which asks the taxpayer store web service for
 * the stores registered to a TIN. FillStores replaces the contents of Stores, and Refilter copies
 * all of Stores into FiltredStores, which the view shows. There is no filter criterion, so both
 * lists hold the same items. Confirm hands SelectedItem to SessionDataManagerFacade and Cancel
 * hands null, and each then closes the window passed as the parameter.
 */
namespace InvoiceKazakhstan.Models.ViewModels
{
    using System.ComponentModel;
    using System.Collections.ObjectModel;
    using TaxpayerStoreWebService;
    using System.Windows;
    using InvoiceKazakhstan.Facades;

    public class SelectPartnersStoreViewModel : INotifyPropertyChanged
    {
        #region Fields
        private TaxpayerStoreWithOvdLicenseData selectedItem;
        private bool storeIsSelected;
        private ObservableCollection<TaxpayerStoreWithOvdLicenseData> stores;
        private ObservableCollection<TaxpayerStoreWithOvdLicenseData> filtredStores;
        #endregion

        public TaxpayerStoreWithOvdLicenseData SelectedItem
        {
            get { return selectedItem; }
            set
            {
                selectedItem = value;
                // StoreIsSelected tracks whether anything is selected: true for a non-null value
                // and false for null.
                if (value != null)
                {
                    StoreIsSelected = true;
                }
                else
                {
                    StoreIsSelected = false;
                }
                OnPropertyChanged("SelectedItem");
            }
        }
        public bool StoreIsSelected
        {
            get { return storeIsSelected; }
            set
            {
                storeIsSelected = value;
                OnPropertyChanged("StoreIsSelected");
            }
        }
        public ObservableCollection<TaxpayerStoreWithOvdLicenseData> Stores
        {
            get { return stores; }
            set
            {
                stores = value;
                OnPropertyChanged("Stores");
            }
        }
        public ObservableCollection<TaxpayerStoreWithOvdLicenseData> FiltredStores
        {
            get { return filtredStores; }
            set
            {
                filtredStores = value;
                OnPropertyChanged("FiltredStores");
            }
        }


        public SelectPartnersStoreViewModel()
        {
            this.Stores = new ObservableCollection<TaxpayerStoreWithOvdLicenseData>();
            this.FiltredStores = new ObservableCollection<TaxpayerStoreWithOvdLicenseData>();
        }

        public SelectPartnersStoreViewModel(ObservableCollection<TaxpayerStoreWithOvdLicenseData> partnerStoresList)
        {
            // The caller's collection itself becomes Stores, so a later FillStores clears and
            // refills the same collection the caller holds.
            this.Stores = partnerStoresList;
            this.FiltredStores = new ObservableCollection<TaxpayerStoreWithOvdLicenseData>();
            // Copies the passed stores into FiltredStores so the list shows them right away.
            this.Refilter();
        }

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        #region Команды
        private RelayCommand getCustomerStoresCommand;
        public RelayCommand GetCustomerStoresCommand
        {
            get
            {
                return getCustomerStoresCommand ??
                      (getCustomerStoresCommand = new RelayCommand(obj =>
                      {
                          if (obj != null)
                          {
                              // A parameter that is not a string yields null here, and that null
                              // is passed on as the TIN.
                              string tin = obj as string;
                              // Nothing is queried or changed unless the session starts; in that
                              // case the current stores stay as they are.
                              if (SessionServiceOperationsFacade.StartSession())
                              {
                                  // This instance is overwritten, because the called method must
                                  // assign an out argument.
                                  TaxpayerStoreListByTinResponse outData = new TaxpayerStoreListByTinResponse();
                                  TaxpayerStoreWebServiceOperationsFacade.getTaxpayerStoreByTin(out outData, tin, null, null);
                                  // FillStores must run before Refilter, since Refilter copies
                                  // whatever Stores holds at that moment.
                                  this.FillStores(outData.taxpayerStoreList);
                                  this.Refilter();
                              }
                          }

                      },
                      (obj) => true));
            }
        }

        /// <summary>
        /// Clears Stores in place and then adds the received stores in order; a null array makes
        /// the foreach throw NullReferenceException after Stores has already been cleared.
        /// </summary>
        private void FillStores(TaxpayerStoreWithOvdLicenseData[] taxpayerStoreList)
        {
            Stores.Clear();
            foreach (TaxpayerStoreWithOvdLicenseData storeData in taxpayerStoreList)
            {
                Stores.Add(storeData);
            }
        }

        /// <summary>
        /// Rebuilds FiltredStores as a full copy of Stores that keeps the same item references.
        /// </summary>
        private void Refilter()
        {
            filtredStores.Clear();
            foreach (TaxpayerStoreWithOvdLicenseData item in Stores)
            {
                filtredStores.Add(item);
            }
        }

        private RelayCommand confirmCommand;
        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                      (confirmCommand = new RelayCommand(obj =>
                      {
                          // Acts only when the parameter's type derives directly from Window;
                          // otherwise nothing is stored.
                          if(obj != null && (obj.GetType().BaseType == typeof(Window)))
                          {
                              SessionDataManagerFacade.setSelectedPartnerStore(selectedItem);
                              ((Window)obj).Close();
                          }
                         
                      },
                      (obj) => true));
            }
        }

        private RelayCommand cancelCommand;
        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                      (cancelCommand = new RelayCommand(obj =>
                      {
                          if (obj != null && (obj.GetType().BaseType == typeof(Window)))
                          {
                              // Null records that no store was chosen.
                              SessionDataManagerFacade.setSelectedPartnerStore(null);
                              ((Window)obj).Close();
                          }
                      },
                      (obj) => true));
            }
        }
        #endregion
    }
}
