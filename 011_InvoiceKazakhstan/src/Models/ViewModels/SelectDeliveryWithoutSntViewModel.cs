/*
 * Backs a window for picking one delivery within a date range. The constructor loads deliveries
 * from SessionDataManagerFacade for the last three days and copies them into FiltredDeliveries,
 * which is the list the view shows. Every change raised by the Criteria object rebuilds that
 * filtered list from Deliveries, and SearchCommand reloads Deliveries from the facade before
 * rebuilding it. All edits to FiltredDeliveries go through the dispatcher of the thread that built
 * the instance, under a lock shared by all instances. Confirm hands the selected delivery to
 * SessionDataManagerFacade and Cancel hands it null; both detach the Criteria handler and close
 * the window passed as the command parameter.
 */
namespace InvoiceKazakhstan.Models.ViewModels
{
    using System;
    using System.Threading;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Threading;
    using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
    using InvoiceKazakhstan.Facades;
    using InvoiceKazakhstan.TaxpayerStoreWebService;

    public class SelectDeliveryWithoutSntViewModel : INotifyPropertyChanged
    {
        #region Fields
        /// <summary>
        /// Captured at construction, so it is the dispatcher of the thread that creates the view
        /// model; the Invoke calls below run the collection edits on that thread and block the
        /// caller until they finish.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
        /// <summary>
        /// Static, so one lock is shared by every instance of this view model.
        /// </summary>
        private static object locker = new object();
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;

        private Delivery selectedItem;
        private bool acctIsSelected;
        private ObservableCollection<Delivery> deliveries;
        private ObservableCollection<Delivery> filtredDeliveries = new ObservableCollection<Delivery>();
        private Criteria criteria = new Criteria();
        #endregion

        public Delivery SelectedItem
        {
            get { return selectedItem; }
            set
            {
                selectedItem = value;
                // AcctIsSelected mirrors whether a delivery is selected: a non-null value sets it
                // true and null sets it false, both before SelectedItem's own change is raised.
                if(value != null )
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
        public ObservableCollection<Delivery> Deliveries
        {
            get { return deliveries; }
            set
            {
                deliveries = value;
                OnPropertyChanged("Deliveries");
            }
        }
        public ObservableCollection<Delivery> FiltredDeliveries
        {
            get { return filtredDeliveries; }
            set
            {
                filtredDeliveries = value;
                OnPropertyChanged("FiltredDeliveries ");
            }
        }
        public Criteria Criteria
        {
            get
            {
                return criteria;
            }
            set
            {
                criteria = value;
                OnPropertyChanged("Criteria");
            }
        }

        public SelectDeliveryWithoutSntViewModel()
        {
            // The initializer assigns dateFrom and dateTo before any handler is attached, so these
            // assignments never trigger RefilterSnt; the range starts three days ago and ends now,
            // both at the current time of day.
            this.Criteria = new Criteria { dateFrom = DateTime.Now.AddDays(-3), dateTo = DateTime.Now };
            this.Deliveries = SessionDataManagerFacade.GetDeliveryWithoutSntInfoList(this.Criteria);
            // The initial fill copies every loaded delivery without the date check that
            // RefilterSnt applies.
            foreach (Delivery item in Deliveries)
            {
                addFiltredSntInfo(item);
            }
            // The handler is tied to this particular Criteria object; assigning a new object to
            // Criteria later does not move it, and Confirm and Cancel detach it from whatever
            // Criteria holds at that time.
            this.Criteria.PropertyChanged += Criteria_PropertyChanged;
        }

        private void Criteria_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            RefilterSnt();
        }

        private void RefilterSnt()
        {
            // Clearing first means the list is rebuilt from scratch on each change, so a delivery
            // never appears twice.
            this.ClearFiltredSntInfo();
            foreach (Delivery item in Deliveries)
            {
                // Keeps a delivery when its turnoverDate, parsed by DateTime.Parse under the
                // current culture, lies in the closed range dateFrom..dateTo; a date equal to
                // either bound is kept, and an unparseable string throws FormatException out of
                // the refilter.
                if (DateTime.Compare(DateTime.Parse(item.turnoverDate), this.criteria.dateFrom) >= 0 && DateTime.Compare(DateTime.Parse(item.turnoverDate), this.criteria.dateTo) <= 0)
                {
                    addFiltredSntInfo(item);
                }
            }
        }
        /// <summary>
        /// Стираем коллекцию в потоке отображения
        /// </summary>
        public void ClearFiltredSntInfo()
        {
            // Invoke is synchronous, so the list is already empty before the loop in RefilterSnt
            // starts adding.
            dispatcher.Invoke(new Action(() => {
                Thread currentThread = Thread.CurrentThread;
                lock (locker)
                {
                    this.FiltredDeliveries.Clear();
                }
            }));
        }
        /// <summary>
        /// Добавляем элемент в коллекцию в потоке отображения
        /// </summary>
        public void addFiltredSntInfo(Delivery item)
        {
            dispatcher.Invoke(new Action(() => {
                Thread currentThread = Thread.CurrentThread;
                lock (locker)
                {
                    this.FiltredDeliveries.Add(item);
                }
            }));
        }




        #region Events
        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
        #endregion

        #region Команды
        private RelayCommand searchCommand;
        public RelayCommand SearchCommand
        {
            get
            {
                return searchCommand ??
                      (searchCommand = new RelayCommand(obj =>
                      {
                          // Reloads with the current Criteria and then refilters, so the filter
                          // runs over the new Deliveries; the collection edits are marshalled
                          // through the dispatcher.
                          Deliveries = SessionDataManagerFacade.GetDeliveryWithoutSntInfoList(this.Criteria);
                          RefilterSnt();
                      },
                      (obj) => true));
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
                          // Passes only when the parameter's runtime type derives directly from
                          // Window; a bare Window or a window two levels down is ignored and
                          // nothing happens.
                          if (obj != null && (obj.GetType().BaseType == typeof(Window)))
                          {
                              SessionDataManagerFacade.setDeliveryForLink(selectedItem);
                              // Detaching before closing stops later Criteria changes from
                              // refilling this instance's list.
                              this.Criteria.PropertyChanged -= Criteria_PropertyChanged;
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
                              // Null tells SessionDataManagerFacade that no delivery was chosen.
                              SessionDataManagerFacade.setDeliveryForLink(null);
                              this.Criteria.PropertyChanged -= Criteria_PropertyChanged;
                              ((Window)obj).Close();
                          }

                      },
                      (obj) => true));
            }
        }
        #endregion

    }
}
