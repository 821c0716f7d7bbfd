/*
 * Runs a step-by-step form for entering an incoming purchase, sends the finished purchase to the
 * purchase API client and, if the call succeeds, writes a receipt row to the application database.
 * Selecting a step changes which panel is visible and re-validates the purchase wrapper. Property
 * changes on the wrapper drive recalculation of totals and re-evaluation of the Send command. A
 * send sets a status field before any UI work starts. The actual call then runs in a background
 * task that posts every status and message update back through the captured dispatcher. Fixed
 * lookup lists for the combo boxes are built from enums and code tables.
 */
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient;
using LordeRio.ViewModels.Wrapper.NewPurchase;
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// All bindable state lives here. Visibility properties are computed from CurrentStep,
    /// SendNewPurchaseStatus or SelectedNewPurchaseItem, so each one needs a manual
    /// OnPropertyChanged wherever its source changes.
    /// </summary>
    public class IncomingPurchasesViewModel : BaseViewModel
    {
        readonly ITransactionsPurchaseApiClient _purchaseApiClient;
        /// <summary>
        /// Dispatcher.CurrentDispatcher returns the dispatcher of whichever thread runs the field
        /// initializer. The view model therefore has to be created on the UI thread for the Invoke
        /// calls inside the send task to reach the bound controls.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        public IncomingPurchasesViewModel(ITransactionsPurchaseApiClient purchaseApiClient)
        {
            _purchaseApiClient = purchaseApiClient;

            // SelectStep is given no CanExecute delegate, while every other command gets its own
            // CanExecute.
            SelectStepCommand = new DelegateCommand(SelectStep, null);
            SendCommand = new DelegateCommand( OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand( OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
            ShowSelectWHGoodsPanelCommand = new DelegateCommand(OnShowSelectWHGoodsPanelExecute, OnShowSelectWHGoodsPanelCanExecute);
            HideSelectWHGoodsPanelCommand = new DelegateCommand(OnHideSelectWHGoodsPanelExecute, OnHideSelectWHGoodsPanelCanExecute);
        }

        public ICommand SelectStepCommand { get; private set; }
        public ICommand SendCommand { get; private set; }
        public ICommand ShowSelectWHGoodsPanelCommand { get; private set; }
        public ICommand HideSelectWHGoodsPanelCommand { get; private set; }
        public ICommand HideDetailsPanelCommand { get; private set; }

        /// <summary>
        /// Starts collapsed, and the Hide command is only enabled while this value is Visible.
        /// </summary>
        private Visibility selectWHGoodsPanelVisibility = Visibility.Collapsed;
        public Visibility SelectWHGoodsPanelVisibility
        {
            get { return selectWHGoodsPanelVisibility; }
            set
            {
                SetProperty(ref selectWHGoodsPanelVisibility, value);
            }
        }

        private void OnShowSelectWHGoodsPanelExecute(object obj)
        {
            SelectWHGoodsPanelVisibility = Visibility.Visible;
        }
        private void OnHideSelectWHGoodsPanelExecute(object obj)
        {
            SelectWHGoodsPanelVisibility = Visibility.Collapsed;
        }

        private bool OnShowSelectWHGoodsPanelCanExecute(object obj)
        {
            return false;
        }
        private bool OnHideSelectWHGoodsPanelCanExecute(object obj)
        {
            // Because this reads the panel visibility, the command's availability only refreshes
            // when something raises CanExecuteChanged or the command manager requeries.
            return (SelectWHGoodsPanelVisibility == Visibility.Visible);
        }

        private Visibility detailsPanelVisibility = Visibility.Collapsed;
        public Visibility DetailsPanelVisibility
        {
            get { return detailsPanelVisibility; }
            set
            {
                // Assigns and notifies on every set, even when the value is unchanged, unlike the
                // SetProperty-based setters.
                detailsPanelVisibility = value;
                OnPropertyChanged(nameof(DetailsPanelVisibility));
            }
        }
        /// <summary>
        /// Resetting the status to None disables this same command again through the status setter,
        /// until the next send finishes.
        /// </summary>
        private void OnHideDetailsPanelExecute(object obj)
        {
            DetailsPanelVisibility = Visibility.Collapsed;
            SendNewPurchaseStatus = LoadDataStatus.None;
        }
        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            // The details panel can only be closed after a send has ended in Success or Error, so
            // it cannot be dismissed while Loading.
            return (SendNewPurchaseStatus == LoadDataStatus.Error || SendNewPurchaseStatus == LoadDataStatus.Success);
        }

        /// <summary>
        /// HideDetailsPanelCommand's CanExecute depends on this status, so the setter raises its
        /// CanExecuteChanged.
        /// </summary>
        private LoadDataStatus sendNewPurchaseStatus;
        /// <summary>
        /// The setter does not refresh the three loader and icon visibilities. They are only
        /// re-read when SendNewPurchaseMessage is set, so callers set the status first and the
        /// message second.
        /// </summary>
        public LoadDataStatus SendNewPurchaseStatus
        {
            get => sendNewPurchaseStatus;
            set
            {
                sendNewPurchaseStatus = value;
                OnPropertyChanged(nameof(SendNewPurchaseStatus));
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Setting the message is what makes the UI re-read the three status visibilities below. A
        /// status change with no following message change leaves the icons showing the old state.
        /// </summary>
        private string sendNewPurchaseMessage = string.Empty;
        public string SendNewPurchaseMessage
    	{
            get => sendNewPurchaseMessage;
    		set
    		{
    			sendNewPurchaseMessage = value;
                OnPropertyChanged(nameof(SendNewPurchaseMessage));
                OnPropertyChanged(nameof(SendNewPurchaseLoaderVisibility));
                OnPropertyChanged(nameof(SendNewPurchaseSuccesLoadIconVisibility));
                OnPropertyChanged(nameof(SendNewPurchaseErrorLoadIconVisibility));
            }
    	}

        /// <summary>
        /// Exactly one of these three is Visible for Loading, Success or Error. None and any other
        /// status collapse all three.
        /// </summary>
        public Visibility SendNewPurchaseLoaderVisibility => (SendNewPurchaseStatus == LoadDataStatus.Loading) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility SendNewPurchaseSuccesLoadIconVisibility => (SendNewPurchaseStatus == LoadDataStatus.Success) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility SendNewPurchaseErrorLoadIconVisibility => (SendNewPurchaseStatus == LoadDataStatus.Error) ? Visibility.Visible : Visibility.Collapsed;

        /// <summary>
        /// Runs as async void from the command, so any exception not handled inside the task would
        /// escape onto the dispatcher. The body catches all exceptions around the API call for that
        /// reason.
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            // A second click while a send is in flight is ignored. Loading is set here, on the UI
            // thread, before the send starts.
            if (SendNewPurchaseStatus == LoadDataStatus.Loading)
            {
                return;
            }
            SendNewPurchaseStatus = LoadDataStatus.Loading;

            // Task.Run with an async lambda unwraps the inner task, so this await lasts until the
            // API call and the final dispatcher update both complete.
            await Task.Run(async () => {
                // Invoke is synchronous, so the panel shows Loading before the request is built.
                // The message is set after the status so that the loader visibility picks up
                // Loading.
                dispatcher.Invoke(() => {
                    DetailsPanelVisibility = Visibility.Visible;
                    SendNewPurchaseStatus = LoadDataStatus.Loading;
                    SendNewPurchaseMessage = "Sending..";
                });

                try
                {
                    // Nullable invoice numbers fall back to 0 and optional dates fall back to an
                    // empty string. Date-times become 14-digit yyyyMMddHHmmss strings and
                    // PurchaseDate becomes an 8-digit yyyyMMdd string. PurchaseDate is read with
                    // .Value, so a missing date throws here and ends in the Error branch below.
                    // The same happens if any selected code object such as RegistrationType or an
                    // item's PackagingUnit is null.
                    SavePurchaseResponse response = await _purchaseApiClient.SavePurchaseAsync(new SavePurchaseRequest
                    {
                        Tin = NewPurchase.Tin,
                        BranchId = NewPurchase.BranchId,

                        InvoiceNumber = NewPurchase.InvoiceNumber ?? 0,
                        OriginalInvoiceNumber = NewPurchase.OriginalInvoiceNumber ?? 0,

                        SupplierTin = NewPurchase.SupplierTin,
                        SupplierBranchId = NewPurchase.SupplierBranchId,
                        SupplierName = NewPurchase.SupplierName,

                        SupplierInvoiceNumber = NewPurchase.SupplierInvoiceNumber,

                        RegistrationTypeCode = NewPurchase.RegistrationType.Code,
                        PurchaseTypeCode = NewPurchase.PurchaseType.Code,
                        ReceiptTypeCode = NewPurchase.ReceiptType.Code,
                        PaymentTypeCode = NewPurchase.PaymentType.Code,
                        PurchaseStatusCode = NewPurchase.PurchaseStatus.Code,

                        ValidatedDate = NewPurchase.ValidatedDate?.ToString("yyyyMMddHHmmss") ?? "",
                        PurchaseDate = NewPurchase.PurchaseDate.Value.ToString("yyyyMMdd"),
                        WarehousingDate = NewPurchase.WarehousingDate?.ToString("yyyyMMddHHmmss") ?? "",
                        CancelReqeuestedDate = NewPurchase.CancelReqeuestedDate?.ToString("yyyyMMddHHmmss") ?? "",
                        CanceledDate = NewPurchase.CanceledDate?.ToString("yyyyMMddHHmmss") ?? "",
                        RefundedDate = NewPurchase.RefundedDate?.ToString("yyyyMMddHHmmss") ?? "",

                        TotalItemCount = NewPurchase.TotalItemCount,

                        TaxableAmountA = NewPurchase.TaxableAmountA,
                        TaxableAmountB = NewPurchase.TaxableAmountB,
                        TaxableAmountC = NewPurchase.TaxableAmountC,
                        TaxableAmountD = NewPurchase.TaxableAmountD,

                        TaxRateA = NewPurchase.TaxRateA,
                        TaxRateB = NewPurchase.TaxRateB,
                        TaxRateC = NewPurchase.TaxRateC,
                        TaxRateD = NewPurchase.TaxRateD,

                        TaxAmtA = NewPurchase.TaxAmtA,
                        TaxAmtB = NewPurchase.TaxAmtB,
                        TaxAmtC = NewPurchase.TaxAmtC,
                        TaxAmtD = NewPurchase.TaxAmtD,

                        TotalTaxableAmount = NewPurchase.TotalTaxableAmount,
                        TotalTaxAmount = NewPurchase.TotalTaxAmount,
                        TotalAmount = NewPurchase.TotalAmount,

                        Remark = NewPurchase.Remark,

                        RegistrantName = NewPurchase.RegistrantName,
                        RegistrantId = NewPurchase.RegistrantId,
                        ModifierId = NewPurchase.ModifierId,
                        ModifierName = NewPurchase.ModifierName,

                        ItemList = NewPurchase.ItemList.Select(i => new SavePurchaseRequestItemInfo
                        {
                            ItemSequenceNumber = i.ItemSequenceNumber,
                            ItemCode = i.ItemCode,
                            ItemClassificationCode = i.ItemClassificationCode,
                            ItemName = i.ItemName,
                            Barcode = i.Barcode,
                            SupplierItemClassificationCode = i.SupplierItemClassificationCode,
                            SupplierItemCode = i.SupplierItemCode,
                            SupplierItemName = i.SupplierItemName,
                            PackagingUnitCode = i.PackagingUnit.Code,
                            Package = i.Package,
                            QuantityUnitCode = i.QuantityUnit.Code,
                            Quantity = i.Quantity,
                            UnitPrice = i.UnitPrice,
                            SupplyAmount = i.SupplyAmount,
                            DiscountRate = i.DiscountRate,
                            DiscountAmount = i.DiscountAmount,
                            TaxableAmount = i.TaxableAmount,
                            TaxationTypeCode = i.TaxationType.Code,
                            TaxAmount = i.TaxAmount,
                            TotalAmount = i.TotalAmount,
                            ItemExpiredDate = i.ItemExpiredDate?.ToString("yyyyMMdd") ?? "",
                        }).ToList()
                    });

                    // Only the exact result code "000" counts as success. Any other code shows the
                    // service's ResultMessage with an "Error: " prefix.
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() => {
                            SendNewPurchaseStatus = LoadDataStatus.Error;
                            SendNewPurchaseMessage = "Error: " + response.ResultMessage;
                        });
                    }
                    else
                    {
                        // The receipt insert runs inside this Invoke, so it executes on the UI
                        // thread before Success is shown. It reads InvoiceNumber and
                        // SupplierInvoiceNumber with .Value, so both must have values at this
                        // point.
                        dispatcher.Invoke(() => {
                            AddWhECRReceipt(acct: NewPurchase.InvoiceNumber.Value, spplrInvcNo: NewPurchase.SupplierInvoiceNumber.Value, spplrTin: NewPurchase.SupplierTin);
                            SendNewPurchaseStatus = LoadDataStatus.Success;
                            SendNewPurchaseMessage = "Success";
                        });
                    }
                }
                catch (Exception e)
                {
                    // Reached for a failed HTTP call and for any exception thrown while building
                    // the request. In both cases the status becomes Error and the message carries
                    // the exception text.
                    dispatcher.Invoke(() => {
                        SendNewPurchaseStatus = LoadDataStatus.Error;
                        SendNewPurchaseMessage = "Error: " + e.Message;
                    });
                }
            });
        }

        /// <summary>
        /// Builds a single INSERT statement into ECRReceipts from fixed values plus the invoice
        /// number, the supplier invoice number and the supplier TIN. It then hands the statement to
        /// the shared database object and ignores the returned row count.
        /// </summary>
        private void AddWhECRReceipt(long acct, long spplrInvcNo, string spplrTin)
        {
            int OperType = 1;
            long Acct = acct;
            long ReceiptID = spplrInvcNo;
            // ReceiptDate is the client's local time with milliseconds. UserRealTime in the
            // statement comes from the server's GETDATE(), so the two can differ.
            string formattedDate = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
            int ReceiptType = 11; // Код операции покупки
            // Each single quote is doubled so the TIN fits inside the quoted SQL literal, for
            // example O'Neil becomes O''Neil. A null TIN stays null and interpolates as an empty
            // string between the quotes.
            string ECRID = spplrTin?.Replace("'", "''"); // ИНН продавца
            string Description = "Approved Purchase"; // Описание операции
            // The total is always 0 for these rows, and it is interpolated without quotes as a
            // number.
            double Total = 0.00; // Сумма операции
            int UserID = 1; // Код юзера

            // Выполняем SQL-запрос для добавления данных в таблицу ECRReceipts
            string sqlQuery = "INSERT INTO [dbo].[ECRReceipts]([OperType],[Acct],[ReceiptID],[ReceiptDate],[ReceiptType],[ECRID],[Description],[Total],[UserID],[UserRealTime])" +
                "VALUES" +
                $"({OperType},{Acct},{ReceiptID},'{formattedDate}',{ReceiptType},'{ECRID}','{Description}', {Total}, {UserID},GETDATE())";

            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(sqlQuery);
        }

        /// <summary>
        /// Send is enabled only when a purchase is loaded, the wrapper reports itself valid and the
        /// summary step is showing. Changes to any of these reach the button only through
        /// InvalidateComands.
        /// </summary>
        private bool OnSendCanExecute(object obj)
        {
            return (NewPurchase != null && NewPurchase.IsValid && CurrentStep == IncomingPurchasesProcessSteps.SummaryInfo);
        } 

        private NewPurchaseRWWrapper _newPurchase;
        public NewPurchaseRWWrapper NewPurchase
        {
            get => _newPurchase;
            set
            {
                // The handler is detached from the old wrapper before the swap. A replaced
                // purchase then no longer triggers recalculation or command refresh on this view
                // model.
                if (_newPurchase != null)
                {
                    _newPurchase.PropertyChanged -= _newPurchase_PropertyChanged;
                }

                SetProperty(ref _newPurchase, value);

                // Subscribes after SetProperty, so the new wrapper's events are only handled once
                // it is the current NewPurchase.
                if (_newPurchase != null)
                {
                    _newPurchase.PropertyChanged += _newPurchase_PropertyChanged;
                }
            }
        }

        private void _newPurchase_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // An empty or null property name means all properties changed. Apart from that, only
            // IsChanged and IsValid trigger work, so edits to individual fields cost nothing until
            // the wrapper raises one of these two.
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == nameof(NewPurchase.IsChanged) || e.PropertyName == nameof(NewPurchase.IsValid))
            {
                RecalcTotalValues();
                // This is the only place in this class where SendCommand re-evaluates, so its
                // availability follows the wrapper's IsChanged and IsValid notifications.
                InvalidateComands();
            }
        }

        private void RecalcTotalValues()
        {
            // Delegates to the wrapper and requires NewPurchase to be non-null. The single caller
            // is the wrapper's own event, so it is non-null there.
            NewPurchase.RecalcTotalValues();
        }

        private void InvalidateComands()
        {
            ((DelegateCommand)SendCommand).RaiseCanExecuteChanged();
        }

        private IncomingPurchasesProcessSteps currentStep = IncomingPurchasesProcessSteps.PurchasesListInfo;
        public IncomingPurchasesProcessSteps CurrentStep
        {
            get => currentStep;
            set
            {
                // Every panel visibility is raised on each assignment, including an assignment of
                // the same step, so the view always re-reads which panel is shown.
                currentStep = value;

                OnPropertyChanged(nameof(CurrentStep));
                OnPropertyChanged(nameof(PurchasesListInfoPanelVisibilty));
                OnPropertyChanged(nameof(WarehousePurchaseInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseBuyerInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseSupplierInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseInvoiceInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseTransactionInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseItemsInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseSummaryInfoPanelVisibilty));

                // Validation runs each time the step changes. Any IsValid change the wrapper then
                // raises reaches SendCommand through the handler above, because this setter does
                // not refresh SendCommand itself.
                if (NewPurchase != null)
                {
                    NewPurchase.Validate();
                }
            }
        }
        /// <summary>
        /// Each panel is Visible only for its own step, so at most one of the eight panels is
        /// visible at a time.
        /// </summary>
        public Visibility PurchasesListInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.PurchasesListInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility WarehousePurchaseInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.WarehousePurchaseInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseBuyerInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.BuyerInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseSupplierInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.SupplierInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseInvoiceInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.InvoiceInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseTransactionInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.TransactionInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseItemsInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.ItemsInfo) ? Visibility.Visible : Visibility.Collapsed;
        public Visibility CreatePurchaseSummaryInfoPanelVisibilty => (CurrentStep == IncomingPurchasesProcessSteps.SummaryInfo) ? Visibility.Visible : Visibility.Collapsed;

        /// <summary>
        /// Matches the title SelectStep would produce for the initial PurchasesListInfo step.
        /// </summary>
        private string currentStepTitle = "PurchasesList Info";
        public string CurrentStepTitle
        {
            get => currentStepTitle;
            set
            {
                SetProperty(ref currentStepTitle, value);
            }
        }

        private void SelectStep(object commandParameter)
        {
            // Only a boxed enum value is accepted. Any other parameter, such as a string or null,
            // leaves both the step and the title unchanged.
            if (commandParameter is IncomingPurchasesProcessSteps incomingPurchasesProcessSteps)
            {
                CurrentStep = incomingPurchasesProcessSteps;
                // The title is built by inserting a space before each "Info" in the enum name, so
                // SummaryInfo becomes "Summary Info" and PurchasesListInfo becomes "PurchasesList
                // Info".
                CurrentStepTitle = incomingPurchasesProcessSteps.ToString().Replace("Info", " Info");
            }
        }

        private NewPurchaseItemInfoRWWrapper selectedNewPurchaseItem;
        public NewPurchaseItemInfoRWWrapper SelectedNewPurchaseItem
        {
            get => selectedNewPurchaseItem;
            set
            {
                selectedNewPurchaseItem = value;
                OnPropertyChanged(nameof(SelectedNewPurchaseItem));
                OnPropertyChanged(nameof(NewPurchaseItemDetailsVisibility));
            }
        }

        /// <summary>
        /// Uses Hidden rather than Collapsed, so the details area keeps its layout space when no
        /// item is selected.
        /// </summary>
        public Visibility NewPurchaseItemDetailsVisibility => (SelectedNewPurchaseItem != null) ? Visibility.Visible : Visibility.Hidden;

        /// <summary>
        /// Select is lazy, so RegistrationTypeValueObject.Create runs again each time a binding
        /// enumerates this list. The items come in the enum's declaration order.
        /// </summary>
        private IEnumerable registrationTypes = Enum.GetValues(typeof(Infrastructure.Models.Enums.RegistrationType)).Cast<Infrastructure.Models.Enums.RegistrationType>().Select(rt => RegistrationTypeValueObject.Create(rt));
        public IEnumerable RegistrationTypes
        {
            get => registrationTypes;
            set
            {
                SetProperty(ref registrationTypes, value);
            }
        }

        private IEnumerable purchaseTypes = Enum.GetValues(typeof(Infrastructure.Models.Enums.TransactionType)).Cast<Infrastructure.Models.Enums.TransactionType>().Select(rt => TransactionTypeValueObject.Create(rt));
        public IEnumerable PurchaseTypes
        {
            get => purchaseTypes;
            set
            {
                SetProperty(ref purchaseTypes, value);
            }
        }

        private IEnumerable purchaseReceiptTypes = Enum.GetValues(typeof(PurchaseReceiptType)).Cast<PurchaseReceiptType>().Select(rt => PurchaseReceiptTypeValueObject.Create(rt));
        public IEnumerable PurchaseReceiptTypes
        {
            get => purchaseReceiptTypes;
            set
            {
                SetProperty(ref purchaseReceiptTypes, value);
            }
        }

        private IEnumerable purchasePaymentTypes = Enum.GetValues(typeof(PaymentMethod)).Cast<PaymentMethod>().Select(rt => PaymentMethodValueObject.Create(rt));
        public IEnumerable PurchasePaymentTypes
        {
            get => purchasePaymentTypes;
            set
            {
                SetProperty(ref purchasePaymentTypes, value);
            }
        }

        private IEnumerable purchaseStatusTypes = Enum.GetValues(typeof(TransactionProgress)).Cast<TransactionProgress>().Select(rt => TransactionProgressValueObject.Create(rt));
        public IEnumerable PurchaseStatusTypes
        {
            get => purchaseStatusTypes;
            set
            {
                SetProperty(ref purchaseStatusTypes, value);
            }
        }

        private IEnumerable taxationTypes = Enum.GetValues(typeof(TaxTypeRW)).Cast<TaxTypeRW>().Select(rt => TaxTypeRWValueObject.Create(rt));
        public IEnumerable TaxationTypes
        {
            get => taxationTypes;
            set
            {
                SetProperty(ref taxationTypes, value);
            }
        }

        /// <summary>
        /// Packaging units are built from the keys of PackagingUnitCodes.Codes, and each key is
        /// passed straight to Create.
        /// </summary>
        private IEnumerable packagingUnits = PackagingUnitCodes.Codes.Select(kv => PackagingUnitCodeValueObject.Create(kv.Key));
        public IEnumerable PackagingUnits
        {
            get => packagingUnits;
            set
            {
                SetProperty(ref packagingUnits, value);
            }
        }

        /// <summary>
        /// Quantity units are built from each entry's Value.Code rather than its key, unlike the
        /// packaging list above.
        /// </summary>
        private IEnumerable quantityUnits = UnitOfQuantityCodes.Codes.Select(kv => UnitOfQuantityCodeValueObject.Create(kv.Value.Code));
        public IEnumerable QuantityUnits
        {
            get => quantityUnits;
            set
            {
                SetProperty(ref quantityUnits, value);
            }
        }
    }
}
