/*
 * Backs a window for picking one sale that has no SNT, and hands the choice back through
 * SessionDataManagerFacade. The constructor loads deliveries for the last three days and copies
 * each one into FiltredDeliveries. After that, any property change on Criteria clears and refills
 * the filtered list locally, while SearchCommand first reloads from the facade. Every change to
 * FiltredDeliveries goes through the dispatcher captured at construction and a lock shared by all
 * instances. Confirm stores the selected delivery and Cancel stores null; both then unhook the
 * Criteria handler and close the window.
 */
using InvoiceKazakhstan.Facades;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Threading;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SelectSaleWithoutSntViewModel : INotifyPropertyChanged
    {
        CancellationTokenSource cancelTokenSource;
        CancellationToken token;

        #region Поля

        private Delivery selectedItem;

        private bool acctIsSelected;

        /// <summary>
        /// Static, so one lock object is shared by every instance of this view model.
        /// </summary>
        private static object locker = new object();

        /// <summary>
        /// Captured from the thread that constructs the view model. If that is the UI thread, the
        /// add and clear helpers update the bound list on it even when they are called from
        /// elsewhere.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher; 

        private ObservableCollection<Delivery> deliveries;
        private ObservableCollection<Delivery> filtredDeliveries = new ObservableCollection<Delivery>();

        private RelayCommand searchCommand;
        private RelayCommand confirmCommand;
        private RelayCommand cancelCommand;

        #endregion

        #region Свойства

        public Delivery SelectedItem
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
        public SelectSaleWithoutSntViewModel()
        {
            // dateFrom is three days before now and dateTo is now. The Criteria handler is not
            // attached yet, so this assignment does not trigger a refilter.
            Criteria = new Criteria() {
                dateFrom = DateTime.Now.AddDays(-3),
                dateTo = DateTime.Now,

            };
            Deliveries = SessionDataManagerFacade.GetSaleWithoutSntInfoList(Criteria);
            foreach(Delivery d in Deliveries)
            {
                addFiltredSntInfo(d);
            }
            // Attached last, after the first fill. From then on, every change to a Criteria
            // property re-runs RefilterSnt against the deliveries already loaded, without calling
            // the facade.
            Criteria.PropertyChanged += Criteria_PropertyChanged;
        }

        private void Criteria_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            RefilterSnt();
        }
        /// <summary>
        /// Rebuilds FiltredDeliveries from scratch: it clears the list, then re-adds each loaded
        /// delivery whose turnover date is in range, keeping the loaded order. Each add is a
        /// separate dispatcher call.
        /// </summary>
        private void RefilterSnt()
        {
            
            ClearFiltredSntInfo();

            // dateTo is not cut to its day. So with dateTo set to now, a turnover stamped later
            // today is dropped, while one with no time part is kept.
            foreach (var c in Deliveries)
            {
                // Both bounds are inclusive. DateTime.Parse uses the current culture and throws on
                // a turnoverDate it cannot read. A date with no time parses to midnight, so the
                // start bound is taken from the start of dateFrom's day.
                if (DateTime.Compare(DateTime.Parse(c.turnoverDate), criteria.dateFrom.Date)>=0 && DateTime.Compare(DateTime.Parse(c.turnoverDate), criteria.dateTo)<=0)
                {
                    addFiltredSntInfo(c);
                }
            }
        }

        public void ClearFiltredSntInfo()
        {
            // Invoke waits until the dispatcher has run the action, so the list is empty when this
            // method returns.
            dispatcher.Invoke(() => {
                Thread curThread = Thread.CurrentThread;
                lock (locker)
                {
                    FiltredDeliveries.Clear();
                }
            });
        }
        public void addFiltredSntInfo(Delivery item)
        {
            // Runs synchronously on the dispatcher, so items appear in FiltredDeliveries in the
            // order this method is called.
            dispatcher.Invoke(() => {
                Thread curThread = Thread.CurrentThread;
                lock (locker)
                {
                    FiltredDeliveries.Add(item);
                }
            });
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
                return searchCommand ??
                    (searchCommand = new RelayCommand(obj =>
                    {
                        // Replaces Deliveries with the facade's result for the current Criteria.
                        // RefilterSnt then applies the local date range to that new list.
                        Deliveries = SessionDataManagerFacade.GetSaleWithoutSntInfoList(Criteria);
                        RefilterSnt();
                    }));
            }
        }

        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                    (confirmCommand = new RelayCommand(obj =>
                    {
                        // Only an object whose class derives directly from Window passes this
                        // check. For null or anything else, the command does nothing.
                        if (obj != null && obj.GetType().BaseType == typeof(System.Windows.Window))
                        {
                            // The choice is handed to the facade before the window closes, so the
                            // code that opened the window can read it afterwards. selectedItem is
                            // null here if no row was picked.
                            SessionDataManagerFacade.setDeliveryForLink(selectedItem);
                            Criteria.PropertyChanged -= Criteria_PropertyChanged;
                            ((Window)obj).Close();
                        }
                    }));
            }
        }

        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                    (cancelCommand = new RelayCommand(obj =>
                    {
                        if (obj != null && obj.GetType().BaseType == typeof(System.Windows.Window))
                        {
                            SessionDataManagerFacade.setDeliveryForLink(null);
                            Criteria.PropertyChanged -= Criteria_PropertyChanged;
                            ((Window)obj).Close();
                        }
                    }));
            }
        }
    }
}
