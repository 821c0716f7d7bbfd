/*
 * Drives a step-by-step purchase-entry form and sends the finished purchase to a remote service.
 * The selected step decides which of six panels is visible, and changing it re-validates the
 * wrapped purchase. The wrapper's change and validity notifications trigger recalculation of
 * totals and a refresh of the command states. Send maps the wrapper to a request, calls the API on
 * a worker task and marshals every status update back through the captured dispatcher. On success
 * it writes a local receipt row, and the success callback fires only when the result panel is
 * dismissed. NewPurchase must be assigned before a step is selected or any command runs, because
 * those paths dereference it without a null check.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto;
using LordeRio.Models.WrapModel.NewPurchase;
using LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient;
using LordeRio.ViewModels.Wrapper.NewPurchase;
using LordeRio.Infrastructure.Models.JSON.TransactionsPurchase.SavePurchases;
using System.Threading.Tasks;

namespace LordeRio.ViewModels
{
    public class NewPurchaseRWViewModel : BaseViewModel
    {
        #region Fields

        private readonly ITransactionsPurchaseApiClient _purchaseApiClient;
        private Action _successCallback;
        /// <summary>
        /// Captured when the object is built, so the view model must be constructed on the UI
        /// thread for the dispatcher.Invoke calls in OnSendExecute to reach bound properties on
        /// that thread.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
        private NewPurchaseRWWrapper _newPurchase;
        private CreatePurchaseSteps currentCreatePurchaseStep;
        /// <summary>
        /// Public field that backs CurrentCreatePurchaseStepTitle; its initial text is shown until
        /// SelectCreatePurchaseStep first rewrites it.
        /// </summary>
        public string currentCreatePurchaseStepTitle = "Buyer Info";
        private LoadDataStatus sendNewPurchaseStatus;
        private Visibility detailsPanelVisibility = Visibility.Hidden;
        private string sendNewPurchaseMessage = string.Empty;

        private NewPurchaseItemInfoRWWrapper selectedNewPurchaseItem;
        /// <summary>
        /// These are deferred LINQ queries, not lists, so each enumeration by a binding runs Select
        /// again and creates fresh value objects.
        /// </summary>
        private IEnumerable registrationTypes = Enum.GetValues(typeof(RegistrationType)).Cast<RegistrationType>().Select(rt => RegistrationTypeValueObject.Create(rt));
        private IEnumerable purchaseTypes = Enum.GetValues(typeof(TransactionType)).Cast<TransactionType>().Select(rt => TransactionTypeValueObject.Create(rt));
        private IEnumerable purchaseReceiptTypes = Enum.GetValues(typeof(PurchaseReceiptType)).Cast<PurchaseReceiptType>().Select(rt => PurchaseReceiptTypeValueObject.Create(rt));
        private IEnumerable purchasePaymentTypes = Enum.GetValues(typeof(PaymentMethod)).Cast<PaymentMethod>().Select(rt => PaymentMethodValueObject.Create(rt));
        private IEnumerable purchaseStatusTypes = Enum.GetValues(typeof(TransactionProgress)).Cast<TransactionProgress>().Select(rt => TransactionProgressValueObject.Create(rt));
        private IEnumerable taxationTypes = Enum.GetValues(typeof(TaxTypeRW)).Cast<TaxTypeRW>().Select(rt => TaxTypeRWValueObject.Create(rt));
        /// <summary>
        /// Packaging units are built from the dictionary keys, while quantity units below use each
        /// entry's Value.Code, not its key.
        /// </summary>
        private IEnumerable packagingUnits = PackagingUnitCodes.Codes.Select(kv => PackagingUnitCodeValueObject.Create(kv.Key));
        private IEnumerable quantityUnits = UnitOfQuantityCodes.Codes.Select(kv => UnitOfQuantityCodeValueObject.Create(kv.Value.Code));

        #endregion Fields

        #region Ctor

        /// <summary>
        /// The success callback is optional; when it is null, a successful send just closes the
        /// result panel.
        /// </summary>
        public NewPurchaseRWViewModel(ITransactionsPurchaseApiClient purchaseApiClient, Action successcallback = null)
        {
            _purchaseApiClient = purchaseApiClient;
            _successCallback = successcallback;

            SelectCreatePurchaseStepCommand = new DelegateCommand(SelectCreatePurchaseStep, null);

            ResetBuyerInfoCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
            SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
            AddPurchaseItemCommand = new DelegateCommand(OnAddPurchaseItemExecute, OnAddPurchaseItemCanExecute);
            RemovePurchaseItemCommand = new DelegateCommand(OnRemovePurchaseItemExecute, OnRemovePurchaseItemCanExecute);
            SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
        }

        #endregion Ctor

        #region Functions

        /// <summary>
        /// Reads the status before resetting it to None, because the reset would otherwise erase
        /// whether the send succeeded. The callback runs only after a success, so closing an error
        /// panel triggers nothing.
        /// </summary>
        private void OnHideDetailsPanelExecute(object obj)
        {
            var _refreshRequired = this.SendNewPurchaseStatus == LoadDataStatus.Success;
            DetailsPanelVisibility = Visibility.Collapsed;
            SendNewPurchaseStatus = LoadDataStatus.None;
            if (_refreshRequired && _successCallback != null)
                _successCallback();
        }

        /// <summary>
        /// Dismissal is allowed only after a send has finished, either way; while Loading or None
        /// the panel cannot be closed.
        /// </summary>
        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            return this.SendNewPurchaseStatus == LoadDataStatus.Error || this.SendNewPurchaseStatus == LoadDataStatus.Success;
        }

        /// <summary>
        /// Setting Loading synchronously, before the first await, makes a second click during the
        /// send hit the guard above and return. The method is async void, so any failure has to be
        /// caught inside the task body.
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            if (this.SendNewPurchaseStatus == LoadDataStatus.Loading)
                return;
            this.SendNewPurchaseStatus = LoadDataStatus.Loading;

            await Task.Run(async () =>
            {
                // Status is set before the message on purpose: only the message setter raises
                // change notifications for the loader and result icons, so the icons read the
                // status that is already current.
                dispatcher.Invoke(() =>
                {
                    DetailsPanelVisibility = Visibility.Visible;
                    this.SendNewPurchaseStatus = LoadDataStatus.Loading;
                    this.SendNewPurchaseMessage = "Sending..";
                });

                try
                {
                    // Null invoice numbers are sent as 0 and missing optional dates as empty
                    // strings; timestamps use yyyyMMddHHmmss and the purchase and item expiry
                    // dates use yyyyMMdd. PurchaseDate is read through .Value, so a null purchase
                    // date throws here and ends in the catch block as an Error.
                    var response = await _purchaseApiClient.SavePurchaseAsync(new SavePurchaseRequest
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
                        ValidatedDate = NewPurchase.ValidatedDate != null ? NewPurchase.ValidatedDate.Value.ToString("yyyyMMddHHmmss") : "",
                        PurchaseDate = NewPurchase.PurchaseDate.Value.ToString("yyyyMMdd"),
                        WarehousingDate = NewPurchase.WarehousingDate != null ? NewPurchase.WarehousingDate.Value.ToString("yyyyMMddHHmmss") : "",
                        CancelReqeuestedDate = NewPurchase.CancelReqeuestedDate != null ? NewPurchase.CancelReqeuestedDate.Value.ToString("yyyyMMddHHmmss") : "",
                        CanceledDate = NewPurchase.CanceledDate != null ? NewPurchase.CanceledDate.Value.ToString("yyyyMMddHHmmss") : "",
                        RefundedDate = NewPurchase.RefundedDate != null ? NewPurchase.RefundedDate.Value.ToString("yyyyMMddHHmmss") : "",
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
                            ItemExpiredDate = i.ItemExpiredDate != null ? i.ItemExpiredDate.Value.ToString("yyyyMMdd") : "",
                        }).ToList()
                    });
                    // Any result code other than "000" is treated as a failure: the server's
                    // message is shown and no local receipt row is written.
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            this.SendNewPurchaseStatus = LoadDataStatus.Error;
                            this.SendNewPurchaseMessage = "Error: " + response.ResultMessage;
                        });
                        return;
                    }

                    // The insert runs on the dispatcher thread. Both invoice numbers are read
                    // through .Value, and an exception thrown inside Invoke propagates into the
                    // catch below, so the status becomes Error even though the server accepted the
                    // purchase.
                    dispatcher.Invoke(() =>
                    {
                        AddWhECRReceipt(NewPurchase.InvoiceNumber.Value, NewPurchase.SupplierInvoiceNumber.Value, NewPurchase.SupplierTin);
                        this.SendNewPurchaseStatus = LoadDataStatus.Success;
                        this.SendNewPurchaseMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Covers failures from building the request, from the API call and from the
                    // local insert, and shows the exception message in place of a server message.
                    dispatcher.Invoke(() =>
                    {
                        this.SendNewPurchaseStatus = LoadDataStatus.Error;
                        this.SendNewPurchaseMessage = "Error: " + e.Message;
                    });
                }

            });
        }

        /// <summary>
        /// Builds one INSERT into ECRReceipts by string interpolation, with the purchase's invoice
        /// number as Acct and the supplier invoice number as ReceiptID. Single quotes in the
        /// supplier TIN are doubled so that they stay inside its SQL string literal. ReceiptDate
        /// comes from the client clock with milliseconds, while UserRealTime comes from the
        /// database server's GETDATE().
        /// </summary>
        private void AddWhECRReceipt(long _acct, long _spplrInvcNo, string _spplrTin)
        {
            int _operType = 1;
            long _receiptAcct = _acct;
            long _receiptNo = _spplrInvcNo;
            string _receiptDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
            int _receiptType = 11;
            string _ecrID = _spplrTin?.Replace("'", "''");
            string _description = "Approved Purchase";
            double _total = 0;
            int _userID = 1;

            string strSqlInsert =
                "INSERT INTO [dbo].[ECRReceipts]" +
                "([OperType]" +
                ",[Acct]" +
                ",[ReceiptID]" +
                ",[ReceiptDate]" +
                ",[ReceiptType]" +
                ",[ECRID]" +
                ",[Description]" +
                ",[Total]" +
                ",[UserID]" +
                ",[UserRealTime])" +
                "VALUES" +
                $"({_operType},{_receiptAcct},{_receiptNo},'{_receiptDate}',{_receiptType},'{_ecrID}','{_description}', {_total}, {_userID},GETDATE())";

            // Runs on the shared application database connection held in global data; any
            // exception it throws goes back to the dispatcher call in OnSendExecute.
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(strSqlInsert);
        }
        /// <summary>
        /// Send is possible only from the summary step, and only for a purchase that exists and
        /// currently reports itself valid.
        /// </summary>
        private bool OnSendCanExecute(object obj)
        {
            return this.NewPurchase != null  && this.NewPurchase.IsValid && this.CurrentCreatePurchaseStep == CreatePurchaseSteps.SummaryInfo;
        }

        /// <summary>
        /// The handler is detached from the old wrapper before the swap and attached to the new
        /// one, so a replaced wrapper no longer recalculates totals or refreshes commands here.
        /// </summary>
        public NewPurchaseRWWrapper NewPurchase
        {
            get => _newPurchase;
            set
            {
                if (_newPurchase != null)
                    _newPurchase.PropertyChanged -= _newPurchase_PropertyChanged;
                SetProperty(ref _newPurchase, value);
                if (_newPurchase != null)
                    _newPurchase.PropertyChanged += _newPurchase_PropertyChanged;
            }
        }

        /// <summary>
        /// Only reacts to whole-object notifications (null or empty name) and to IsChanged and
        /// IsValid, not to individual field names. It recalculates totals first and then
        /// re-evaluates Reset, Save and Send.
        /// </summary>
        private void _newPurchase_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == nameof(NewPurchase.IsChanged) || e.PropertyName == nameof(NewPurchase.IsValid))
            {
                RecalcTotalValues();
                InvalidateComands();
            }
        }

        private void RecalcTotalValues()
        {
            NewPurchase.RecalcTotalValues();
        }

        private void InvalidateComands()
        {
            ((DelegateCommand)ResetBuyerInfoCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SaveCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SendCommand).RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The setter does no equality check, so selecting the current step again still raises
        /// every notification and runs validation. Validate dereferences NewPurchase, which must
        /// therefore be set first.
        /// </summary>
        public CreatePurchaseSteps CurrentCreatePurchaseStep
        {
            get => currentCreatePurchaseStep;
            set
            {
                currentCreatePurchaseStep = value;

                OnPropertyChanged(nameof(CurrentCreatePurchaseStep));
                OnPropertyChanged(nameof(CreatePurchaseBuyerInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseSupplierInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseInvoiceInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseTransactionInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseItemsInfoPanelVisibilty));
                OnPropertyChanged(nameof(CreatePurchaseSummaryInfoPanelVisibilty));
                NewPurchase.Validate();
            }
        }

        /// <summary>
        /// Exactly one of these six panel visibilities is Visible for any step value; the rest are
        /// Collapsed and take no layout space.
        /// </summary>
        public Visibility CreatePurchaseBuyerInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.BuyerInfo ? Visibility.Visible : Visibility.Collapsed;

        public Visibility CreatePurchaseSupplierInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.SupplierInfo ? Visibility.Visible : Visibility.Collapsed;

        public Visibility CreatePurchaseInvoiceInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.InvoiceInfo ? Visibility.Visible : Visibility.Collapsed;

        public Visibility CreatePurchaseTransactionInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.TransactionInfo ? Visibility.Visible : Visibility.Collapsed;

        public Visibility CreatePurchaseItemsInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.ItemsInfo ? Visibility.Visible : Visibility.Collapsed;

        public Visibility CreatePurchaseSummaryInfoPanelVisibilty => CurrentCreatePurchaseStep == CreatePurchaseSteps.SummaryInfo ? Visibility.Visible : Visibility.Collapsed;

        public string CurrentCreatePurchaseStepTitle { get => currentCreatePurchaseStepTitle; set { currentCreatePurchaseStepTitle = value; OnPropertyChanged(nameof(CurrentCreatePurchaseStepTitle)); } }

        /// <summary>
        /// Parameters that are not a CreatePurchaseSteps value are ignored. The title is derived
        /// from the enum name, for example SupplierInfo becomes "Supplier Info" and ItemsInfo
        /// becomes "Items Info".
        /// </summary>
        private void SelectCreatePurchaseStep(object commandParameter)
        {
            if (commandParameter is CreatePurchaseSteps)
            {
                var createPurchaseStep = (CreatePurchaseSteps)commandParameter;
                CurrentCreatePurchaseStep = createPurchaseStep;
                CurrentCreatePurchaseStepTitle  = createPurchaseStep.ToString().Replace("Info", " Info");
            }
        }

        /// <summary>
        /// Changing the selection also refreshes the item details panel and re-enables or disables
        /// Remove, which depends on a selection.
        /// </summary>
        public NewPurchaseItemInfoRWWrapper SelectedNewPurchaseItem
        {
            get => selectedNewPurchaseItem;
            set
            {
                selectedNewPurchaseItem = value;

                OnPropertyChanged(nameof(SelectedNewPurchaseItem));
                OnPropertyChanged(nameof(NewPurchaseItemDetailsVisibility));
                ((DelegateCommand)RemovePurchaseItemCommand).RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Uses Hidden rather than Collapsed, so the details area keeps its layout space while no
        /// item is selected.
        /// </summary>
        public Visibility NewPurchaseItemDetailsVisibility => SelectedNewPurchaseItem != null ? Visibility.Visible : Visibility.Hidden;

        public ICommand SelectCreatePurchaseStepCommand { get; private set; }

        public IEnumerable RegistrationTypes { get => registrationTypes; set => SetProperty(ref registrationTypes, value); }

        public IEnumerable PurchaseTypes { get => purchaseTypes; set => SetProperty(ref purchaseTypes, value); }

        public IEnumerable PurchaseReceiptTypes { get => purchaseReceiptTypes; set => SetProperty(ref purchaseReceiptTypes, value); }

        public IEnumerable PurchasePaymentTypes { get => purchasePaymentTypes; set => SetProperty(ref purchasePaymentTypes, value); }

        public IEnumerable PurchaseStatusTypes { get => purchaseStatusTypes; set => SetProperty(ref purchaseStatusTypes, value); }

        public IEnumerable TaxationTypes { get => taxationTypes; set => SetProperty(ref taxationTypes, value); }

        public IEnumerable PackagingUnits { get => packagingUnits; set => SetProperty(ref packagingUnits, value); }

        public IEnumerable QuantityUnits { get => quantityUnits; set => SetProperty(ref quantityUnits, value); }

        /// <summary>
        /// Reverts the wrapper's pending edits through RejectChanges.
        /// </summary>
        private void OnResetExecute(object obj)
        {
            NewPurchase.RejectChanges();
        }

        private bool OnResetCanExecute(object obj)
        {
            return false;
        }

        /// <summary>
        /// Commits the wrapper's pending edits through AcceptChanges; nothing is sent to the server
        /// here.
        /// </summary>
        private void OnSaveExecute(object obj)
        {
            NewPurchase.AcceptChanges();
        }

        private bool OnSaveCanExecute(object obj)
        {
            return false;
        }

        //ItemList
        private void OnAddPurchaseItemExecute(object obj)
        {
            // Sequence numbers are one-based and follow the current count; with 3 items the new
            // one gets 4. The new item is then selected, which shows its details and enables
            // Remove.
            var itemDto = new SavePurchaseItemInfoDto { ItemSequenceNumber = (uint)NewPurchase.ItemList.Count + 1 };
            NewPurchase.ItemList.Add(new NewPurchaseItemInfoRWWrapper(new NewPurchaseItemInfoRW(itemDto)));
            SelectedNewPurchaseItem = NewPurchase.ItemList.Last();
        }

        private bool OnAddPurchaseItemCanExecute(object obj)
        {
            return true;
        }

        /// <summary>
        /// After removal the remaining items are renumbered from 1 so that sequence numbers stay
        /// contiguous; removing item 2 from 1, 2, 3 leaves 1, 2.
        /// </summary>
        private void OnRemovePurchaseItemExecute(object obj)
        {
            NewPurchase.ItemList.Remove(SelectedNewPurchaseItem);
            for (int i = 0; i < NewPurchase.ItemList.Count; i++)
            {
                NewPurchase.ItemList[i].ItemSequenceNumber = (uint)(i + 1);
            }
        }

        private bool OnRemovePurchaseItemCanExecute(object obj)
        {
            return SelectedNewPurchaseItem != null;
        }

        public ICommand ResetBuyerInfoCommand { get; private set; }

        public ICommand SaveCommand { get; private set; }

        public ICommand AddPurchaseItemCommand { get; private set; }

        public ICommand RemovePurchaseItemCommand { get; private set; }

        public ICommand SendCommand { get; private set; }

        public ICommand HideDetailsPanelCommand { get; private set; }

        public Visibility DetailsPanelVisibility { get => detailsPanelVisibility; set { detailsPanelVisibility = value; OnPropertyChanged(nameof(DetailsPanelVisibility)); } }

        /// <summary>
        /// Each status change refreshes HideDetailsPanelCommand. The icon visibilities that also
        /// read this status are raised by the SendNewPurchaseMessage setter, not here.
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
        /// Besides the message, this setter raises the loader, success and error icon visibilities.
        /// That is why every send-path update sets the status first and the message second.
        /// </summary>
        public string SendNewPurchaseMessage { get => sendNewPurchaseMessage;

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
        /// The loader shows only while Loading, and the success and error icons below show only for
        /// their own status, so at most one of the three is Visible at a time.
        /// </summary>
        public Visibility SendNewPurchaseLoaderVisibility => SendNewPurchaseStatus == LoadDataStatus.Loading ? Visibility.Visible : Visibility.Collapsed;

        public Visibility SendNewPurchaseSuccesLoadIconVisibility => SendNewPurchaseStatus == LoadDataStatus.Success ? Visibility.Visible : Visibility.Collapsed;

        public Visibility SendNewPurchaseErrorLoadIconVisibility => SendNewPurchaseStatus == LoadDataStatus.Error ? Visibility.Visible : Visibility.Collapsed;

        #endregion Functions
    }
}
