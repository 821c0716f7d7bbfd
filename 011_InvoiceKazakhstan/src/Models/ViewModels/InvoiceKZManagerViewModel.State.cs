/*
 * Holds the manager window's state: the filters (period, direction, registration object), the
 * selected item and source list for each kind of document, the bound collections, the grid
 * visibility flags and the command fields. The constructor must run on the UI thread. It captures
 * that thread's dispatcher, creates the bound collections, sets the period to today and reads the
 * non-deleted registrations to choose a default. It also loads the shared measure codes if they
 * are empty, then starts a worker that synchronises four update tables in turn. Setters raise
 * PropertyChanged through OnPropertyChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using InvoiceKazakhstan.Facades;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the manager window: the lists of sales, deliveries, ESF, SNT, drafts and
    /// forms, the period, direction and registration object they are filtered by, and the
    /// commands of the other pieces of this class.
    /// </summary>
    public partial class InvoiceKZManagerViewModel : INotifyPropertyChanged
    {
        #region Поля

        private Dispatcher dispatcher;
        /// <summary>
        /// Created once per view model in the constructor; token below is a copy of its Token taken
        /// at the same time.
        /// </summary>
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;

        private bool isLoading;
        private string loadMsg;
        private string dataGridTitle;
        private DateTime dateFrom;
        private DateTime dateTo;
        /// <summary>
        /// Starts as OUTBOUND and changes only through the Direction setter.
        /// </summary>
        private ENUMs.Direction direction;
        private RegistrationObject selectedRegistrationObject;

        /// <summary>
        /// The selections are null until the view sets them, so readers must allow for null.
        /// </summary>
        private MyOperationInfo selectedSale;
        private MySntInfo selectedSnt;
        private MyInvoiceInfo2 selectedInvoice;
        private MyUFormInfo selectedUForm;

        /// <summary>
        /// None of the source lists is assigned in the constructor, so each stays null until
        /// another piece of the class fills it.
        /// </summary>
        private List<MyOperationInfo> sourceSaleList;
        private List<MyOperationInfo> sourceDeliveryList;
        private List<MySntInfo> sourceSntList;
        private List<MyInvoiceInfo2> sourceInvoiceList;
        private List<MyUFormInfo> sourceUFormList;

        private bool isVisibleSales;
        private bool isVisibleSnt;
        private bool isVisibleDeliveries;
        private bool isVisibleEsf;
        private bool isVisibleUForm;
        private bool isVisibleDraftSnt;

        // Held as object so that the class loads where WPF is absent (Mono); null is Hidden.
        private object cancelBtnVisibilityValue;
        private Visibility cancelBtnVisibility
        {
            get { return cancelBtnVisibilityValue == null ? Visibility.Hidden : (Visibility)cancelBtnVisibilityValue; }
            set { cancelBtnVisibilityValue = value; }
        }

        /// <summary>
        /// All command fields are null after construction; nothing in this piece creates them.
        /// </summary>
        private RelayCommand addDeclarationInfoCommand;
        private RelayCommand createAdditionalInvoiceCommand;
        private RelayCommand createFixedInvoiceCommand;
        private RelayCommand createFixedSntCommand;
        private RelayCommand createInvoiceOnSntCommand2;
        private RelayCommand createReturnedSntCommand;
        private RelayCommand createSntOnSaleCommand;
        private RelayCommand createSummarySntOnSaleCommand;
        private RelayCommand getDeliveryByDatesCommand;
        private RelayCommand getGoodsDictCommand;
        private RelayCommand getInvoicesByCriteriaCommand;
        private RelayCommand getSaleByDatesCommand;
        private RelayCommand getSaleByDatesCommand2;
        private RelayCommand getSntByCriteriaCommand;
        private RelayCommand getSntDraftsCommand;
        private RelayCommand getStoreListCommand;
        private RelayCommand getUFormsByCriteriaCommand;
        private RelayCommand linkEsfToDeliveryCommand;
        private RelayCommand linkEsfToSaleCommand;
        private RelayCommand linkSntToDeliveryCommand;
        private RelayCommand linkSntToSaleCommand;
        private RelayCommand relogCommand;
        private RelayCommand selectedInvoiceDoubleClickCommand;
        private RelayCommand selectedSntDoubleClickCommand;
        private RelayCommand selectedSntDraftDoubleClickCommand;
        private RelayCommand selectedUFormDoubleClickCommand;
        private RelayCommand stopLoadingCommand;
        private RelayCommand unlinkEsfFromDeliveryCommand;
        private RelayCommand unlinkEsfFromSaleCommand;
        private RelayCommand unlinkSntFromDeliveryCommand;
        private RelayCommand unlinkSntFromSaleCommand;
        private RelayCommand writeOffDeclarationInfoCommand;
        private ICommand removeSntDraftCommand;

        #endregion

        #region Конструктор

        /// <summary>
        /// Built on the UI thread (the window's DataContext), so the dispatcher is the window's.
        /// The period is today; the registration objects are the firm's registrations, the
        /// default one selected. The mirror tables are synchronised in the background.
        /// </summary>
        public InvoiceKZManagerViewModel()
        {
            // Dispatcher.CurrentDispatcher returns the dispatcher of the calling thread, creating
            // one if needed. It is the window's dispatcher only if this constructor runs on the UI
            // thread.
            dispatcher = Dispatcher.CurrentDispatcher;

            // The collections are created before any binding reads them. Their properties raise no
            // change notification, so replacing one later would leave the bindings on the old
            // instance; fill or clear the existing collection instead.
            FiltredSaleCollection = new ObservableCollection<MyOperationInfo>();
            FiltredDeliveryCollection = new ObservableCollection<MyOperationInfo>();
            FiltredSntCollection = new ObservableCollection<MySntInfo>();
            FiltredInvoiceCollection = new ObservableCollection<MyInvoiceInfo2>();
            FiltredUFormCollection = new ObservableCollection<MyUFormInfo>();
            DraftSntCollection = new ObservableCollection<MySntInfo>();

            dateFrom = DateTime.Today;
            // One second before tomorrow's midnight, so the period covers the whole of today, e.g.
            // today 00:00:00 to today 23:59:59.
            dateTo = DateTime.Today.AddDays(1).AddSeconds(-1);
            direction = ENUMs.Direction.OUTBOUND;

            RegistrationObjects = new ObservableCollection<RegistrationObject>();
            // Reads the first table of the result; each row adds one RegistrationObject holding
            // the row's Id and Company.
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Registration Where Deleted = 0", new object[0]).Tables[0].Rows)
            {
                RegistrationRow registrationRow = new RegistrationRow(row);
                // The first row becomes the default, and any later row with IsDefault -1 replaces
                // it. For rows A(0), B(-1), C(0), A is set, B overwrites it and C does not, so B
                // is the default.
                if (registrationRow.IsDefault == -1 || DefaultRegistrationRow == null)
                    DefaultRegistrationRow = registrationRow;
                RegistrationObjects.Add(new RegistrationObject { Id = registrationRow.Id, Name = registrationRow.Company });
            }
            // With no rows, an empty RegistrationRow is used, so DefaultRegistrationRow is never
            // null after construction.
            if (DefaultRegistrationRow == null)
                DefaultRegistrationRow = new RegistrationRow();
            // When FirstOrDefault finds nothing, an empty RegistrationObject is used, so the
            // selection is not null at start.
            selectedRegistrationObject = RegistrationObjects.FirstOrDefault(ns) ?? new RegistrationObject();

            // The units are shared by all windows; a second manager window finds them loaded.
            if (SessionDataManagerFacade.measureCodes.Count == 0)
                InitMeasureCodes();

            // A token passed to StartNew only stops the task from starting if it is cancelled
            // first. Once the loop runs, it does not check the token.
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            Task.Factory.StartNew(() =>
            {
                // The culture is set on the worker thread itself, because thread culture does not
                // carry over from the UI thread.
                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                // A table that fails to sync leaves its UpdateComplete flag false; the others go on.
                foreach (Action sync in new Action[] { CreateBalanceUpdatesTable, CreateSntUpdatesTable, CreateEsfUpdatesTable, CreateUFormUpdatesTable })
                {
                    try
                    {
                        // The tables are synchronised one after another in array order: balance,
                        // SNT, ESF, then UForm.
                        sync();
                    }
                    catch (Exception ex)
                    {
                        SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                    }
                }
            }, token);
        }

        #endregion

        #region Свойства

        /// <summary>
        /// This setter, like the others below, stores the field before raising the notification, so
        /// handlers read the new value.
        /// </summary>
        public bool IsLoading
        {
            get { return isLoading; }
            set { isLoading = value; OnPropertyChanged(nameof(IsLoading)); }
        }

        public string LoadMsg
        {
            get { return loadMsg; }
            set { loadMsg = value; OnPropertyChanged(nameof(LoadMsg)); }
        }

        public string DataGridTitle
        {
            get { return dataGridTitle; }
            set { dataGridTitle = value; OnPropertyChanged(nameof(DataGridTitle)); }
        }

        public DateTime DateFrom
        {
            get { return dateFrom; }
            set { dateFrom = value; OnPropertyChanged(nameof(DateFrom)); }
        }

        public DateTime DateTo
        {
            get { return dateTo; }
            set { dateTo = value; OnPropertyChanged(nameof(DateTo)); }
        }

        public ENUMs.Direction Direction
        {
            get { return direction; }
            set { direction = value; OnPropertyChanged(nameof(Direction)); }
        }

        /// <summary>
        /// Filled once in the constructor; the setter raises no notification.
        /// </summary>
        public ObservableCollection<RegistrationObject> RegistrationObjects { get; set; }

        public RegistrationRow DefaultRegistrationRow { get; set; }

        /// <summary>
        /// The setter only stores and notifies; it does not reload any list by itself.
        /// </summary>
        public RegistrationObject SelectedRegistrationObject
        {
            get { return selectedRegistrationObject; }
            set { selectedRegistrationObject = value; OnPropertyChanged(nameof(SelectedRegistrationObject)); }
        }

        public MyOperationInfo SelectedSale
        {
            get { return selectedSale; }
            set { selectedSale = value; OnPropertyChanged(nameof(SelectedSale)); }
        }

        public MySntInfo SelectedSnt
        {
            get { return selectedSnt; }
            set { selectedSnt = value; OnPropertyChanged(nameof(SelectedSnt)); }
        }

        public MyInvoiceInfo2 SelectedInvoice
        {
            get { return selectedInvoice; }
            set { selectedInvoice = value; OnPropertyChanged(nameof(SelectedInvoice)); }
        }

        public MyUFormInfo SelectedUForm
        {
            get { return selectedUForm; }
            set { selectedUForm = value; OnPropertyChanged(nameof(SelectedUForm)); }
        }

        /// <summary>
        /// Each bound collection is created in the constructor and is not null afterwards unless a
        /// setter replaces it.
        /// </summary>
        public ObservableCollection<MyOperationInfo> FiltredSaleCollection { get; set; }
        public ObservableCollection<MyOperationInfo> FiltredDeliveryCollection { get; set; }
        public ObservableCollection<MySntInfo> FiltredSntCollection { get; set; }
        public ObservableCollection<MyInvoiceInfo2> FiltredInvoiceCollection { get; set; }
        public ObservableCollection<MyUFormInfo> FiltredUFormCollection { get; set; }
        public ObservableCollection<MySntInfo> DraftSntCollection { get; set; }

        // Showing one grid hides the others (ClearOtherVisibleFlags with false).
        public bool IsVisibleSales
        {
            get { return isVisibleSales; }
            // The argument is the opposite of the new value: setting true passes false, and
            // setting false passes true. ClearOtherVisibleFlags runs before this flag is stored
            // and raised.
            set { ClearOtherVisibleFlags(!value); isVisibleSales = value; OnPropertyChanged(nameof(IsVisibleSales)); }
        }

        public bool IsVisibleSnt
        {
            get { return isVisibleSnt; }
            set { ClearOtherVisibleFlags(!value); isVisibleSnt = value; OnPropertyChanged(nameof(IsVisibleSnt)); }
        }

        public bool IsVisibleDeliveries
        {
            get { return isVisibleDeliveries; }
            set { ClearOtherVisibleFlags(!value); isVisibleDeliveries = value; OnPropertyChanged(nameof(IsVisibleDeliveries)); }
        }

        public bool IsVisibleEsf
        {
            get { return isVisibleEsf; }
            set { ClearOtherVisibleFlags(!value); isVisibleEsf = value; OnPropertyChanged(nameof(IsVisibleEsf)); }
        }

        public bool IsVisibleUForm
        {
            get { return isVisibleUForm; }
            set { ClearOtherVisibleFlags(!value); isVisibleUForm = value; OnPropertyChanged(nameof(IsVisibleUForm)); }
        }

        public bool IsVisibleDraftSnt
        {
            get { return isVisibleDraftSnt; }
            set { ClearOtherVisibleFlags(!value); isVisibleDraftSnt = value; OnPropertyChanged(nameof(IsVisibleDraftSnt)); }
        }

        /// <summary>
        /// These flags start as false, the bool default, and are not set in this piece. Because the
        /// background sync starts only at the end of the constructor, a reader right after
        /// construction sees false.
        /// </summary>
        public bool BalanceUpdatesTable_UpdateComplete { get; set; }
        public bool SntSourceInfoTable_UpdateComplete { get; set; }
        public bool EsfSourceInfoTable_UpdateComplete { get; set; }
        public bool UFormSourceInfoTable_UpdateComplete { get; set; }

        #endregion
    }
}
