/*
 * Drives the SNT list screen: it downloads SNT records from the web service, turns them into
 * MySntInfo rows, and keeps a filtered copy that matches the current criteria. sourceSntList holds
 * every downloaded row, and filtredSntList holds the rows with the criteria's direction and date
 * range. A change to the criteria object refilters from the source. The commands run slow work in
 * background tasks, and those tasks reach the bound collections and open windows through the
 * dispatcher captured at construction, mostly under a static lock. IsLoading marks a running
 * operation: commands that test it ignore new calls while it is set, and their tasks or dialogs
 * clear it when they finish.
 */
namespace InvoiceKazakhstan.Models.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Forms;
    using System.Windows.Threading;
    using Facades;
    using InvoiceKazakhstan.Models;
    using InvoiceKazakhstan.ENUMs;
    using InvoiceKazakhstan.UserControls;
    using InvoiceKazakhstan.SntWebService;
    using InvoiceKazakhstan.InvoiceService;

    public class SntsManagerViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Captured from the thread that constructs the view model, so that must be the UI thread;
        /// every later dispatcher.Invoke runs there and blocks the calling task until it is done.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        CancellationTokenSource cancelTokenSource;
        CancellationToken token;
        /// <summary>
        /// The initial criteria object; the constructor subscribes to its PropertyChanged, so
        /// editing its fields refilters the list.
        /// </summary>
        private SntCriteria Criteria = new SntCriteria();
        public ObservableCollection<NavItem> navItems { get; set; }
        /// <summary>
        /// Every row from the last successful download, unfiltered; RefilterSnt rebuilds
        /// filtredSntList from it.
        /// </summary>
        public ObservableCollection<MySntInfo> sourceSntList { get; set; } = new ObservableCollection<MySntInfo>();
        public ObservableCollection<MySntInfo> filtredSntList { get; set; } = new ObservableCollection<MySntInfo>();
        MySntInfo SelectedSnt;
        public MySntInfo selectedSnt
        {
            get
            {
                return SelectedSnt;
            }
            set
            {
                SelectedSnt = value;
                this.OnPropertyChanged("SelectedSnt");
            }
        }

        public SntCriteria criteria
        {
            get
            {
                return this.Criteria;
            }
            set
            {
                this.Criteria = value;
                this.OnPropertyChanged("criteria");
            }
        }

        /// <summary>
        /// Set by commands before they start work; cleared in their tasks' finally blocks, after a
        /// dialog closes, or when no view model is built.
        /// </summary>
        private bool isLoading;

        public bool IsLoading
        {
            get
            {
                return isLoading;
            }

            set
            {
                this.isLoading = value;
                this.OnPropertyChanged("IsLoading");
            }
        }

        public SntsManagerViewModel()
        {
            this.criteria.PropertyChanged += this.CriteriaChanged;
        }

        //Обновляет информацию и выводить в окно. 
        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        //Обновляет информацию и выводить в окно. 
        public void CriteriaChanged(object sender, PropertyChangedEventArgs args)
        {
            RefilterSnt();
        }

        /// <summary>
        /// Rebuilds the filtered list from scratch. A row is kept when its direction matches the
        /// criteria and its parsed date lies between dateFrom and dateTo, both ends inclusive. For
        /// example, with dateTo at midnight on the 31st, an SNT dated the 31st parses to midnight,
        /// compares equal and is kept. It runs on the UI thread when the criteria change and on a
        /// background thread after a download; the clear and each add go through the dispatcher in
        /// both cases.
        /// </summary>
        private void RefilterSnt()
        {
            this.ClearFiltredSntInfo();
            foreach (var c in this.sourceSntList)
            {
                // DateTime.Parse uses the current thread's culture, which the download task sets
                // from SetUICulture before it gets here; a date that cannot be parsed throws
                // FormatException and ends the refilter.
                if (c.direction == this.criteria.direction
                    && (DateTime.Compare(DateTime.Parse(c.Snt.date), this.criteria.dateFrom) >= 0 && DateTime.Compare(DateTime.Parse(c.Snt.date), this.criteria.dateTo) <= 0))
                {
                    this.addFiltredSntInfo(c);
                }
            }
        }


        private RelayCommand getSntByCriteriaCommand;
        public RelayCommand GetSntByCriteriaCommand
        {
            get
            {
                return getSntByCriteriaCommand ??
                    (
                        getSntByCriteriaCommand = new RelayCommand(obj =>
                        {
                            // IsLoading is tested and set on the command's own thread, so invoking
                            // the command again while a download runs does nothing.
                            if (!IsLoading)
                            {
                                IsLoading = true;
                                // Both lists are emptied before the query, so a failed query
                                // leaves the screen empty rather than showing the old results.
                                this.sourceSntList.Clear();
                                this.filtredSntList.Clear();
                                // Each run makes a new token source, which replaces the previous
                                // one in the shared fields.
                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;

                                Task t = Task.Factory.StartNew(() =>
                                {
                                    System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    try
                                    {
                                        SntQueryUpdatesResponse response = new SntQueryUpdatesResponse();
                                        // queryUpdate fills response through the out parameter and
                                        // returns whether it succeeded; rows are converted and
                                        // filtered only on true, and the finally clears IsLoading
                                        // whether the query succeeded, failed or threw.
                                        Boolean result = SntWebServiceOperationFacade.queryUpdate(out response, this.criteria);
                                        if (result)
                                        {
                                            this.GetSntByCriteria(response);
                                            this.RefilterSnt();
                                        }
                                    }
                                    finally
                                    {
                                        this.IsLoading = false;
                                    }
                                }, token);
                            }
                        }
                        ));
            }
        }

        /// <summary>
        /// Converts every SntInfo in the response into a local list first, then adds the rows to
        /// sourceSntList one at a time through the dispatcher; a null response adds nothing.
        /// </summary>
        private void GetSntByCriteria(SntQueryUpdatesResponse response)
        {
            if (response != null)
            {
                List<MySntInfo> sntInfoList = new List<MySntInfo>();

                foreach (SntInfo sntInfo in response.sntInfoList)
                {
                    getMySntInfoFrom(sntInfo, ref sntInfoList);
                }

                foreach (MySntInfo info in sntInfoList)
                {
                    this.addSntInfo(info);
                }
            }
        }

        private static object locker = new object();
        /// <summary>
        /// Builds one list row from a service record: the SNT body string is parsed into Snt, and
        /// the service's registration number, status, cancel reason, id and last update date are
        /// copied beside it.
        /// </summary>
        private void getMySntInfoFrom(SntInfo sntInfo, ref List<MySntInfo> list)
        {
            MySntInfo mySntInfo = new MySntInfo();

            mySntInfo.Snt = ParsingManager.getSntFromBodyString(sntInfo.documentInfo.sntBody);
            mySntInfo.registrationNumber = sntInfo.registrationNumber;
            mySntInfo.status = sntInfo.status;
            mySntInfo.cancelReason = sntInfo.cancelReason;
            // If the parsed seller's TIN equals the session TIN, the SNT is outbound; any other
            // seller makes it inbound.
            mySntInfo.direction = (mySntInfo.Snt.seller.tin == SessionDataManagerFacade.getSessionTin()) ? SntDirection.OUTBOUND : SntDirection.INBOUND;

            // Adds totalPriceWithTax of the general product set and all nine special sets; each of
            // these set objects must exist on the parsed SNT, or accessing its total throws.
            mySntInfo.totalSum = mySntInfo.Snt.productSet.totalPriceWithTax
                               + mySntInfo.Snt.alcoholSet.ethanolProductSet.totalPriceWithTax
                               + mySntInfo.Snt.alcoholSet.wineMaterialProductSet.totalPriceWithTax
                               + mySntInfo.Snt.alcoholSet.alcoholBeerProductSet.totalPriceWithTax
                               + mySntInfo.Snt.alcoholSet.alcoholExceptBeerProductSet.totalPriceWithTax
                               + mySntInfo.Snt.oilSet.totalPriceWithTax
                               + mySntInfo.Snt.biofuelSet.totalPriceWithTax
                               + mySntInfo.Snt.tobaccoSet.totalPriceWithTax
                               + mySntInfo.Snt.otherProductWithDigitalMarkSet.totalPriceWithTax
                               + mySntInfo.Snt.exportControlProductSet.totalPriceWithTax;


            mySntInfo.sntId = sntInfo.sntId;
            // Stored as text: two-digit day and month, then four-digit year, separated by dots.
            mySntInfo.lastUpdateDate = sntInfo.lastUpdateDate.ToString("dd.MM.yyyy");

            // The row is added to the list before FillAcctNumber runs, so that call fills the same
            // object that already sits in the list.
            lock (locker)
            {
                list.Add(mySntInfo);
            }

            // This row is already in the caller's local list but not yet in the bound collection;
            // GetSntByCriteria adds it after every record is converted.
            SessionDataManagerFacade.FillAcctNumber(mySntInfo);
        }

        public void addSntInfo(MySntInfo item)
        {
            // A WPF-bound ObservableCollection has to be changed on the dispatcher thread, hence
            // the Invoke; the static locker also keeps the change from overlapping with other
            // holders of the lock.
            dispatcher.Invoke(() =>
            {
                lock (locker)
                {
                    this.sourceSntList.Add(item);
                }
            });
        }

        public void addFiltredSntInfo(MySntInfo item)
        {
            dispatcher.Invoke(() =>
            {
                lock (locker)
                {
                    this.filtredSntList.Add(item);
                }
            });
        }

        /// <summary>
        /// Builds the SntViewModel on the UI thread and hands it back to the calling background
        /// task, which is blocked until construction finishes.
        /// </summary>
        private SntViewModel CreatSntVievModel(MySntInfo selectedInfo)
        {
            return dispatcher.Invoke<SntViewModel>(() => { return new SntViewModel(selectedInfo, false); });
        }

        /// <summary>
        /// Opens the SNT window modally on the UI thread. The code after ShowDialog runs only once
        /// the window closes: it resets IsLoading and detaches the Notify handler, so later
        /// notifications from that view model no longer reach this class.
        /// </summary>
        public void ShowSntDialog(SntViewModel vm)
        {
            dispatcher.Invoke(() =>
            {
                SntManagerWindow sntManagerWindow = new SntManagerWindow(vm);
                sntManagerWindow.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                sntManagerWindow.ShowDialog();
                IsLoading = false;
                vm.Notify -= CreateSntVievModelComplete_Notify;
            });

        }

        public void ClearFiltredSntInfo()
        {
            dispatcher.Invoke(() =>
            {
                lock (locker)
                {
                    this.filtredSntList.Clear();
                }
            });
        }


        private RelayCommand selectedItemDoubleClickCommand;
        public RelayCommand SelectedItemDoubleClickCommand
        {
            get
            {
                return selectedItemDoubleClickCommand ??
                    (
                        selectedItemDoubleClickCommand = new RelayCommand(obj =>
                        {
                            // Ignored when no row is selected or an operation is running.
                            if ((selectedSnt != null) && !IsLoading)
                            {
                                // Code that reads the session's selected SNT sees this row from
                                // here on; for example, the tobacco detail dialog checks its
                                // IsNewSnt.
                                SessionDataManagerFacade.setSelectedMySntInfo(selectedSnt);

                                // Product sets and partner data are filled at most once per
                                // existing SNT: IsDetalized is set afterwards, so the next double
                                // click skips these lookups, and new SNTs are never filled here.
                                // All of it runs synchronously on the command's thread, before the
                                // background task starts.
                                if (!selectedSnt.IsNewSnt && !selectedSnt.IsDetalized)
                                {
                                    SessionDataManagerFacade.FillWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillAlcoholWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillOilWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillBiofuelWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillTobaccoWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillOtherProductWithDigitalMarkWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillExportControWhProductSet(selectedSnt);
                                    SessionDataManagerFacade.FillPartner(selectedSnt);
                                    selectedSnt.IsDetalized = true;
                                }


                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;

                                Task t = Task.Factory.StartNew(() =>
                                {
                                    System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    // The view model is built only if the session still has a
                                    // selected SNT; otherwise IsLoading is reset instead.
                                    if (SessionDataManagerFacade.getSelectedMySntInfo() != null)
                                    {
                                        SntViewModel sntViewModel = CreatSntVievModel(selectedSnt);
                                        // The dialog does not open here; it opens when this view
                                        // model raises Notify, which
                                        // CreateSntVievModelComplete_Notify handles.
                                        sntViewModel.Notify += CreateSntVievModelComplete_Notify;
                                    }
                                    else
                                    {
                                        IsLoading = false;
                                    }
                                }, token);
                            }
                        }
                        ));
            }
        }

        private RelayCommand createSntCommand;
        public RelayCommand CreateSntCommand
        {
            get
            {
                return createSntCommand ??
                    (
                        createSntCommand = new RelayCommand(obj =>
                        {
                            // Prefills a primary SNT with today's date and shipping date, puts the
                            // session's seller name and TIN on both consignor and seller, and uses
                            // a retail customer marked as final consumer.
                            SntV1 snt = new SntV1();
                            snt.sntType = SntType.PRIMARY_SNT;
                            snt.number = string.Empty;
                            snt.date = DateTime.Now.ToString("dd.MM.yyyy");
                            snt.shippingDate = DateTime.Now.ToString("dd.MM.yyyy");

                            snt.consignor = new SntConsignorV1();
                            snt.consignor.countryCode = @"KZ";
                            snt.consignor.name = SessionDataManagerFacade.getUserSellerName();
                            snt.consignor.tin = SessionDataManagerFacade.getSessionTin();

                            snt.customer = new SntCustomerV1(isInternalToSet: true);
                            snt.customer.name = "Розничная реализация";
                            snt.customer.countryCode = "KZ";
                            snt.customer.registerCountryCode = "KZ";
                            // statuses is indexed by SubjectEconomicStatus value, so this ticks
                            // the final-consumer entry of the list that the customer constructor
                            // set up.
                            snt.customer.statuses[(int)SubjectEconomicStatus.FINAL_CONSUMER].isChecked = true;
                            snt.seller = new SntSellerV1(isInternalToSet: true);
                            snt.seller.name = SessionDataManagerFacade.getUserSellerName();
                            snt.seller.tin = SessionDataManagerFacade.getSessionTin();
                            snt.seller.actualAddress = "add adddress";
                            snt.seller.countryCode = "KZ";
                            snt.seller.registerCountryCode = "KZ";

                            MySntInfo tempMySntInfo = new MySntInfo(snt);
                            // Marked as new so that code reading the session's selected SNT, such
                            // as the tobacco detail dialog, treats its lines as editable.
                            tempMySntInfo.IsNewSnt = true;
                            SessionDataManagerFacade.setSelectedMySntInfo(tempMySntInfo);

                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;

                            Task t = Task.Factory.StartNew(() =>
                            {
                                System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                if (SessionDataManagerFacade.getSelectedMySntInfo() != null)
                                {
                                    SntViewModel tempSntViewModel = CreatSntVievModel(tempMySntInfo);
                                    tempSntViewModel.Notify += CreateSntVievModelComplete_Notify;
                                }
                                else
                                {
                                    IsLoading = false;
                                }

                            }, token);
                        }
                        ));
            }
        }

        private RelayCommand createEsfOnSntCommand;
        public RelayCommand CreateEsfOnSntCommand
        {
            get
            {
                return createEsfOnSntCommand ??
                    (
                        createEsfOnSntCommand = new RelayCommand(obj =>
                        {
                            // Only the selected row can become an invoice, only when it is
                            // outbound, and not while another operation is running.
                            if (!IsLoading && selectedSnt != null && selectedSnt.direction == SntDirection.OUTBOUND)
                            {
                                IsLoading = true;
                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;

                                Task t = Task.Factory.StartNew(() =>
                                {
                                    System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    try
                                    {
                                        // Partners, goods and objects are refreshed on the
                                        // background thread before the SNT's Object and Partner
                                        // are copied into the invoice info.
                                        SessionDataManagerFacade.RefreshPartners();
                                        SessionDataManagerFacade.RefreshGoods();
                                        SessionDataManagerFacade.RefreshObjects();

                                        MyInvoiceInfo info = new MyInvoiceInfo();
                                        info.direction = InvoiceDirection.OUTBOUND;
                                        info.turnoverNum = selectedSnt.Snt.number;
                                        info.myObject = selectedSnt.Object;
                                        info.myPartner = selectedSnt.Partner;

                                        InvoiceV2 invoice = new InvoiceV2();
                                        invoice.date = DateTime.Now.ToString("dd.MM.yyyy");
                                        invoice.invoiceType = ENUMs.InvoiceType.ORDINARY_INVOICE;
                                        // The invoice reuses the SNT's own number, and its
                                        // delivery document fields refer back to the SNT by date
                                        // and registration number.
                                        invoice.num = selectedSnt.Snt.number;
                                        invoice.turnoverDate = selectedSnt.Snt.date;
                                        ConsigneeV2 consignee = new ConsigneeV2();
                                        consignee.countryCode = selectedSnt.Snt.consignee.countryCode;
                                        consignee.name = selectedSnt.Snt.consignee.name;
                                        consignee.tin = selectedSnt.Snt.consignee.tin;
                                        invoice.consignee = consignee;
                                        Consignor consignor = new Consignor();
                                        consignor.name = selectedSnt.Snt.consignor.name;
                                        consignor.tin = selectedSnt.Snt.consignor.tin;
                                        invoice.consignor = consignor;
                                        // Customer and seller details are written into the first
                                        // entry of the invoice's customers and sellers
                                        // collections.
                                        invoice.customers[0].address = selectedSnt.Snt.customer.actualAddress;
                                        invoice.customers[0].countryCode = selectedSnt.Snt.customer.countryCode;
                                        invoice.customers[0].name = selectedSnt.Snt.customer.name;
                                        invoice.customers[0].tin = selectedSnt.Snt.customer.tin;
                                        invoice.deliveryDocDate = selectedSnt.Snt.date;
                                        invoice.deliveryDocNum = selectedSnt.registrationNumber;

                                        DeliveryTermV2 deliveryTerm = new DeliveryTermV2();
                                        deliveryTerm.hasContract = selectedSnt.Snt.contract.isContract;
                                        deliveryTerm.contractNum = selectedSnt.Snt.contract.number;
                                        deliveryTerm.contractDate = selectedSnt.Snt.contract.date;
                                        deliveryTerm.deliveryConditionCode = selectedSnt.Snt.contract.deliveryCondition;
                                        deliveryTerm.term = selectedSnt.Snt.contract.termOfContractPayment;
                                        invoice.deliveryTerm = deliveryTerm;

                                        ProductSetV2 productSet = new ProductSetV2();
                                        productSet.currencyCode = selectedSnt.Snt.currencyCode;
                                        productSet.currencyRate = (Single?)selectedSnt.Snt.currencyRate;
                                        productSet.products = new ObservableCollection<ProductV2>();

                                        invoice.productSet = productSet;

                                        // Each SNT product becomes one invoice product, with its
                                        // amounts narrowed to Single to match the invoice fields.
                                        foreach (var p in selectedSnt.Snt.productSet.products)
                                        {
                                            ProductV2 temp = new ProductV2();
                                            temp.catalogTruId = p.productId;
                                            temp.description = p.productName;
                                            temp.exciseAmount = (Single)p.exciseAmount;
                                            temp.exciseRate = (Single)p.exciseRate;
                                            temp.ndsAmount = (Single)p.ndsAmount;
                                            temp.ndsRate = (Single)p.ndsRate;
                                            temp.priceWithTax = (Single)p.priceWithTax;
                                            temp.priceWithoutTax = (Single)p.priceWithoutTax;
                                            // Turnover is the price with tax minus NDS, with
                                            // excise still inside it: priceWithTax 300 and
                                            // ndsAmount 32.14 give 267.86.
                                            temp.turnoverSize = temp.priceWithTax - temp.ndsAmount;
                                            // Position text is the product number over the number
                                            // of products, so the second of five products gives
                                            // 2/5.
                                            temp.productNumberInSnt = (p.productNumber + "/" + selectedSnt.Snt.productSet.products.Count);
                                            temp.quantity = p.quantity.ToString();
                                            temp.truOriginCode = p.truOriginCode;
                                            temp.unitCode = p.tnvedCode;
                                            temp.unitNomenclature = p.measureUnitCode;
                                            temp.unitPrice = (Single)p.price;

                                            productSet.products.Add(temp);
                                        }

                                        // Totals are summed over the converted products; with no
                                        // products, every total is 0.
                                        productSet.totalPriceWithoutTax = productSet.products.Sum(p => p.priceWithoutTax);
                                        productSet.totalExciseAmount = productSet.products.Sum(p => p.exciseAmount);
                                        productSet.totalTurnoverSize = productSet.products.Sum(p => p.turnoverSize);
                                        productSet.totalNdsAmount = productSet.products.Sum(p => p.ndsAmount);
                                        productSet.totalPriceWithTax = productSet.products.Sum(p => p.priceWithTax);

                                        SellerV2 seller = new SellerV2();
                                        invoice.sellers[0].address = selectedSnt.Snt.seller.actualAddress;
                                        invoice.sellers[0].name = selectedSnt.Snt.seller.name;
                                        invoice.sellers[0].tin = selectedSnt.Snt.seller.tin;

                                        info.invoice = invoice;
                                        info.customer = invoice.customers[0].name;
                                        info.seller = invoice.sellers[0].name;
                                        info.invoiceStatus = InvoiceStatus.DRAFT;

                                        InvoiceKazakhstan.InvoiceService.Criteria invoiceCriteria = new InvoiceKazakhstan.InvoiceService.Criteria();
                                        // The invoice window receives the same date range as the
                                        // SNT screen, restricted to outbound invoices.
                                        invoiceCriteria.dateFrom = this.criteria.dateFrom;
                                        invoiceCriteria.dateTo = this.criteria.dateTo;
                                        invoiceCriteria.direction = InvoiceDirection.OUTBOUND;

                                        // MainWindow opens modally on the UI thread while the
                                        // static lock is held, so a background thread waiting on
                                        // that lock blocks until the window closes; the outer
                                        // finally clears IsLoading again even if building the
                                        // invoice threw.
                                        dispatcher.Invoke(() =>
                                            {
                                                lock (locker)
                                                {
                                                    MainWindow mainWindow = new MainWindow(info, invoiceCriteria);
                                                    mainWindow.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                                                    mainWindow.ShowDialog();
                                                    this.IsLoading = false;
                                                }
                                            }
                                        );
                                    }
                                    finally
                                    {
                                        this.IsLoading = false;
                                    }
                                }, token);
                            }
                        }
                        ));
            }
        }

        /// <summary>
        /// Handles SntViewModel.Notify. The SNT dialog opens only when the session has stores;
        /// otherwise the handler detaches itself and resets IsLoading without showing anything.
        /// </summary>
        private void CreateSntVievModelComplete_Notify(SntViewModel vm)
        {
            if (SessionDataManagerFacade.getStores() != null)
            {
                this.ShowSntDialog(vm);
            }
            else
            {
                vm.Notify -= CreateSntVievModelComplete_Notify;
                IsLoading = false;
            }
        }

        private RelayCommand createSummarySntOnSaleCommand;
        public RelayCommand CreateSummarySntOnSaleCommand
        {
            get
            {
                return createSummarySntOnSaleCommand ??
                    (
                        createSummarySntOnSaleCommand = new RelayCommand(obj =>
                        {
                            if (!IsLoading)
                            {
                                this.IsLoading = true;
                                // Asks for a sales date range in a modal window on the command's
                                // own thread; the session's selected SNT is cleared just before it
                                // opens.
                                SelectSalesByDateTimeRangeWindow selectSalesByDateTimeRangeWindow = new SelectSalesByDateTimeRangeWindow();
                                selectSalesByDateTimeRangeWindow.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                                SessionDataManagerFacade.setSelectedMySntInfo(null);
                                // ShowDialog returns a nullable bool; only true counts as
                                // accepted, and both false and null mean cancelled.
                                Boolean result = selectSalesByDateTimeRangeWindow.ShowDialog() == true ? true : false;
                                if (result)
                                {
                                    // This sets the culture of the command's own thread, because
                                    // no task has been started at this point.
                                    System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    cancelTokenSource = new CancellationTokenSource();
                                    token = cancelTokenSource.Token;

                                    // After acceptance, IsLoading is cleared inside the started
                                    // task; after cancellation, it is cleared at once.
                                    Task t = Task.Factory.StartNew(() =>
                                    {
                                        IsLoading = false;
                                    }, token);
                                }
                                else
                                {
                                    this.IsLoading = false;
                                }
                            }
                        }
                        ));
            }
        }
    }
}
