/*
 * View model behind one e-invoice screen. It holds the invoice being shown, a fixed list of
 * section navigation entries, the operator and payment-type choices, and flags that enable saving
 * and sending. The parameterised constructor builds the navigation list. It then starts a
 * background task that fills seller and customer data, preselects the operator and payment type
 * stored in session state, chooses which product grid to show and raises Notify. Commands open
 * modal windows, update the invoice and local database rows, and sign outbound invoices,
 * revocations and declines with KalkanCrypt before calling the invoice service facades. Every
 * property change except IsSendable's reruns CheckForSendable, while CheckForSavable runs only
 * where a command calls it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.ENUMs;
using System.Collections.Generic;


using System.Linq;
using InvoiceKazakhstan.UserControls;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using KalkanCryptCOMLib;
using System.Windows.Threading;

using InvoiceType = InvoiceKazakhstan.ENUMs.InvoiceType;
namespace InvoiceKazakhstan.Models.ViewModels
{
    public class InvoiceViewModel2 : INotifyPropertyChanged
    {
        /// <summary>
        /// Replaced by each command that starts a background task; its token is handed to
        /// Task.Factory.StartNew for that task.
        /// </summary>
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;

        /// <summary>
        /// Busy flag. Most commands that open windows or start tasks check it first and do nothing
        /// while it is true, so a second click can't start overlapping work.
        /// </summary>
        private bool isLoading;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the change event, then re-evaluates sendability for any property other than
        /// IsSendable. The exclusion stops a loop: CheckForSendable assigns IsSendable, and that
        /// setter calls back here with nameof(IsSendable). Without the check, that call would start
        /// CheckForSendable again.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));

            if (prop != nameof(IsSendable)) CheckForSendable();
        }

        /// <summary>
        /// Callback type for Notify; the view model passes itself.
        /// </summary>
        public delegate void LoadingCompleteHandler(InvoiceViewModel2 vm);

        /// <summary>
        /// Raised at the end of the setup task started by the parameterised constructor, from
        /// inside that task, so handlers run on the task's thread rather than the constructing
        /// thread.
        /// </summary>
        public event LoadingCompleteHandler Notify;

        /// <summary>
        /// Dispatcher of the thread that constructs the view model. Background tasks use it through
        /// Invoke to change product collections and show message boxes on that thread.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        /// <summary>
        /// Setting it also reruns CheckForSendable through OnPropertyChanged, so clearing the flag
        /// at the end of a task re-evaluates sending even when the task itself did not.
        /// </summary>
        public bool IsLoading
        {
            get => isLoading;
            set
            {
                isLoading = value;
                OnPropertyChanged(nameof(IsLoading));
            }
        }

        /// <summary>
        /// Section entries added by SetNavItems in a fixed order; setup selects index 0 and
        /// RecalcProductsCount writes to index 7.
        /// </summary>
        public ObservableCollection<NavItem> navItems { get; set; }
        private NavItem selectedItem;

        /// <summary>
        /// Backing store for the lower-case reason property. It starts empty and is handed to the
        /// reason window by RevokeCommand and DeclineCommand.
        /// </summary>
        private string Reason = string.Empty;

        /// <summary>
        /// Starts as a new object, so the null check in SetNavItems passes even when the default
        /// constructor runs; the parameterised constructor replaces it before building the list.
        /// </summary>
        private MyInvoiceInfo2 selectedInvoice = new MyInvoiceInfo2();

        /// <summary>
        /// Each assignment is copied into session state via setReason. The revoke and decline tasks
        /// read session state after that assignment to build the data they sign. The setter passes
        /// the getter's value, which is the value just stored.
        /// </summary>
        public string reason
        {
            get { return Reason; }
            set
            {
                Reason = value;
                SessionDataManagerFacade.setReason(reason);
                OnPropertyChanged(nameof(reason));
            }
        }

        /// <summary>
        /// Ignores null and re-selection of the current item. On a switch it clears the old item's
        /// selection and sub-item panel, waits 100 ms, then clears them again along with the old
        /// selected sub-item. Next it marks the new item, opens its sub-items with the first one
        /// selected, and drops the selected warehouse product.
        /// </summary>
        public NavItem SelectedItem
        {
            get => this.selectedItem;
            set
            {
                if (value != null && this.selectedItem != value)
                {
                    if (this.selectedItem != null)
                    {
                        this.selectedItem.IsSelected = false;
                        this.selectedItem.IsVisibleSubItems = false;
                        // Relies on an item with sub-items having SelectedSubItem set; the branch
                        // further down sets it for every such item selected through this setter.
                        if (this.selectedItem.subItems.Count > 0)
                        {
                            // The calling thread blocks here for 100 ms before the panel flag is
                            // written a second time.
                            Thread.Sleep(100);
                            this.selectedItem.IsVisibleSubItems = false;
                            this.selectedItem.SelectedSubItem.IsSelected = false;
                        }
                    }

                    this.selectedItem = value;
                    this.selectedItem.IsSelected = true;

                    if (this.selectedItem.subItems.Count > 0)
                    {
                        this.selectedItem.IsVisibleSubItems = true;
                        // Selecting a parent through this branch lands on its first sub-item, and
                        // NavItem_PropertyChanged sees that SelectedSubItem change for subscribed
                        // items.
                        this.selectedItem.SelectedSubItem = this.selectedItem.subItems[0];
                    }

                    SelectedWhProduct = null;
                    
                    OnPropertyChanged(nameof(SelectedItem));
                }
            }
        }

        public MyInvoiceInfo2 SelectedInvoice
        {
            get { return selectedInvoice; }
            set
            {
                selectedInvoice = value;
                OnPropertyChanged(nameof(SelectedInvoice));
            }
        }

        /// <summary>
        /// Assigning null also sets IsWhProductSelected false, and any non-null product sets it
        /// true. The double-click, ignore, VS, save and choose-product commands act on this
        /// product.
        /// </summary>
        public WhProduct SelectedWhProduct
        {
            get => selectedWhProduct;
            set
            {
                selectedWhProduct = value;
                IsWhProductSelected = value != null;
                OnPropertyChanged(nameof(SelectedWhProduct));
            }
        }

        public ProductV2 SelectedProductV2
        {
            get => selectedProductV2;
            set
            {
                selectedProductV2 = value;
                OnPropertyChanged(nameof(SelectedProductV2));
            }
        }

        /// <summary>
        /// Derived flag kept in step by SelectedWhProduct's setter; assigning it directly would let
        /// the two disagree.
        /// </summary>
        public bool IsWhProductSelected
        {
            get => isWhProductSelected;
            set
            {
                isWhProductSelected = value;
                OnPropertyChanged(nameof(IsWhProductSelected));
            }
        }

        public ObservableCollection<Operator> Operators { get; set; }

        private Operator oper = new Operator();

        /// <summary>
        /// The choice is written to session state through setOperator. A later instance's
        /// constructor reads it back with getOperator to preselect the same operator.
        /// </summary>
        public Operator Operator
        {
            get => oper;
            set
            {
                oper = value;
                SessionDataManagerFacade.setOperator(value);
                OnPropertyChanged(nameof(Operator));
            }
        }

        public ObservableCollection<PaymentType> PaymentTypes { get; set; }

        private PaymentType paymentType = new PaymentType();

        /// <summary>
        /// Same round trip as Operator, through setPaymentType and getPaymentType.
        /// </summary>
        public PaymentType SelectedPaymentType
        {
            get => paymentType;
            set
            {
                paymentType = value;
                SessionDataManagerFacade.setPaymentType(value);
                OnPropertyChanged(nameof(SelectedPaymentType));
            }
        }

        /// <summary>
        /// Set true by the ordinary-invoice setup when the first customer's TIN is null or empty.
        /// </summary>
        public bool IsRetailCustomer
        {
            get => isRetailCustomer;
            set
            {
                isRetailCustomer = value;
                OnPropertyChanged(nameof(IsRetailCustomer));
            }
        }

        /// <summary>
        /// It also raises a change for IsWhProductsNotVisible. That property is computed from the
        /// same field and has no setter, so it would otherwise never notify.
        /// </summary>
        public bool IsWhProductsVisible
        {
            get => isWhProductsVisible;
            set
            {
                isWhProductsVisible = value;
                OnPropertyChanged(nameof(IsWhProductsVisible));
                OnPropertyChanged(nameof(IsWhProductsNotVisible));
            }
        }

        public bool IsWhProductsNotVisible => !isWhProductsVisible;

        /// <summary>
        /// Same pairing as IsWhProductsVisible: the setter also notifies IsProductsNotVisible.
        /// </summary>
        public bool IsProductsVisible
        {
            get => isProductsVisible;
            set
            {
                isProductsVisible = value;
                OnPropertyChanged(nameof(IsProductsVisible));
                OnPropertyChanged(nameof(IsProductsNotVisible));
            }
        }

        public bool IsProductsNotVisible => !isProductsVisible;

        /// <summary>
        /// Computed by CheckForSavable and set false by AddDeliveryToDbCommand after a successful
        /// insert.
        /// </summary>
        public bool IsSavable
        {
            get => isSavable;
            set
            {
                isSavable = value;
                OnPropertyChanged(nameof(IsSavable));
            }
        }

        /// <summary>
        /// Written by CheckForSendable and set false after a successful send. SendInvoiceCommand's
        /// can-execute check reads it together with IsNewInvoice.
        /// </summary>
        public bool IsSendable
        {
            get => isSendable;
            set
            {
                isSendable = value;
                OnPropertyChanged(nameof(IsSendable));
            }
        }

        /// <summary>
        /// Builds only the navigation list. No CollectionChanged handler is attached and no setup
        /// task starts, so the entries built here are not watched by NavItem_PropertyChanged and
        /// Notify is not raised.
        /// </summary>
        public InvoiceViewModel2()
        {
            navItems = new ObservableCollection<NavItem>();
            SetNavItems();
        }
        public InvoiceViewModel2(MyInvoiceInfo2 myInvoiceInfo)
        {
            navItems = new ObservableCollection<NavItem>();
            // Subscribed before SetNavItems, so each Add raised while filling the list attaches
            // NavItem_PropertyChanged to the new item and its sub-items.
            navItems.CollectionChanged += NavItems_CollectionChanged;

            // Assigned before SetNavItems, so RecalcProductsCount counts this invoice's products.
            // The setter also runs CheckForSendable on the given invoice.
            SelectedInvoice = myInvoiceInfo;
            SetNavItems();
                       
            

            // Each branch does its setup on a task started with Task.Factory.StartNew, so the
            // constructor returns at once and callers learn of completion through Notify.
            if (SelectedInvoice.Invoice.invoiceType == InvoiceType.ORDINARY_INVOICE)
            {
                Task.Factory.StartNew(() => {
                    SetSeller();
                    SetCustomer();

                    // An empty TIN on the first customer marks a retail sale; customers must hold
                    // at least one entry here.
                    if (string.IsNullOrEmpty(selectedInvoice.Invoice.customers[0].tin))
                    {
                        IsRetailCustomer = true;
                    }

                    // Opens the general section. Nothing is selected yet, so the setter skips its
                    // deselect branch and the 100 ms wait.
                    SelectedItem = navItems[0];

                    Operators = SessionDataManagerFacade.getOperatorList();

                    // IndexOf uses Operator's equality to find the operator stored in session. A
                    // result of -1 falls back to the first entry, and FirstOrDefault gives null on
                    // an empty list. Example: a stored operator at position 2 gives Operators[2],
                    // and one not in the list gives Operators[0].
                    var selOpIndex = Operators.IndexOf(SessionDataManagerFacade.getOperator());

                    if (selOpIndex > -1)
                        Operator = Operators[selOpIndex];
                    else
                        Operator = Operators.FirstOrDefault();

                    PaymentTypes = SessionDataManagerFacade.getPaymentTypesList();

                    // Same lookup for payment types, reusing the index variable.
                    var selPaymType = SessionDataManagerFacade.getPaymentType();
                    selOpIndex = PaymentTypes.IndexOf(selPaymType);

                    if (selOpIndex > -1)
                        SelectedPaymentType = PaymentTypes[selOpIndex];
                    else
                        SelectedPaymentType = PaymentTypes.FirstOrDefault();

                    // New or inbound invoices show the warehouse-product grid and hide the
                    // ProductV2 grid; others do the opposite. Example: an existing outbound
                    // ordinary invoice gets IsWhProductsVisible false and IsProductsVisible true.
                    IsWhProductsVisible = SelectedInvoice.IsNewInvoice || SelectedInvoice.isInbound;
                    IsProductsVisible = !IsWhProductsVisible;
                    // Waits one second before raising Notify.
                    Thread.Sleep(1000);

                    Notify?.Invoke(this);
                });
            }
            else if (SelectedInvoice.Invoice.invoiceType == InvoiceType.FIXED_INVOICE)
            {
                // Fixed invoices wait one second first, then do the same operator and payment-type
                // selection. They skip SetSeller, SetCustomer and the retail check, show only the
                // ProductV2 grid and turn on unit-price display.
                Task.Factory.StartNew(() => {
                    Thread.Sleep(1000);
                    SelectedItem = navItems[0];

                    Operators = SessionDataManagerFacade.getOperatorList();

                    var selOpIndex = Operators.IndexOf(SessionDataManagerFacade.getOperator());

                    if (selOpIndex > -1)
                        Operator = Operators[selOpIndex];
                    else
                        Operator = Operators.FirstOrDefault();

                    PaymentTypes = SessionDataManagerFacade.getPaymentTypesList();

                    var selPaymType = SessionDataManagerFacade.getPaymentType();
                    selOpIndex = PaymentTypes.IndexOf(selPaymType);

                    if (selOpIndex > -1)
                        SelectedPaymentType = PaymentTypes[selOpIndex];
                    else
                        SelectedPaymentType = PaymentTypes.FirstOrDefault();

                    IsProductsVisible = true;
                    IsWhProductsVisible = false;
                    SelectedInvoice.Invoice.productSet.IsUnitPriceVisible = true;
                    Notify?.Invoke(this);
                });
            }
            else
            {
                // Every other invoice type, additional invoices included, gets the same setup as
                // fixed invoices.
                Task.Factory.StartNew(() => {
                    Thread.Sleep(1000);
                    SelectedItem = navItems[0];

                    Operators = SessionDataManagerFacade.getOperatorList();

                    var selOpIndex = Operators.IndexOf(SessionDataManagerFacade.getOperator());

                    if (selOpIndex > -1)
                        Operator = Operators[selOpIndex];
                    else
                        Operator = Operators.FirstOrDefault();

                    PaymentTypes = SessionDataManagerFacade.getPaymentTypesList();

                    var selPaymType = SessionDataManagerFacade.getPaymentType();
                    selOpIndex = PaymentTypes.IndexOf(selPaymType);

                    if (selOpIndex > -1)
                        SelectedPaymentType = PaymentTypes[selOpIndex];
                    else
                        SelectedPaymentType = PaymentTypes.FirstOrDefault();

                    IsProductsVisible = true;
                    IsWhProductsVisible = false;
                    SelectedInvoice.Invoice.productSet.IsUnitPriceVisible = true;
                    Notify?.Invoke(this);
                });
            }
        }

        /// <summary>
        /// Rebuilds the eleven section entries. The order is fixed: index 0 is the general section,
        /// 7 the goods-data section whose badge RecalcProductsCount sets, and 10 the
        /// additional-information section. Inserting or moving an entry shifts these indices.
        /// </summary>
        private void SetNavItems()
        {
            // Clearing first means a repeated call yields the same eleven entries instead of
            // appending a second set.
            this.navItems.Clear();
            // 0
            string fullTittle = "Раздел А. Общий раздел";
            string shortTittle = "Общий раздел";
            string imagePath = "business-idea.png";
            NavItem ni1 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            // The icon is given to setLargeIcon as a bare file name.
            ni1.setLargeIcon(imagePath);

            this.navItems.Add(ni1);


            // 1
            fullTittle = "Раздел В. Реквизиты поставщика";
            shortTittle = "Поставщик";
            imagePath = "saller.png";
            NavItem ni2 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni2.setLargeIcon(imagePath);

            this.navItems.Add(ni2);

            // 2
            fullTittle = "Раздел C. Реквизиты получателя";
            shortTittle = "Получатель";
            imagePath = "user_icon.png";
            NavItem ni3 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni3.setLargeIcon(imagePath);

            this.navItems.Add(ni3);

            // 3
            fullTittle = "Раздел C1. Реквизиты государственного учреждения";
            shortTittle = "Госучреждение";
            imagePath = "public_office.png";
            NavItem ni3_1 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni3_1.setLargeIcon(imagePath);

            this.navItems.Add(ni3_1);

            // 4
            fullTittle = "Раздел D. Реквизиты грузоотправителя и грузополучателя";
            shortTittle = "Грузоотправитель и грузополучатель";
            imagePath = "transfer.png";
            NavItem ni4 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni4.setLargeIcon(imagePath);

            this.navItems.Add(ni4);

            // 5
            fullTittle = "Раздел Е. Договор (контракт)";
            shortTittle = "Договор (контракт)";
            imagePath = "agreement.png";
            NavItem ni5 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni5.setLargeIcon(imagePath);

            this.navItems.Add(ni5);

            // 6
            fullTittle = "Раздел F. Реквизиты документов, подтверждающих поставку товаров, работ, услуг";
            shortTittle = "Документы, подтверждающие поставку";
            imagePath = "note.png";
            NavItem ni6 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni6.setLargeIcon(imagePath);

            this.navItems.Add(ni6);

            // 7
            fullTittle = "Раздел G. Данные по товарам";
            shortTittle = "Данные по товарам";
            imagePath = "goods.png";
            NavItem ni7 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni7.setLargeIcon(imagePath);

            this.navItems.Add(ni7);

            // 8
            fullTittle = "Раздел I. Реквизиты поверенного (оператора) поставщика";
            shortTittle = "Реквизиты поверенного поставщика";
            imagePath = "seller2.png";
            NavItem ni8 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni8.setLargeIcon(imagePath);

            this.navItems.Add(ni8);

            // 9
            fullTittle = "Раздел J. Реквизиты поверенного (оператора) получателя";
            shortTittle = "Реквизиты поверенного получателя";
            imagePath = "customer2.png";
            NavItem ni9 = new NavItem()
            {
                FullTittle = fullTittle,
                ShortTittle = shortTittle,
            };

            ni9.setLargeIcon(imagePath);

            this.navItems.Add(ni9);

            // 10
            fullTittle = "Раздел K. Дополнительные сведения";
            shortTittle = "Дополнительные сведения";
            imagePath = "additional.png";
            // This entry also sets LargeIconPath in its initializer; setLargeIcon runs after the
            // initializer.
            NavItem ni10 = new NavItem()
            {
                FullTittle = fullTittle,
                LargeIconPath = "car2.png",
                ShortTittle = shortTittle,
            };

            ni10.setLargeIcon(imagePath);

            this.navItems.Add(ni10);

            // Refreshes the goods-section badge once all entries exist.
            if (this.selectedInvoice != null)
            {
                RecalcProductsCount();
            }
        }

        /// <summary>
        /// Only Add actions are handled; the new items go to setDelegate, and other actions attach
        /// or detach nothing.
        /// </summary>
        private void NavItems_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.Action == NotifyCollectionChangedAction.Add)
                setDelegate(e.NewItems);
        }

        /// <summary>
        /// Walks the added items and, recursively, each item's sub-items, subscribing
        /// NavItem_PropertyChanged at every level. Every element must be a NavItem, since foreach
        /// casts each one.
        /// </summary>
        private void setDelegate(System.Collections.IList newItems)
        {
            foreach (NavItem item in newItems)
            {
                item.PropertyChanged += NavItem_PropertyChanged;

                if (item.subItems.Count > 0)
                {
                    setDelegate(item.subItems);
                }
            }
        }

        /// <summary>
        /// A sub-item switch inside any watched entry clears the selected warehouse product, as
        /// SelectedItem does for top-level switches.
        /// </summary>
        private void NavItem_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(NavItem.SelectedSubItem))
            {
                SelectedWhProduct = null;
            }
        }

        /// <summary>
        /// Runs only for new invoices. It fills the first seller from the default registration
        /// row's trimmed address (first row where IsDefault is -1) and the session's seller name
        /// and TIN. It then copies those three values into the consignor and marks the seller
        /// valid. Existing invoices keep their seller data.
        /// </summary>
        private void SetSeller()
        {
            if (this.selectedInvoice.IsNewInvoice)
            {
                selectedInvoice.Invoice.sellers[0].address = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("Select TOP(1) Address From Registration  Where IsDefault = -1").ToString().Trim();

                selectedInvoice.Invoice.sellers[0].name = SessionDataManagerFacade.getUserSellerName();
                selectedInvoice.Invoice.sellers[0].tin = SessionDataManagerFacade.getSessionTin();

                selectedInvoice.Invoice.consignor.name = selectedInvoice.Invoice.sellers[0].name;
                selectedInvoice.Invoice.consignor.tin = selectedInvoice.Invoice.sellers[0].tin;
                selectedInvoice.Invoice.consignor.address = selectedInvoice.Invoice.sellers[0].address;

                selectedInvoice.IsValidSeller = true;
            }
        }

        /// <summary>
        /// Runs only for new invoices and copies the first customer's name, TIN and address into
        /// the consignee. The customer counts as valid only once a local partner is linked, so
        /// Partner.Id 0 leaves IsValidCustomer false until SelectPartnerCommand sets it.
        /// </summary>
        private void SetCustomer()
        {
            if (this.selectedInvoice.IsNewInvoice)
            {
                selectedInvoice.Invoice.consignee.name = selectedInvoice.Invoice.customers[0].name;
                selectedInvoice.Invoice.consignee.tin = selectedInvoice.Invoice.customers[0].tin;
                selectedInvoice.Invoice.consignee.address = selectedInvoice.Invoice.customers[0].address;

                this.selectedInvoice.IsValidCustomer = this.selectedInvoice.Partner.Id > 0;
            }
        }

        /// <summary>
        /// Shows the product total in brackets on the goods section, or clears it when the total is
        /// zero or less. Example: totalProductsCount 3 gives "(3)" and 0 gives an empty string. The
        /// count check ensures index 7 exists.
        /// </summary>
        private void RecalcProductsCount()
        {
            if (this.navItems.Count > 8)
            {
                this.navItems[7].Notification = selectedInvoice.Invoice.totalProductsCount > 0 ? "(" + selectedInvoice.Invoice.totalProductsCount.ToString() + ")" : string.Empty;
            }
        }

        /// <summary>
        /// Backing fields. Each public setter above also raises PropertyChanged, which reruns
        /// CheckForSendable.
        /// </summary>
        private WhProduct selectedWhProduct;
        private ProductV2 selectedProductV2;
        private bool isWhProductSelected;
        private bool isRetailCustomer;
        private bool isWhProductsVisible;
        private bool isProductsVisible;
        private bool isSavable;
        private bool isSendable;

        private RelayCommand selectPartnerCommand;
        /// <summary>
        /// Created on first read and reused after that; it can execute whenever an invoice is
        /// loaded. After OK it copies the chosen partner id into the invoice on the calling thread.
        /// A background task then marks customer and seller valid and re-evaluates both flags.
        /// </summary>
        public RelayCommand SelectPartnerCommand
        {
            get
            {
                return selectPartnerCommand ?? 
                    (selectPartnerCommand = new RelayCommand((obj) =>
                {
                    if (!IsLoading)
                    {
                        var window = new SelectPartnerWindow();
                        window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                        if (window.ShowDialog() == true)
                        {
                            IsLoading = true;

                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;

                            SelectedInvoice.Partner.Id = ((SelectPartnerViewModel)window.DataContext).SelectedPartner.Id;

                            Task.Factory.StartNew(() =>
                            {
                                // Sets the worker thread's culture from SetUICulture.
                                // CurrentCulture is per thread, so only code running on this
                                // task's thread is affected.
                                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                                SelectedInvoice.IsValidCustomer = true;
                                SelectedInvoice.IsValidSeller = true;

                                CheckForSavable();
                                CheckForSendable();

                                IsLoading = false;
                            }, token);
                        }
                    }
                },
                (o) => SelectedInvoice != null));
            }
        }

        /// <summary>
        /// Saving needs every one of these: no warehouse number yet, valid customer and seller,
        /// valid invoice sets, and a positive object id and partner id. Example: all valid but
        /// Object.Id 0 leaves IsSavable false until SelectObjectCommand stores an id.
        /// </summary>
        public void CheckForSavable()
        {
            IsSavable = string.IsNullOrEmpty(SelectedInvoice.whNumber)
                    && SelectedInvoice.IsValidCustomer && SelectedInvoice.IsValidSeller
                    && SelectedInvoice.Invoice.IsValidSets
                    && SelectedInvoice.Object.Id > 0 && SelectedInvoice.Partner.Id > 0
                    ;
        }

        /// <summary>
        /// Ordinary invoices need a valid customer, a valid seller and sendable sets, while fixed
        /// and additional invoices only need to be new. Any other type leaves IsSendable unchanged.
        /// The assignment calls back into OnPropertyChanged, which skips the recheck for this
        /// property.
        /// </summary>
        public void CheckForSendable()
        {
            switch (selectedInvoice.Invoice.invoiceType)
            {
                case InvoiceType.ORDINARY_INVOICE:
                    IsSendable = SelectedInvoice.IsValidCustomer && SelectedInvoice.IsValidSeller && SelectedInvoice.Invoice.IsSendableSets;
                    break;
                case InvoiceType.FIXED_INVOICE:
                    IsSendable = SelectedInvoice.IsNewInvoice;
                    break;
                case InvoiceType.ADDITIONAL_INVOICE:
                    IsSendable = SelectedInvoice.IsNewInvoice;
                    break;
                default:
                    break;
            }
        }

        private RelayCommand selectObjectCommand;
        /// <summary>
        /// Same pattern as SelectPartnerCommand for the object link, but only the two checks run on
        /// the task. The command is disabled once the invoice has a warehouse number.
        /// </summary>
        public RelayCommand SelectObjectCommand
        {
            get
            {
                return selectObjectCommand ??
                (selectObjectCommand = new RelayCommand((obj) =>
                {
                    if (!IsLoading)
                    {
                        var window = new SelectObjectWindow();
                        window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                        if (window.ShowDialog() == true)
                        {
                            IsLoading = true;

                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;

                            SelectedInvoice.Object.Id = ((SelectObjectViewModel)window.DataContext).SelectedObject.Id;

                            Task.Factory.StartNew(() =>
                            {
                                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                CheckForSavable();
                                CheckForSendable();

                                IsLoading = false;
                            }, token);
                        }
                    }
                },
                (o) => SelectedInvoice != null && string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }

        private RelayCommand selectedProductDoubleClickCommand;
        /// <summary>
        /// Opens the warehouse-product details window modally with IsLoading held true, so guarded
        /// commands are ignored meanwhile. After OK it calls CheckProductsCount and
        /// CheckIsFullRequiredData on the product; Cancel skips both.
        /// </summary>
        public RelayCommand SelectedProductDoubleClickCommand
        {
            get
            {
                return selectedProductDoubleClickCommand ??
                    (selectedProductDoubleClickCommand = new RelayCommand((obj) =>
                    {
                        if (selectedWhProduct != null && !isLoading)
                        {
                            IsLoading = true;
                            var window = new InvoiceProductDetailsWindow(selectedWhProduct, true);
                            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                            if (window.ShowDialog() == true)
                            {
                                SelectedWhProduct.CheckProductsCount();
                                SelectedWhProduct.CheckIsFullRequiredData();
                            }
                            IsLoading = false;
                        }
                    }));
            }
        }

        private RelayCommand selectedProductV2DoubleClickCommand;
        /// <summary>
        /// The flag handed to the ProductV2 details window is true only for an unsent invoice. The
        /// dialog result is not read.
        /// </summary>
        public RelayCommand SelectedProductV2DoubleClickCommand
        {
            get
            {
                return selectedProductV2DoubleClickCommand ??
                    (selectedProductV2DoubleClickCommand = new RelayCommand((obj) =>
                    {
                        if (selectedProductV2 != null && !isLoading)
                        {
                            IsLoading = true;
                            bool allowClips = SelectedInvoice.IsNewInvoice;
                            var window = new InvoiceProductV2DetailsWindow(selectedProductV2, allowClips);
                            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                            window.ShowDialog();
                            IsLoading = false;
                        }
                    }));
            }
        }

        private RelayCommand addToWhPartnerCommand;
        /// <summary>
        /// Adds the invoice's supplier to the local database on the calling thread and stores the
        /// returned id as the partner id. A positive id marks the seller valid and shows a
        /// confirmation; zero or less is stored without a message.
        /// </summary>
        public RelayCommand AddToWhPartnerCommand
        {
            get
            {
                return addToWhPartnerCommand ??
                    (addToWhPartnerCommand = new RelayCommand((obj) =>
                    {
                        if (!isLoading)
                        {
                            IsLoading = true;
                            SelectedInvoice.Partner.Id = SessionDataManagerFacade.AddSupplierToDB(SelectedInvoice);
                            if (SelectedInvoice.Partner.Id > 0)
                            {
                                SelectedInvoice.IsValidSeller = true;
                                SessionDataManagerFacade.ShowMessage("Новый партнер добавлен");
                            }

                            IsLoading = false;
                        }
                    }));
            }
        }

        private RelayCommand clearTransportTypeCommand;
        /// <summary>
        /// This and the following clear commands each reset one delivery or document field: codes
        /// to an empty string, dates to null. They have no busy check or can-execute condition.
        /// </summary>
        public RelayCommand ClearTransportTypeCommand
        {
            get
            {
                return clearTransportTypeCommand ??
                    (clearTransportTypeCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryTerm.transportTypeCode = string.Empty;
                    }));
            }
        }

        private RelayCommand clearDeliveryConditionCodeCommand;
        public RelayCommand ClearDeliveryConditionCodeCommand
        {
            get
            {
                return clearDeliveryConditionCodeCommand ??
                    (clearDeliveryConditionCodeCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryTerm.deliveryConditionCode = string.Empty;
                    }));
            }
        }

        private RelayCommand clearContractDateCommand;
        public RelayCommand ClearContractDateCommand
        {
            get
            {
                return clearContractDateCommand ??
                    (clearContractDateCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryTerm.contractDateTime = null;
                    }));
            }
        }

        private RelayCommand clearWarrantDateCommand;
        public RelayCommand ClearWarrantDateCommand
        {
            get
            {
                return clearWarrantDateCommand ??
                    (clearWarrantDateCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryTerm.warrantDateTime = null;
                    }));
            }
        }

        private RelayCommand clearDeliveryDocDateCommand;
        public RelayCommand ClearDeliveryDocDateCommand
        {
            get
            {
                return clearDeliveryDocDateCommand ??
                    (clearDeliveryDocDateCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryDocDateTime = null;
                    }));
            }
        }

        /// <summary>
        /// Stores the literal "NON SNT" as the delivery document number.
        /// SendOutboundOrdinaryInvoice checks for this exact text and then sends "1" as every
        /// product's catalog id.
        /// </summary>
        private RelayCommand setDeliveryDocNonSntCommand;
        public RelayCommand SetDeliveryDocNonSntCommand
        {
            get
            {
                return setDeliveryDocNonSntCommand ??
                    (setDeliveryDocNonSntCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.deliveryDocNum = "NON SNT";
                    }));
            }
        }

        private RelayCommand clearSellerAgentDocDateCommand;
        public RelayCommand ClearSellerAgentDocDateCommand
        {
            get
            {
                return clearSellerAgentDocDateCommand ??
                    (clearSellerAgentDocDateCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.sellerAgentDocDateTime = null;
                    }));
            }
        }

        private RelayCommand clearCustomerAgentDocDateCommand;
        public RelayCommand ClearCustomerAgentDocDateCommand
        {
            get
            {
                return clearCustomerAgentDocDateCommand ??
                    (clearCustomerAgentDocDateCommand = new RelayCommand((obj) =>
                    {
                        SelectedInvoice.Invoice.customerAgentDocDateTime = null;
                    }));
            }
        }

        private RelayCommand changeIgnoreCommand;
        /// <summary>
        /// Flips the ignore flag on the selected warehouse product, then persists it. If a
        /// goods-info row exists for its good id and product name, the flag is updated by good id;
        /// otherwise a new row is built from the product after the flip. RemoveAllIgnoredProducts
        /// drops ignored products when an ordinary invoice is sent.
        /// </summary>
        public RelayCommand ChangeIgnoreCommand
        {
            get
            {
                return changeIgnoreCommand ??
                    (changeIgnoreCommand = new RelayCommand((obj) =>
                    {
                        SelectedWhProduct.IsIgnored = !SelectedWhProduct.IsIgnored;

                        if (InvoiceKZGoodsInfoRow.HasGoodsInfo(SelectedWhProduct.goodId, SelectedWhProduct.productName))
                        {
                            InvoiceKZGoodsInfoRow.MarkGoodAsIgnored(selectedWhProduct.goodId, selectedWhProduct.IsIgnored);
                        }
                        else
                        {
                            InvoiceKZGoodsInfoRow.InsertGoodsInfoRow(new InvoiceKZGoodsInfoRow(selectedWhProduct));
                        }
                    }));
            }
        }

        private RelayCommand changeVSCommand;
        /// <summary>
        /// Same flip-and-persist pattern for the VS flag. RemoveAllIgnoredProducts runs its own
        /// check on IsCorrectVS.
        /// </summary>
        public RelayCommand ChangeVSCommand
        {
            get
            {
                return changeVSCommand ??
                    (changeVSCommand = new RelayCommand((obj) =>
                    {
                        SelectedWhProduct.IsVS = !SelectedWhProduct.IsVS;
                        if (InvoiceKZGoodsInfoRow.HasGoodsInfo(SelectedWhProduct.goodId, SelectedWhProduct.productName))
                        {
                            InvoiceKZGoodsInfoRow.MarkGoodAsVS(selectedWhProduct.goodId, selectedWhProduct.IsVS);
                        }
                        else
                        {
                            InvoiceKZGoodsInfoRow.InsertGoodsInfoRow(new InvoiceKZGoodsInfoRow(selectedWhProduct));
                        }
                    }));
            }
        }

        private RelayCommand saveInfoCommand;
        /// <summary>
        /// Saves two things for the selected warehouse product: its goods-info row as the default
        /// for its good, then its customs-declaration quantity. The finally block shows the
        /// collected message even when a guard below returns early.
        /// </summary>
        public RelayCommand SaveInfoCommand
        {
            get
            {
                return saveInfoCommand ??
                    (saveInfoCommand = new RelayCommand((obj) =>
                    {
                        string message = string.Empty;

                        // No row yet for this id and name: the good id's default marks are cleared
                        // first, then the new row goes in with IsDefault 1 and IsVS 0.
                        if (!InvoiceKZGoodsInfoRow.HasGoodsInfo(SelectedWhProduct.goodId, SelectedWhProduct.productName))
                        {
                            InvoiceKZGoodsInfoRow.CleadDefaultByGoodId(SelectedWhProduct.goodId);
                            InvoiceKZGoodsInfoRow.InsertGoodsInfoRow(new InvoiceKZGoodsInfoRow(selectedWhProduct) { IsDefault = 1, IsVS = 0 });
                            message += "Информация добавлена\n";
                        }
                        else
                        {
                            InvoiceKZGoodsInfoRow item = new InvoiceKZGoodsInfoRow(selectedWhProduct);
                            // The ref overload receives the row built from the product and may
                            // replace it. Only when it reports a match is the row marked default
                            // with VS off and updated.
                            if (InvoiceKZGoodsInfoRow.HasGoodsInfo(ref item))
                            {
                                item.IsDefault = 1;
                                item.IsVS = 0;
                                item.UpdateRow();
                                message += "Информация обновлена\n";
                            }
                        }

                        try
                        {
                            // Trim throws on a null field, and the catch then appends the
                            // not-added text.
                            string declarationNumberForSnt = selectedWhProduct.declarationNumberForSnt.Trim();
                            string productNumberInDeclaration = selectedWhProduct.productNumberInDeclaration.Trim();

                            int goodId = SelectedWhProduct.goodId;
                            double quantity = SelectedWhProduct.quantity;

                            // This assignment replaces the goods-info text built above, so the
                            // message holds the product line followed only by the declaration
                            // outcome. Example: "Milk: GoodID(12)\nДекларация: 123-№4\nКоличество:
                            // 5".
                            message = $"{SelectedWhProduct.productName}: GoodID({goodId})\nДекларация: {declarationNumberForSnt}-№{productNumberInDeclaration}\nКоличество: {quantity}";

                            // Without a good id, or without both declaration fields, nothing is
                            // stored; the return still passes through finally, which shows the
                            // message.
                            if (goodId == 0)
                                return;


                            if (string.IsNullOrEmpty(declarationNumberForSnt) || string.IsNullOrEmpty(productNumberInDeclaration))
                                return;

                            InvoiceKZDeclarationInfoRow currentRow = InvoiceKZDeclarationInfoRow.GetDeclrationInfoRow(declarationNumberForSnt, productNumberInDeclaration);

                            // Id 0 means there is no stored row for this declaration and position,
                            // so a new row gets this quantity. Otherwise the quantity is added to
                            // the stored one: stored 10 plus 4 gives 14.
                            if (currentRow.Id == 0)
                            {
                                InvoiceKZDeclarationInfoRow.InsertDeclrationInfoList(goodId, declarationNumberForSnt, productNumberInDeclaration, quantity);
                                message += "\nДеларация добавлена";
                            }
                            else
                            {
                                var newQtty = currentRow.Qtty + quantity;
                                InvoiceKZDeclarationInfoRow.UpdateDeclarationInfoQtty(currentRow.GoodId, currentRow.DeclarationNumberForSnt, currentRow.ProductNumberInDeclaration, newQtty);
                                message += "\nДеларация обновлена";
                            }
                        }
                        catch (Exception)
                        {
                            message += "Декларация не добавлена";
                        }
                        finally
                        {
                            SessionDataManagerFacade.ShowMessage(message);
                        }
                    }));
            }
        }

        private RelayCommand revokeCommand;
        /// <summary>
        /// Revokes a sent invoice and can execute for invoices that are neither new nor already
        /// revoked. The reason window is given the current reason. After OK, the new reason reaches
        /// session state through the reason setter before the task starts.
        /// </summary>
        public RelayCommand RevokeCommand
        {
            get
            {
                return revokeCommand ??
                    (revokeCommand = new RelayCommand((obj) =>
                    {
                        if (!IsLoading)
                        {
                            var window = new ReasonWindow(reason);
                            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                            if (window.ShowDialog() == true)
                            {
                                reason = window.reason;
                                IsLoading = true;

                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;

                                Task.Factory.StartNew(() =>
                                {
                                    Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    // Order matters here. The current invoice id is set first,
                                    // then the ids-with-reasons list is read from session and
                                    // turned into the data to sign. The signature is stored before
                                    // RevokeInvoiceById runs.
                                    SessionDataManagerFacade.setCurrentInvoiceId(SelectedInvoice.invoiceId);
                                    var signedInfoInvoice = ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService());

                                    var cert_ref_string = "";
                                    Type classType = typeof(KalkanCryptCOM);
                                    // Each signing creates a new KalkanCrypt COM instance, then
                                    // calls Init, LoadKeyStore with the session's certificate PIN
                                    // and path, and SignData, which writes the signature into the
                                    // ref string. The numeric arguments are passed as they stand.
                                    // The send, revoke and decline paths all repeat this sequence.
                                    var kalc = (KalkanCryptCOM)Activator.CreateInstance(classType);

                                    kalc.Init();
                                    kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
                                    kalc.SignData("", 2049, signedInfoInvoice, ref cert_ref_string);

                                    SessionDataManagerFacade.setInvoiceSignatureIdWithReason(cert_ref_string);

                                    // On success the invoice is marked REVOKED in memory and in
                                    // the local documents table, keyed by invoice number and
                                    // session TIN. A failed call shows nothing here.
                                    if (InvoiceServiceOperationsFacade.RevokeInvoiceById())
                                    {
                                        SelectedInvoice.invoiceStatus = InvoiceStatus.REVOKED;
                                        InvoiceKZDocumentsInfoRow.MarkDocumentAsRevoked(selectedInvoice.invoiceNumber, SessionDataManagerFacade.getSessionTin(), true);

                                        ShowMessage("Фактура отозвана");
                                    }

                                    IsLoading = false;
                                }, token);
                            }
                        }
                    },
                    (obj) => SelectedInvoice.IsNotNewInvoice
                    && SelectedInvoice.invoiceStatus != InvoiceStatus.REVOKED ));
            }
        }

        private RelayCommand sendInvoiceCommand;
        /// <summary>
        /// Can execute only for a new invoice whose IsSendable is true; the send runs on a task
        /// chosen by invoice type. A successful send sets IsNewInvoice false, which disables the
        /// command whatever IsSendable later becomes.
        /// </summary>
        public RelayCommand SendInvoiceCommand
        {
            get
            {
                return sendInvoiceCommand ??
                    (sendInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (selectedInvoice != null && !isLoading)
                        {
                            IsLoading = true;

                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;

                            Task.Factory.StartNew(() => {
                                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                                switch (SelectedInvoice.Invoice.invoiceType)
                                {
                                    case InvoiceType.ORDINARY_INVOICE:
                                        // Ordinary invoices first drop ignored products and those
                                        // whose IsCorrectVS is false, so only the remaining
                                        // warehouse products are converted and sent.
                                        RemoveAllIgnoredProducts(SelectedInvoice.Invoice.productSet.whProducts);
                                        SendOutboundOrdinaryInvoice();
                                        break;
                                    case InvoiceType.FIXED_INVOICE:
                                        SendOutboundFixedInvoice();
                                        break;
                                    case InvoiceType.ADDITIONAL_INVOICE:
                                        SendOutboundAdditionalInvoice();
                                        break;
                                    default:
                                        break;
                                }

                                IsLoading = false;

                            }, token);
                        }
                    },
                    (obj) => selectedInvoice.IsNewInvoice && IsSendable));
            }
        }

        /// <summary>
        /// Sends an additional invoice as it stands: the invoice goes into session state, its body
        /// string is signed and uploaded, and the service is queried for the result. Any status but
        /// FAILED copies the number, date and id back, writes local records, and marks the invoice
        /// CREATED and no longer new. FAILED shows the service's cancel reason, and a failed upload
        /// returns without a message.
        /// </summary>
        private void SendOutboundAdditionalInvoice()
        {
            SessionDataManagerFacade.setCurrentInvoice(selectedInvoice.Invoice);

            var signObj = SessionDataManagerFacade.getInvoiceBodyString();

            var signed = "";
            Type classType = typeof(KalkanCryptCOM);
            var kalc = (KalkanCryptCOM)Activator.CreateInstance(classType);

            kalc.Init();
            kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
            kalc.SignData("", 2049, signObj, ref signed);

            if (UploadInvoiceServiceOperationFacade.SendInvoice(signed))
            {
                QueryInvoiceResponse queryInvoiceResponse = new QueryInvoiceResponse();
                InvoiceServiceOperationsFacade.QueryInvoiceById(out queryInvoiceResponse);

                // Only the first entry of the query result is read, so the list must hold at least
                // one entry.
                if (queryInvoiceResponse.invoiceInfoList[0].invoiceStatus != InvoiceStatus.FAILED)
                {
                    selectedInvoice.invoiceNumber = queryInvoiceResponse.invoiceInfoList[0].registrationNumber;
                    selectedInvoice.inputDate = queryInvoiceResponse.invoiceInfoList[0].inputDate;
                    selectedInvoice.invoiceId = queryInvoiceResponse.invoiceInfoList[0].invoiceId;

                    // Runs after the service's number and id are copied, so the local document row
                    // stores those values.
                    AddSaleInfoToInvoiceKZdbTable(SelectedInvoice);

                    selectedInvoice.invoiceStatus = InvoiceStatus.CREATED;
                    SelectedInvoice.IsNewInvoice = false;
                    IsSendable = false;


                    ShowMessage("Фактура отправлена");
                    SessionDataManagerFacade.DocumentHasBeenSent = true;
                }
                else
                {
                    ShowMessage(queryInvoiceResponse.invoiceInfoList[0].cancelReason);
                }
            }
        }

        /// <summary>
        /// Same steps as SendOutboundAdditionalInvoice. The two differ only in the IsFixed and
        /// IsCorrective flags that AddSaleInfoToInvoiceKZdbTable derives from the invoice type.
        /// </summary>
        private void SendOutboundFixedInvoice()
        {
            SessionDataManagerFacade.setCurrentInvoice(selectedInvoice.Invoice);

            var signObj = SessionDataManagerFacade.getInvoiceBodyString();

            var signed = "";
            Type classType = typeof(KalkanCryptCOM);
            var kalc = (KalkanCryptCOM)Activator.CreateInstance(classType);

            kalc.Init();
            kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
            kalc.SignData("", 2049, signObj, ref signed);

            if (UploadInvoiceServiceOperationFacade.SendInvoice(signed))
            {
                QueryInvoiceResponse queryInvoiceResponse = new QueryInvoiceResponse();
                InvoiceServiceOperationsFacade.QueryInvoiceById(out queryInvoiceResponse);

                if (queryInvoiceResponse.invoiceInfoList[0].invoiceStatus != InvoiceStatus.FAILED)
                {
                    selectedInvoice.invoiceNumber = queryInvoiceResponse.invoiceInfoList[0].registrationNumber;
                    selectedInvoice.inputDate = queryInvoiceResponse.invoiceInfoList[0].inputDate;
                    selectedInvoice.invoiceId = queryInvoiceResponse.invoiceInfoList[0].invoiceId;

                    AddSaleInfoToInvoiceKZdbTable(SelectedInvoice);

                    selectedInvoice.invoiceStatus = InvoiceStatus.CREATED;
                    SelectedInvoice.IsNewInvoice = false;
                    IsSendable = false;

                    ShowMessage("Фактура отправлена");
                    SessionDataManagerFacade.DocumentHasBeenSent = true;
                }
                else
                {
                    ShowMessage(queryInvoiceResponse.invoiceInfoList[0].cancelReason);
                }
            }
        }

        /// <summary>
        /// Unlike the other senders, it first rebuilds the ProductV2 list from the warehouse
        /// products, then signs and sends the invoice.
        /// </summary>
        private void SendOutboundOrdinaryInvoice()
        {
            // dispatcher.Invoke blocks this task until the collection has been cleared and
            // refilled on the dispatcher's thread.
            dispatcher.Invoke(() =>
            {
                SelectedInvoice.Invoice.productSet.products.Clear();
                foreach (var prd in SelectedInvoice.Invoice.productSet.whProducts)
                {
                    ProductV2 product = new ProductV2();
                    product.additional = prd.additionalInfo;
                    // Catalog id "1" replaces an empty product id, and replaces every product id
                    // when the delivery document number is "NON SNT".
                    product.catalogTruId = string.IsNullOrEmpty(prd.productId) || selectedInvoice.Invoice.deliveryDocNum == "NON SNT" ? "1" : prd.productId;
                    product.description = prd.productName;
                    product.exciseAmount = prd.exciseAmount;
                    product.exciseRate = prd.exciseRate;
                    product.ndsAmount = prd.ndsAmount;
                    product.ndsRate = prd.ndsRate;
                    product.priceWithTax = prd.priceWithTax;
                    product.priceWithoutTax = prd.priceWithoutTax;
                    // Turnover is priceWithTax minus ndsAmount: 1120 minus 120 gives 1000.
                    product.turnoverSize = prd.priceWithTax - prd.ndsAmount;
                    product.productDeclaration = prd.declarationNumberForSnt;
                    product.productNumberInDeclaration = prd.productNumberInDeclaration;
                    // ToString runs on the dispatcher's thread inside Invoke, so it formats with
                    // that thread's culture, not the one set on the sending task.
                    product.quantity = prd.quantity.ToString();
                    product.tnvedName = prd.tnvedProductName;
                    product.truOriginCode = prd.truOriginCode;
                    product.unitCode = prd.tnvedCode;
                    product.unitNomenclature = prd.measureCode;
                    product.unitPrice = prd.priceOut;
                    product.productNumberInSnt = prd.productNumberInSnt;
                    // Carries the warehouse good over; AddSaleInfoToInvoiceKZdbTable records goods
                    // info only for products whose GoodId is positive.
                    product.GoodId = prd.goodId;

                    SelectedInvoice.Invoice.productSet.products.Add(product);
                }
            });

            SessionDataManagerFacade.setCurrentInvoice(selectedInvoice.Invoice);

            var signObj = SessionDataManagerFacade.getInvoiceBodyString();
            var signed = "";
            Type classType = typeof(KalkanCryptCOM);
            var kalc = (KalkanCryptCOM)Activator.CreateInstance(classType);

            kalc.Init();
            kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
            kalc.SignData("", 2049, signObj, ref signed);

            if (UploadInvoiceServiceOperationFacade.SendInvoice(signed))
            {
                QueryInvoiceResponse queryInvoiceResponse = new QueryInvoiceResponse();
                InvoiceServiceOperationsFacade.QueryInvoiceById(out queryInvoiceResponse);

                if (queryInvoiceResponse.invoiceInfoList[0].invoiceStatus != InvoiceStatus.FAILED)
                {
                    selectedInvoice.invoiceNumber = queryInvoiceResponse.invoiceInfoList[0].registrationNumber;
                    selectedInvoice.inputDate = queryInvoiceResponse.invoiceInfoList[0].inputDate;
                    selectedInvoice.invoiceId = queryInvoiceResponse.invoiceInfoList[0].invoiceId;

                    AddSaleInfoToInvoiceKZdbTable(SelectedInvoice);

                    selectedInvoice.invoiceStatus = InvoiceStatus.CREATED;
                    SelectedInvoice.IsNewInvoice = false;
                    IsSendable = false;

                    ShowMessage("Фактура отправлена");
                    SessionDataManagerFacade.DocumentHasBeenSent = true;
                }
                else
                {
                    ShowMessage(queryInvoiceResponse.invoiceInfoList[0].cancelReason);
                }
            }
        }

        /// <summary>
        /// Removes in place every product that is ignored or whose IsCorrectVS is false, on the
        /// dispatcher's thread. The index moves only when an item is kept, because Remove shifts
        /// later items down. For [A ignored, B kept], A is removed at 0, then B sits at 0 and is
        /// checked next.
        /// </summary>
        private void RemoveAllIgnoredProducts(ObservableCollection<WhProduct> curCol)
        {
            dispatcher.Invoke(() =>
            {
                for (int i = 0; i < curCol.Count;)
                {
                    if (curCol[i].IsIgnored || !curCol[i].IsCorrectVS)
                    {
                        curCol.Remove(curCol[i]);
                        continue;
                    }

                    i++;
                }
            });
            
        }

        /// <summary>
        /// Records a sent invoice locally: one documents row, then goods info for each product with
        /// a positive GoodId. That info is updated when it already exists for the product's
        /// description and container capacity, and added otherwise.
        /// </summary>
        private void AddSaleInfoToInvoiceKZdbTable(MyInvoiceInfo2 selectedInvoice)
        {
            // The parameter hides the field of the same name. whNumber must hold integer text,
            // since int.Parse throws on anything else, an empty string included.
            InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, //AutoInc,
                                                                                           2, //Outbound,
                                                                                           int.Parse(selectedInvoice.whNumber),
                                                                                           selectedInvoice.invoiceId.ToString(),
                                                                                           selectedInvoice.invoiceNumber,
                                                                                           selectedInvoice.Invoice.num,
                                                                                           selectedInvoice.Invoice.invoiceType == InvoiceType.FIXED_INVOICE, //IsFixed,
                                                                                           selectedInvoice.Invoice.invoiceType == InvoiceType.ADDITIONAL_INVOICE, //IsCorrective,
                                                                                           false, //IsOnPaper,
                                                                                           false, //IsDeclaration,
                                                                                           false, //Not Deleted,
                                                                                           DateTime.Now, //Proccess Date Time,
                                                                                           SessionDataManagerFacade.getSessionTin(),
                                                                                           selectedInvoice.IsOnSnt));

            // Products with GoodId zero or less are skipped. The zero and empty arguments are
            // passed as they stand, and the add call also takes two zeros and IsOnSnt as 1 or 0.
            foreach (ProductV2 prd in selectedInvoice.Invoice.productSet.products)
            {
                if (prd.GoodId > 0)
                {
                    if (SessionDataManagerFacade.HasGoodsInfo(prd.description, prd.ContainerCapacity))
                    {
                        SessionDataManagerFacade.UpInvoiceKZGoodsInfo(prd.description,
                                                                      prd.GoodId,
                                                                      0,
                                                                      prd.unitCode,
                                                                      prd.kpvedCode,
                                                                      string.Empty,
                                                                      prd.exciseRate,
                                                                      string.Empty,
                                                                      prd.truOriginCode,
                                                                      prd.tnvedName,
                                                                      0,
                                                                      string.Empty,
                                                                      0,
                                                                      0,
                                                                      string.Empty,
                                                                      prd.unitNomenclature,
                                                                      SntProductCategory.GENERAL);
                    }
                    else
                    {
                        SessionDataManagerFacade.AddInvoiceKZGoodsInfo(prd.description,
                                                                       prd.GoodId,
                                                                       0,
                                                                       prd.unitCode,
                                                                       prd.kpvedCode,
                                                                       string.Empty,
                                                                       prd.exciseRate,
                                                                       string.Empty,
                                                                       prd.truOriginCode,
                                                                       prd.tnvedName,
                                                                       0,
                                                                       string.Empty,
                                                                       0,
                                                                       0,
                                                                       string.Empty,
                                                                       prd.unitNomenclature,
                                                                       SntProductCategory.GENERAL, 0, 0, selectedInvoice.IsOnSnt ? 1 : 0);
                    }
                }
            }
        }

        /// <summary>
        /// MessageBox.Show runs on the dispatcher's thread through Invoke, which returns only after
        /// the box is closed, so the calling task waits for the user.
        /// </summary>
        private void ShowMessage(string v)
        {
            dispatcher.Invoke(() => {
                MessageBox.Show(v);
            });
            
        }

        private RelayCommand acceptInvoiceCommand;
        /// <summary>
        /// Confirms a received invoice on the calling thread, with no busy check, and can execute
        /// only while the status is CREATED. It starts a session, puts this invoice's id in the
        /// selected list, and on a successful confirm marks it DELIVERED.
        /// </summary>
        public RelayCommand AcceptInvoiceCommand
        {
            get
            {
                return acceptInvoiceCommand ??
                    (acceptInvoiceCommand = new RelayCommand((obj) =>
                    {
                        SessionServiceOperationsFacade.StartSession();
                        SessionDataManagerFacade.setSelectedIdList(new long[] { SelectedInvoice.invoiceId });

                        if (InvoiceServiceOperationsFacade.confirmInvoiceById())
                        {
                            SelectedInvoice.invoiceStatus = InvoiceStatus.DELIVERED;
                            SessionDataManagerFacade.ShowMessage("ЭСФ подтвержден!!!");
                        }
                    },
                    (obj) => SelectedInvoice.invoiceStatus == InvoiceStatus.CREATED));
            }
        }

        private RelayCommand declineCommand;
        /// <summary>
        /// Declines an invoice whose status is CREATED and follows the revoke pattern. After the
        /// reason window, the reason goes to session state. The task then sets the current id and
        /// builds and signs the data.
        /// </summary>
        public RelayCommand DeclineCommand
        {
            get
            {
                return declineCommand ??
                    (declineCommand = new RelayCommand((obj) =>
                    {
                        if (!IsLoading)
                        {
                            ReasonWindow window = new ReasonWindow(reason);
                            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                            if (window.ShowDialog() == true)
                            {
                                IsLoading = true;

                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;
                                reason = window.reason;

                                Task.Factory.StartNew(() =>
                                {
                                    Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                    long[] selectedIds = { SelectedInvoice.invoiceId };
                                    // This invoice's id is stored before the data to sign is built
                                    // from the session.
                                    SessionDataManagerFacade.setCurrentInvoiceId(SelectedInvoice.invoiceId);

                                    var signedInfoInvoice = ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService());

                                    var cert_ref_string = "";
                                    Type classType = typeof(KalkanCryptCOM);
                                    var kalc = (KalkanCryptCOM)Activator.CreateInstance(classType);

                                    kalc.Init();
                                    kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
                                    kalc.SignData("", 2049, signedInfoInvoice, ref cert_ref_string);

                                    

                                    // Unlike revoke, the selected id list is also filled before
                                    // the signature is stored and declineInvoiceById runs. Success
                                    // sets DECLINED; failure shows nothing.
                                    SessionDataManagerFacade.setSelectedIdList(selectedIds);
                                    SessionDataManagerFacade.setInvoiceSignatureIdWithReason(cert_ref_string);

                                    if (InvoiceServiceOperationsFacade.declineInvoiceById())
                                    {
                                        SelectedInvoice.invoiceStatus = InvoiceStatus.DECLINED;
                                        SessionDataManagerFacade.ShowMessage("ЭСФ отклонен!!!");
                                    }

                                    IsLoading = false;
                                }, token);
                            }
                        }
                    },
                    (obj) => SelectedInvoice != null
                    && SelectedInvoice.invoiceStatus == InvoiceStatus.CREATED));
            }
        }

        private RelayCommand addDeliveryToDbCommand;
        /// <summary>
        /// The date window is given the current time for both dates. The chosen operation and
        /// payment dates go with the invoice to AddDeliveryToDB on the calling thread. Success sets
        /// IsSavable false; failure leaves it unchanged.
        /// </summary>
        public RelayCommand AddDeliveryToDbCommand
        {
            get
            {
                return addDeliveryToDbCommand ??
                    (addDeliveryToDbCommand = new RelayCommand((obj) =>
                    {
                        SelectDateWindow window = new SelectDateWindow(DateTime.Now, DateTime.Now);
                        window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                        if (window.ShowDialog() == true)
                        {
                            if (SessionDataManagerFacade.AddDeliveryToDB(SelectedInvoice, window.operDate, window.payDate))
                            {
                                SessionDataManagerFacade.ShowMessage("Фактура добавлена в приход!");
                                IsSavable = false;
                            }
                            else
                            {
                                SessionDataManagerFacade.ShowMessage("Фактура не добавлена в приход!");
                            }
                        }
                    }));
            }
        }

        private RelayCommand addToWhProductCommand;
        /// <summary>
        /// Adds the selected warehouse product to the local database only when it is not already
        /// marked as contained. Success marks it contained and re-evaluates saving and sending, and
        /// a null product does nothing.
        /// </summary>
        public RelayCommand AddToWhProductCommand
        {
            get
            {
                return addToWhProductCommand ??
                    (addToWhProductCommand = new RelayCommand((obj) =>
                    {
                        if (selectedWhProduct != null && !selectedWhProduct.IsContained)
                        {
                            if (SessionDataManagerFacade.AddProductToDB(SelectedWhProduct))
                            {
                                selectedWhProduct.IsContained = true;
                                CheckForSavable();
                                CheckForSendable();
                            }
                        }
                    }));
            }
        }

        private RelayCommand choseProductCommand;
        /// <summary>
        /// Links the selected warehouse product to the good picked in the window. It copies the
        /// good's id and name, looks up the outgoing price by id, marks the product contained, and
        /// re-evaluates both flags, all on the calling thread.
        /// </summary>
        public RelayCommand ChoseProductCommand
        {
            get
            {
                return choseProductCommand ??
                    (choseProductCommand = new RelayCommand((obj) =>
                    {
                        if (!IsLoading)
                        {
                            var window = new SelectGoodWindow2();
                            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                            if (window.ShowDialog() == true)
                            {
                                IsLoading = true;

                                cancelTokenSource = new CancellationTokenSource();
                                token = cancelTokenSource.Token;

                                SelectedWhProduct.goodId = ((SelectGoodViewModel2)window.DataContext).SelectedGood.Id;
                                SelectedWhProduct.whProductName = ((SelectGoodViewModel2)window.DataContext).SelectedGood.Name;
                                SelectedWhProduct.priceOut = SessionDataManagerFacade.GetPriceOutByGoodId(SelectedWhProduct.goodId);
                                SelectedWhProduct.IsContained = true;

                                CheckForSavable();
                                CheckForSendable();
                                IsLoading = false;
                            }
                        }
                    }));
            }
        }

        private static object locker = new object();
    }
}
