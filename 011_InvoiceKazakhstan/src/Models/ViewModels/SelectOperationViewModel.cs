/*
 * Backs a window for choosing one operation of a given type. SearchCommand loads one
 * MyOperationInfo for each account id that OperationRow.GetAcctsByDates returns for the current
 * date range. refilter then copies into FiltredOperations those operations whose SntNumber
 * presence matches IsSentList. Changing either date or either flag only refilters the Operations
 * already loaded; new data arrives only through SearchCommand. Confirm hands SelectedItem to
 * SessionDataManagerFacade and Cancel hands null, and each then closes the window passed as the
 * parameter.
 */
namespace InvoiceKazakhstan.Models.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Collections.ObjectModel;
    using System.Windows.Threading;
    using System.Windows;
    using System.Linq;

    using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
    using InvoiceKazakhstan.Facades;

    public class SelectOperationViewModel : INotifyPropertyChanged
    {
        #region Fields
        private MyOperationInfo selectedItem;
        private bool acctIsSelected;
        private bool isInvoicedList;
        private bool isSentList;
        private List<MyOperationInfo> operations;
        private ObservableCollection<MyOperationInfo> filtredOperations;
        /// <summary>
        /// Backing fields for dateFrom and dateTo; the constructors and SearchCommand use them
        /// directly, which bypasses the setters' rounding and refilter.
        /// </summary>
        private DateTime DateFrom;
        private DateTime DateTo;
        private int operType;
        private string operTitle;
        #endregion
        public MyOperationInfo SelectedItem
        {
            get { return selectedItem; }
            set
            {
                selectedItem = value;
                // AcctIsSelected is true for any non-null selection and false for null.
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
        public bool IsInvoicedList
        {
            get { return isInvoicedList; }
            set
            {
                isInvoicedList = value;
                OnPropertyChanged("IsInvoicedList");
                // refilter does not read this flag; setting it only reruns the filter on the
                // current list.
                refilter();
            }
        }
        public bool IsSentList
        {
            get { return isSentList; }
            set
            {
                isSentList = value;
                OnPropertyChanged("IsSentList");
                // Switches which of the two halves of Operations is shown; see refilter.
                refilter();
            }
        }
        public List<MyOperationInfo> Operations
        {
            get { return operations; }
            set
            {
                operations = value;
                OnPropertyChanged("Operations");
            }
        }
        public ObservableCollection<MyOperationInfo> FiltredOperations
        {
            get { return filtredOperations; }
            set
            {
                filtredOperations = value;
                OnPropertyChanged("FiltredOperations");
            }
        }
        public DateTime dateFrom
        {
            get
            {
                return DateFrom;
            }
            set
            {
                // Drops the time of day so that the range starts at midnight; for example, 14:30
                // becomes 00:00:00 of the same day.
                DateFrom = new DateTime(value.Year, value.Month, value.Day, 0, 0, 0);
                OnPropertyChanged("dateFrom");
                refilter();
            }
        }
        public DateTime dateTo
        {
            get
            {
                return DateTo;
            }
            set
            {
                // Moves to the last second of the chosen day, so a pick of 14:30 covers operations
                // up to 23:59:59; fractions of that last second fall outside the range.
                DateTo = new DateTime(value.Year, value.Month, value.Day, 23, 59, 59);
                OnPropertyChanged("dateTo");
                refilter();
            }
        }
        public int OperType
        {
            get { return operType; }
            set
            {
                operType = value;
                OnPropertyChanged("OperType");
            }
        }
        public string OperTitle
        {
            get { return operTitle; }
            set
            {
                operTitle = value;
                OnPropertyChanged("OperTitle");
            }
        }
        public SelectOperationViewModel()
        {
            // Starts the range at midnight fourteen days back; DateTo keeps the current time
            // because the field is written directly rather than through dateTo.
            DateFrom = new DateTime(DateTime.Now.AddDays(-14).Year, DateTime.Now.AddDays(-14).Month, DateTime.Now.AddDays(-14).Day, 0, 0, 0);
            DateTo = DateTime.Now;
            Operations = new List<MyOperationInfo>();
            FiltredOperations = new ObservableCollection<MyOperationInfo>();
            // Operation type 2 is the default here and in the other constructor.
            OperType = 2;
        }
        /// <summary>
        /// A call with no arguments binds to the parameterless constructor above, so this one runs
        /// only when operType is passed explicitly.
        /// </summary>
        public SelectOperationViewModel(int operType = 2)
        {
            DateFrom = new DateTime(DateTime.Now.AddDays(-14).Year, DateTime.Now.AddDays(-14).Month, DateTime.Now.AddDays(-14).Day, 0, 0, 0);
            DateTo = DateTime.Now;
            Operations = new List<MyOperationInfo>();
            FiltredOperations = new ObservableCollection<MyOperationInfo>();
            OperType = operType;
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
                          // Replaces Operations wholesale, then refilter rebuilds
                          // FiltredOperations from it; SelectedItem is not reset.
                          Operations = LoadOperationList(DateFrom, DateTo, OperType);
                          refilter();
                      },
                      (obj) => true));
            }
        }

        /// <summary>
        /// Keeps the order of the ids returned and builds each MyOperationInfo from its account id
        /// and the requested type; no ids give an empty list.
        /// </summary>
        private List<MyOperationInfo> LoadOperationList(DateTime from, DateTime to, int operType)
        {
            List<MyOperationInfo> operations = new List<MyOperationInfo>();
            foreach (int acct in OperationRow.GetAcctsByDates(from, to, operType))
            {
                operations.Add(new MyOperationInfo(acct, operType));
            }
            return operations;
        }


        private void refilter()
        {
            // Clears in place rather than assigning a new collection, so the view stays bound to
            // the same object.
            this.FiltredOperations.Clear();
            foreach (MyOperationInfo item in this.Operations)
            {
                // && binds tighter than ||, so with IsSentList true only items with a non-empty
                // SntNumber pass, and with it false only items whose SntNumber is null or empty;
                // every item lands in exactly one of the two views.
                if (this.IsSentList && !string.IsNullOrEmpty(item.SntNumber) || !this.IsSentList && string.IsNullOrEmpty(item.SntNumber))
                {
                    this.FiltredOperations.Add(item);
                }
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
                          // otherwise nothing is stored and the window stays open.
                          if(obj != null && (obj.GetType().BaseType == typeof(Window)))
                          {
                              SessionDataManagerFacade.SetSelectedMyOperationInfo(SelectedItem);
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
                              // Null records that no operation was chosen.
                              SessionDataManagerFacade.SetSelectedMyOperationInfo(null);
                              ((Window)obj).Close();
                          }
                      },
                      (obj) => true));
            }
        }
        #endregion
    }
}
