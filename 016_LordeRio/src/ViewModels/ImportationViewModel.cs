/*
 * Approves one imported item from a WPF screen. The user picks a partner and a warehouse item,
 * which is either an existing goods record or a new one built from the chosen code selections.
 * Save then writes a delivery and a document row to the local warehouse database, reports the
 * import item as approved to the imports API, registers the item with the items API, optionally
 * posts a stock movement, and inserts a receipt row. Input setters re-run Validate to publish
 * per-property errors, while CanSaveExecute gates the save command on a wider set of fields.
 * Remote progress is shown through UpdateImportItemStatus and its message, and closing the details
 * panel after a success invokes the callback given to the constructor.
 */
using static Telbebex.Common.CommonModule;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Dto;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.JSON.Items.SaveItems;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient;
using LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient;
using LordeRio.Infrastructure.Services.ApiClients.StockApiClient;
using LordeRio.Infrastructure.Services.WhDataService;
using LordeRio.Models;
using LordeRio.Models.Common;
using LordeRio.Models.Dto;
using LordeRio.Models.Entities;
using LordeRio.Views.ImportationTaskItems;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Net.Http;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Threading;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// Implements IValidatableObject so that Validator.TryValidateObject, called from the
    /// parameterless Validate, runs the Validate(ValidationContext) checks and turns them into
    /// per-property entries in Errors.
    /// </summary>
    public class ImportationViewModel : NotifyDataErrorInfoBase, IValidatableObject
    {

        /// <summary>
        /// Reads goods records by ID, rewrites a goods record's Catalog1 string, and answers
        /// whether a task code was already approved; Save and the detail loaders all depend on it.
        /// </summary>
        private readonly IWhDataService _whDataService;

        private readonly IImportsApiClient _importsApiClient;

        /// <summary>
        /// Taken from SD in the constructor rather than passed in, unlike the other two clients.
        /// </summary>
        private readonly IItemsApiClient _itemsApiClient;

        public ObservableCollection<RegistrationObject>? RegistrationObjects { get; set; }

        private RegistrationObject? registrationObject = new RegistrationObject();

        public RegistrationObject? SelectedRegistrationObject
        {
            get { return registrationObject; }
            set { registrationObject = value; OnPropertyChanged("SelectedRegistrationObject"); }
        }

        public ObservableCollection<Operator>? Operators { get; set; }

        private Operator selectedOperator;

        /// <summary>
        /// Its Id becomes the delivery's OperatorID in AddDeliveryToDB; no command in this class
        /// sets it, so it must be assigned from outside before Save.
        /// </summary>
        public Operator SelectedOperator
        {
            get { return this.selectedOperator; }
            set { this.selectedOperator = value; OnPropertyChanged("SelectedOperator"); }
        }

        public ObservableCollection<WhObject?>? WhObjects { get; set; }

        private WhObject selectedWhObject;

        /// <summary>
        /// Its Id becomes the delivery's ObjectID in AddDeliveryToDB; like SelectedOperator it has
        /// to be set by the caller before Save runs.
        /// </summary>
        public WhObject? SelectedWhObject
        {
            get { return this.selectedWhObject; }
            set { this.selectedWhObject = value; OnPropertyChanged("SelectedWhObject"); }
        }


        /// <summary>
        /// Captured on the thread that constructs the view model; Save's background task sends
        /// every UI-bound property change back through it with Invoke.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        private SelectImportItemsDto? selectedImportItem;
        /// <summary>
        /// Supplies TaskCode, DeclarationDate, HSCode, ItemName, ItemSequence and Package to Save,
        /// SelectNewItem and the stock request, so it has to be set before those run. TaskCode is
        /// parsed as an int for the document and as a long for the receipt.
        /// </summary>
        public SelectImportItemsDto? SelectedImportItem
        {
            get { return this.selectedImportItem; }
            set { SetProperty(ref this.selectedImportItem, value); }
        }

        private WhPartnerInfo? selectedPartner;
        /// <summary>
        /// Set only through ConfirmSelectPartner in this class; Save uses its Id for the delivery
        /// and its Bulstat as the receipt's ECRID.
        /// </summary>
        public WhPartnerInfo? SelectedPartner
        {
            get { return this.selectedPartner; }
            set
            {
                SetProperty(ref this.selectedPartner, value);
                Validate();
            }
        }

        private SelectPartnerViewModel? selectPartnerViewModel = new SelectPartnerViewModel();
        /// <summary>
        /// Nested picker whose SelectedPartner is copied into SelectedPartner by
        /// ConfirmSelectPartner.
        /// </summary>
        public SelectPartnerViewModel? SelectPartnerViewModel
        {
            get { return this.selectPartnerViewModel; }
            set { SetProperty(ref this.selectPartnerViewModel, value); Validate(); }
        }

        private string? selectPartnerMessage;
        public string? SelectPartnerMessage
        {
            get { return this.selectPartnerMessage; }
            set { SetProperty(ref this.selectPartnerMessage, value); }
        }

        private Visibility selectPartnerPanelVisibility = Visibility.Hidden;
        public Visibility SelectPartnerPanelVisibility
        {
            get { return this.selectPartnerPanelVisibility; }
            set { SetProperty(ref this.selectPartnerPanelVisibility, value); }
        }

        /// <summary>
        /// Nested picker whose SelectedItem is copied into SelectedItem by ConfirmSelectItem.
        /// </summary>
        private SelectItemViewModel? selectItemViewModel = new SelectItemViewModel();
        public SelectItemViewModel? SelectItemViewModel
        {
            get { return this.selectItemViewModel; }
            set { SetProperty(ref this.selectItemViewModel, value); Validate(); }
        }

        private string? selectItemMessage;
        public string? SelectItemMessage
        {
            get { return this.selectItemMessage; }
            set { SetProperty(ref this.selectItemMessage, value); }
        }

        private Visibility selectItemPanelVisibility = Visibility.Hidden;
        public Visibility SelectItemPanelVisibility
        {
            get { return this.selectItemPanelVisibility; }
            set { SetProperty(ref this.selectItemPanelVisibility, value); }
        }

        private WhItemInfo? selectedItem;
        /// <summary>
        /// An Id of 0 marks a new item created by SelectNewItem, which AddDeliveryToDB turns into a
        /// new goods record. Any other Id points to an existing goods record that the save steps
        /// read back through the data service.
        /// </summary>
        public WhItemInfo? SelectedItem
        {
            get { return this.selectedItem; }
            set
            {
                SetProperty(ref this.selectedItem, value);
                Validate();
            }
        }

        private bool isStockItem = true;
        /// <summary>
        /// Defaults to true; when true, Save posts a stock movement after registering the item.
        /// </summary>
        public bool IsStockItem
        {
            get { return this.isStockItem; }
            set
            {
                SetProperty(ref this.isStockItem, value);
                Validate();
            }
        }

        private List<ItemClass>? sourceItemClasses;
        public List<ItemClass>? SourceItemClasses
        {
            get { return this.sourceItemClasses; }
            set { SetProperty(ref this.sourceItemClasses, value); }
        }

        private string? searchItemClassesString;
        /// <summary>
        /// Each change rebuilds FiltredItemClasses from SourceItemClasses through
        /// RefilterItemCLasses.
        /// </summary>
        public string? ItemClassesSearchString
        {
            get { return this.searchItemClassesString; }
            set
            {
                SetProperty(ref this.searchItemClassesString, value);
                RefilterItemCLasses();
            }
        }

        private List<ItemClass>? filtredItemClasses;
        public List<ItemClass>? FiltredItemClasses
        {
            get { return this.filtredItemClasses; }
            set { SetProperty(ref this.filtredItemClasses, value); }
        }

        private ItemClass? selectedItemClass;
        public ItemClass? SelectedItemClass
        {
            get { return this.selectedItemClass; }
            set
            {
                SetProperty(ref this.selectedItemClass, value);
                Validate();
            }
        }

        private decimal quantity;
        /// <summary>
        /// Must be above zero for both CanSaveExecute and Validate. It becomes the delivery line
        /// quantity and the UnitQuantity and amount factor in the stock request.
        /// </summary>
        public decimal Quantity
        {
            get { return this.quantity; }
            set { SetProperty(ref quantity, value); Validate(); }
        }

        private decimal price;
        public decimal Price
        {
            get { return this.price; }
            set { SetProperty(ref price, value); Validate(); }
        }

        private string? selectItemsPanelHelpMessage;
        public string? SelectItemsPanelHelpMessage
        {
            get { return this.selectItemsPanelHelpMessage; }
            set { SetProperty(ref this.selectItemsPanelHelpMessage, value); }
        }

        private Visibility searchItemClassPanelVisibility = Visibility.Hidden;
        public Visibility SearchItemClassPanelVisibility
        {
            get { return this.searchItemClassPanelVisibility; }
            set { SetProperty(ref this.searchItemClassPanelVisibility, value); }
        }

        /// <summary>
        /// Filled by SelectItemClass or LoadDetails rather than by a code selection. CanSaveExecute
        /// needs it non-empty, and AddDeliveryToDB uses it as the sixth part of a new goods
        /// record's Catalog1.
        /// </summary>
        private string _itemClassificationCode = string.Empty;
        public string ItemClassificationCode
        {
            get { return _itemClassificationCode; }
            set { SetProperty(ref _itemClassificationCode, value); }
        }

        /// <summary>
        /// This and the code strings below are kept in step by the matching Selected… setters,
        /// which copy the chosen CodeInfo's Code, or an empty string when the selection is cleared.
        /// </summary>
        private string _itemTypeCode = string.Empty;
        public string ItemTypeCode
        {
            get { return _itemTypeCode; }
            set { SetProperty(ref _itemTypeCode, value); }
        }

        private string _originPlaceCode = string.Empty;
        public string OriginPlaceCode
        {
            get { return _originPlaceCode; }
            set { SetProperty(ref _originPlaceCode, value); }
        }

        private string _packagingUnitCode = string.Empty;
        public string PackagingUnitCode
        {
            get { return _packagingUnitCode; }
            set { SetProperty(ref _packagingUnitCode, value); }
        }

        private string _quantityUnitCode = string.Empty;
        public string QuantityUnitCode
        {
            get { return _quantityUnitCode; }
            set { SetProperty(ref _quantityUnitCode, value); }
        }

        private string _taxationTypeCode = string.Empty;
        public string TaxationTypeCode
        {
            get { return _taxationTypeCode; }
            set { SetProperty(ref _taxationTypeCode, value); }
        }

        /// <summary>
        /// Built once in the constructor from the values of the CountryCodes table; LoadDetails and
        /// SaveItem look codes up in it.
        /// </summary>
        public IReadOnlyList<CodeInfo> Nations { get; set; }
        private CodeInfo? _originPlace;
        public CodeInfo? SelectedOriginPlace
        {
            get { return _originPlace; }
            // Raises its own change notification before writing OriginPlaceCode, so both bindings
            // refresh.
            set { _originPlace = value; OnPropertyChanged("SelectedOriginPlace"); OriginPlaceCode = _originPlace?.Code ?? string.Empty; }
        }

        public IReadOnlyList<CodeInfo> ProductTypes { get; set; }
        private CodeInfo? _selectedProductType;
        public CodeInfo? SelectedProductType
        {
            get { return _selectedProductType; }
            set { _selectedProductType = value; OnPropertyChanged("SelectedProductType"); ItemTypeCode = _selectedProductType?.Code ?? string.Empty; }
        }

        public IReadOnlyList<CodeInfo> PackagingUnits { get; set; }
        private CodeInfo? _selectedPackagingUnit;
        public CodeInfo? SelectedPackagingUnit
        {
            get { return _selectedPackagingUnit; }
            set { _selectedPackagingUnit = value; OnPropertyChanged("SelectedPackagingUnit"); PackagingUnitCode = _selectedPackagingUnit?.Code ?? string.Empty; }
        }

        public IReadOnlyList<CodeInfo> QuantityUnitCodes { get; set; }
        private CodeInfo? _selectedUnitOfQuantity;
        public CodeInfo? SelectedUnitOfQuantity
        {
            get { return _selectedUnitOfQuantity; }
            set { _selectedUnitOfQuantity = value; OnPropertyChanged("SelectedUnitOfQuantity"); QuantityUnitCode = _selectedUnitOfQuantity?.Code ?? string.Empty; }
        }

        /// <summary>
        /// Indexed by a goods record's VATGroupID in LoadDetails, SaveItem and SaveStockItemsTask,
        /// and searched with IndexOf when a new goods record is created. The list order therefore
        /// forms the mapping between VAT group IDs and tax types.
        /// </summary>
        public IReadOnlyList<CodeInfo> TaxTypes { get; set; }
        private CodeInfo? _selectedTaxType;
        public CodeInfo? SelectedTaxType
        {
            get { return _selectedTaxType; }
            set { _selectedTaxType = value; OnPropertyChanged("SelectedTaxType"); TaxationTypeCode = _selectedTaxType?.Code ?? string.Empty; }
        }


        private Visibility detailsPanelVisibility = Visibility.Hidden;
        public Visibility DetailsPanelVisibility
        {
            get { return this.detailsPanelVisibility; }
            set { SetProperty(ref this.detailsPanelVisibility, value); }
        }

        /// <summary>
        /// The setter re-queries HideDetailsPanelCommand, so the close button enables as soon as
        /// the status becomes Success or Error.
        /// </summary>
        private LoadDataStatus updateImportItemStatus;
        public LoadDataStatus UpdateImportItemStatus
        {
            get { return updateImportItemStatus; }
            set
            {
                this.updateImportItemStatus = value;
                OnPropertyChanged(nameof(UpdateImportItemStatus));
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }

        private string updateImportItemMessage = string.Empty;
        /// <summary>
        /// Only this setter raises change notifications for the three icon visibilities, which
        /// derive from the status. Save therefore always sets the status first and the message
        /// second.
        /// </summary>
        public string UpdateImportItemMessage
        {
            get { return updateImportItemMessage; }
            set
            {
                this.updateImportItemMessage = value;
                OnPropertyChanged(nameof(UpdateImportItemMessage));
                OnPropertyChanged(nameof(UpdateImportItemLoaderVisibility));
                OnPropertyChanged(nameof(UpdateImportItemSuccesLoadIconVisibility));
                OnPropertyChanged(nameof(UpdateImportItemErrorLoadIconVisibility));
            }
        }

        public Visibility UpdateImportItemLoaderVisibility
        {
            get
            {
                return this.UpdateImportItemStatus == LoadDataStatus.Loading ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility UpdateImportItemSuccesLoadIconVisibility
        {
            get
            {
                return this.UpdateImportItemStatus == LoadDataStatus.Success ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility UpdateImportItemErrorLoadIconVisibility
        {
            get
            {
                return this.UpdateImportItemStatus == LoadDataStatus.Error ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public ICommand HideDetailsPanelCommand { get; private set; }

        /// <summary>
        /// Reads the success flag before resetting the status to None, because the reset would
        /// erase it. The callback runs only when the closed run ended in Success, not after an
        /// error.
        /// </summary>
        private void OnHideDetailsPanelExecute(object obj)
        {
            var isUpdated = this.UpdateImportItemStatus == LoadDataStatus.Success;
            this.DetailsPanelVisibility = Visibility.Collapsed;
            this.UpdateImportItemStatus = LoadDataStatus.None;
            if (isUpdated)
            {
                _successCallback?.Invoke();
            }
        }

        /// <summary>
        /// Keeps the details panel open while a run is Loading or has not started.
        /// </summary>
        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            return this.UpdateImportItemStatus == LoadDataStatus.Error || this.UpdateImportItemStatus == LoadDataStatus.Success;
        }

        /// <summary>
        /// The five code lists are copied from their tables into new lists, and every command is
        /// created before Validate runs. The successCallback argument may be omitted, in which case
        /// closing after a success does nothing extra.
        /// </summary>
        public ImportationViewModel(IImportsApiClient importsApiClient, IWhDataService whDataService, Action successCallback = null)
        {
            _importsApiClient = importsApiClient;
            _whDataService = whDataService;
            _itemsApiClient = SD.ItemsApiClient;
            Nations = CountryCodes.Codes.Select(kv => kv.Value).ToList();
            ProductTypes = ProductTypeCodes.Codes.Select(kv => kv.Value).ToList();
            PackagingUnits = PackagingUnitCodes.Codes.Select(kv => kv.Value).ToList();
            QuantityUnitCodes = UnitOfQuantityCodes.Codes.Select(kv => kv.Value).ToList();
            TaxTypes = TaxTypeCodes.Codes.Select(kv => kv.Value).ToList();
            _successCallback = successCallback;

            SaveCommand = new RelayCommand(Save, CanSaveExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
            ShowSelectPartnerPanelCommand = new DelegateCommand(ShowSelectPartnerPanel);
            CancelSelectPartnerCommand = new DelegateCommand(CancelSelectPartner);
            ConfirmSelectPartnerCommand = new DelegateCommand(ConfirmSelectPartner);
            SelectNewItemCommand = new DelegateCommand(SelectNewItem);
            ShowSelectItemPanelCommand = new DelegateCommand(ShowSelectItemPanel);
            CancelSelectItemCommand = new DelegateCommand(CancelSelectItem);
            ConfirmSelectItemCommand = new DelegateCommand(ConfirmSelectItem);
            ShowSearchItemClassPanelCommand = new DelegateCommand(ShowSearchItemClassPanel);
            HideSearchItemClassPanelCommand = new DelegateCommand(HideSearchItemClassPanel);
            SelectItemClassCommand = new DelegateCommand(SelectItemClass);

            // With nothing selected yet, this first pass records four errors: SelectedPartner,
            // SelectedItem, Quantity (0) and Price (0).
            Validate();
        }


        /// <summary>
        /// May be null; it is invoked with ?. in OnHideDetailsPanelExecute.
        /// </summary>
        private readonly Action _successCallback;

        public ICommand SaveCommand { get; private set; }

        /// <summary>
        /// Checks more than Validate does. It also requires the product type, origin, packaging
        /// unit, quantity unit, tax type and a non-empty classification code. It does not look at
        /// SelectedImportItem, SelectedWhObject or SelectedOperator, which Save also reads.
        /// </summary>
        private bool CanSaveExecute(object commandParameter)
        {
            return
                selectedPartner is not null &&
                selectedItem is not null &&
                quantity > 0m &&
                Price > 0m &&
                SelectedProductType is not null &&
                SelectedOriginPlace is not null &&
                SelectedPackagingUnit is not null &&
                SelectedUnitOfQuantity is not null &&
                !String.IsNullOrEmpty(ItemClassificationCode) &&
                SelectedTaxType is not null;
        }

        /// <summary>
        /// Local records are written first on the UI thread, and the approval check follows. The
        /// remote update, item registration, optional stock posting and receipt insert then run
        /// inside a thread-pool task. Each step there reports its outcome through the dispatcher.
        /// </summary>
        private async void Save(object commandParameter)
        {
            // A save already in progress is ignored; the status is set to Loading on the UI thread
            // just before the upload task starts.
            if (this.UpdateImportItemStatus == LoadDataStatus.Loading) return;
            // Holds the delivery document number returned by AddDeliveryToDB. That number is 0
            // when the delivery did not validate or save.
            long? acct = null;
            try
            {
                acct = AddDeliveryToDB(selectedPartner.Id, selectedWhObject.Id, selectedOperator.Id);
                // The 3 passed here is stored as the document's PaymentType column.
                AddWhDocument(acct.Value, int.Parse(SelectedImportItem.TaskCode), 3);
                // This check runs after the delivery and document rows are written, so those rows
                // exist even when this branch returns. The status is never moved to Loading in
                // that case.
                if(_whDataService.IsIncomingImmportedItemApproved(SelectedImportItem.TaskCode))
                {
                    System.Windows.MessageBox.Show("INFO: SELECTED IMPORTITEM CAN`T BE APPROVED TWICE!");
                    return;
                }
            }
            catch (Exception ex)
            {
            }
            this.UpdateImportItemStatus = LoadDataStatus.Loading;
            // The body runs on a thread-pool thread. Every status, message or panel change, and
            // the receipt insert, is wrapped in dispatcher.Invoke so it executes on the captured
            // thread.
            await Task.Run(async () =>
            {
                dispatcher.Invoke(() =>
                {
                    // The message is assigned after the status so the message setter's
                    // notifications refresh the loader icon for Loading.
                    this.DetailsPanelVisibility = Visibility.Visible;
                    this.UpdateImportItemStatus = LoadDataStatus.Loading;
                    this.UpdateImportItemMessage = "Sending..";
                });
                try
                {
                    // Expects Catalog1 to hold at least six dash-separated parts; the sixth (index
                    // 5) is the classification code.
                    var spltItemCode = _whDataService.GetGoodsById(selectedItem.Id).Catalog1.Split('-');
                    var itemClfcCode = spltItemCode[5];
                    // The item code is the first five parts joined without dashes, e.g.
                    // "RW-2-NT-U-0000042-5020230100" gives "RW2NTU0000042" and classification code
                    // "5020230100".
                    var itemCode = String.Join("", spltItemCode.Take(5));

                    // Marks the import item Approved. The item and classification codes come from
                    // the goods catalog string, and ItemSequence is fixed at 1.
                    var response = await _importsApiClient.UpdateImportItemsAsync(
                        new Infrastructure.Models.JSON.Imports.UpdateImportItems.UpdateImportItemRequest()
                        {
                            Tin = SD.TIN,
                            BranchId = SD.BranchID,
                            TaskCode = SelectedImportItem.TaskCode,
                            DeclarationDate = SelectedImportItem.DeclarationDate,
                            HSCode = SelectedImportItem.HSCode,
                            ImportItemStatusCode = ImportItemStatusValueObject.Approved.Code,
                            Remark = null,
                            ModifierId = SD.ModifierID,
                            ModifierName = SD.ModifierName,
                            ItemClassificationCode = itemClfcCode,
                            ItemCode = itemCode,
                            ItemSequence = 1,
                        });
                    var readedResponse = response;
                    // Only "000" is treated as success; any other code shows the API's message and
                    // stops before the item is registered.
                    if (readedResponse.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            this.UpdateImportItemStatus = LoadDataStatus.Error;
                            this.UpdateImportItemMessage = "Error: " + readedResponse.ResultMessage;
                        });
                        return;
                    }
                    // SaveItem and SaveStockItemsTask catch their own exceptions, so their outcome
                    // does not change the status this method reports.
                    await SaveItem();
                    if (IsStockItem)
                    {
                        await SaveStockItemsTask(acct);
                    }
                    dispatcher.Invoke(() =>
                    {
                        // An exception in the receipt insert, including acct being null,
                        // propagates out of Invoke into the catch below and turns the status into
                        // Error.
                        this.AddWhECRReceipt(acct.Value, long.Parse(SelectedImportItem.TaskCode), selectedPartner.Bulstat);
                        this.UpdateImportItemStatus = LoadDataStatus.Success;
                        this.UpdateImportItemMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Covers a malformed Catalog1, a failed API call and a failed receipt insert
                    // alike. The exception text becomes the visible message.
                    dispatcher.Invoke(() =>
                    {
                        this.UpdateImportItemStatus = LoadDataStatus.Error;
                        this.UpdateImportItemMessage = "Error: " + e.Message;
                    });
                }
            });
        }

        /// <summary>
        /// Posts a single-line stock movement for the item. The tax type comes from
        /// TaxTypes[VATGroupID], whose Code is parsed into the TaxTypeRW enum. Taxable and total
        /// amounts are both Price × Quantity. For example, Price 2.50 and Quantity 4 give 10.00,
        /// and a rate of 0.18 would give a tax of 1.80, which is not added to the total.
        /// </summary>
        private async Task SaveStockItemsTask(long? acct)
        {
            try
            {
                var item = _whDataService.GetGoodsById(this.SelectedItem.Id);
                string[] splitted = item.Catalog1.Split('-');
                TaxTypeRWValueObject? tax =
                    Enum.TryParse(this.TaxTypes[item.VATGroupID].Code, out TaxTypeRW taxType)
                    ? TaxTypeRWValueObject.Create(taxType)
                    : null;

                // Both the stored-and-released number and its original are the delivery document
                // number, and the occurred date is today as yyyyMMdd.
                var requestPackage =
                    new SaveStockRequest
                    {
                        Tin = SD.TIN,
                        BranchId = SD.BranchID,
                        StoredAndReleasedNumber = acct,
                        OriginalStoredAndReleasedNumber = acct,
                        RegistrationTypeCode = RegistrationTypeValueObject.Manual.Code,
                        CustomerTin = null,
                        CustomerName = null,
                        CustomerBranchOfficeId = null,
                        StoredAndReleasedTypeCode = StockInOutTypeValueObject.Create(StockInOutType.PurchaseIn).Code,
                        OccurredDate = DateTime.Now.ToString("yyyyMMdd"),
                        TotalItemCount = 1,
                        TotalTaxableAmount = Price * Quantity,
                        TotalTaxAmount = Price * Quantity * tax.Rate,
                        TotalAmount = Price * Quantity,
                        Remark = "",
                        RegistrantId = SD.RegistrantID,
                        RegistrantName = SD.RegistrantName,
                        ModifierId = SD.ModifierID,
                        ModifierName = SD.ModifierName,
                        ItemList = new List<SaveStockItemInformation>([
                        new ()
                        {
                            // ItemSequence and PackageQuantity come from the import item.
                            // Packaging and quantity unit codes come from parts 2 and 3 of
                            // Catalog1, not from the on-screen selections.
                            ItemSequence = SelectedImportItem.ItemSequence,
                            ItemCode = String.Join("", splitted.Take(5)),
                            ItemClassificationCode = splitted[5],
                            ItemName = item.Name,
                            Barcode = item.BarCode1,
                            PackagingUnitCode = splitted[2],
                            PackageQuantity = SelectedImportItem.Package,
                            QuantityUnitCode = splitted[3],
                            UnitQuantity = Quantity, 
                            ItemExpiredDate = null,
                            UnitPrice = Price,
                            SupplyAmount = Price * Quantity,
                            DiscountAmount = 0m,
                            TaxableAmount = Price * Quantity,
                            TaxAmount = Price * Quantity * tax.Rate,
                            TaxationTypeCode = tax.Code,
                            TotalAmount = Price * Quantity,
                        }]),
                    };
                // The stock client is not one of the fields; it is reached through SD.
                var response = await SD.StockApiClient.SaveStockItemsAsync(requestPackage);
                var readedResponse = response;

                // A result other than "000" is the failure case for the stock posting.
                if (readedResponse.ResultCode != "000")
                {
                    this.dispatcher.Invoke(() =>
                    {
                        throw new Exception();
                    });
                }
            }
            catch (Exception e)
            {

            }
        }

        /// <summary>
        /// Registers the goods record with the items API. Codes are taken from its Catalog1 parts,
        /// with the item type from the current product type selection and the tax code from
        /// TaxTypes[VATGroupID].
        /// </summary>
        private async Task SaveItem()
        {
            try
            {
                var id = this.SelectedItem.Id;
                var item = _whDataService.GetGoodsById(id);
                string name = item.Name;
                string standardName = item.DisplayName;
                var itemCode = id.ToString();
                var splitted = item.Catalog1.Split('-');
                var classCode = splitted[5];
                var code = String.Join("", splitted.Take(5));

                // Each FirstOrDefault lookup returns the code it searched for, so it only confirms
                // that the code is present. A code missing from its list yields null, and the
                // .Code access throws into this method's catch.
                var requestPackage = new SaveItemRequest()
                {
                    Tin = SD.TIN,
                    BranchId = SD.BranchID,
                    ItemCode = code,
                    ItemClassificationCode = classCode,
                    ItemTypeCode = SelectedProductType.Code,
                    ItemName = name,
                    ItemStandardName = standardName,
                    OriginPlaceCode = Nations.FirstOrDefault(n => n.Code == splitted[0]).Code,
                    PackagingUnitCode = PackagingUnits.FirstOrDefault(u => u.Code == splitted[2]).Code,
                    QuantityUnitCode = QuantityUnitCodes.FirstOrDefault(u => u.Code == splitted[3]).Code,
                    TaxationTypeCode = TaxTypes[item.VATGroupID].Code,
                    BatchNumber = "",
                    Barcode = item.BarCode1,
                    DefaultUnitPrice = (decimal)item.PriceOut2,
                    Group1UnitPrice = null,
                    Group2UnitPrice = null,
                    Group3UnitPrice = null,
                    Group4UnitPrice = null,
                    Group5UnitPrice = null,
                    AdditionalInformation = "",
                    SaftyQuantity = null,
                    InsuranceAppicableYesNo = "N",
                    UsedYesNo = "Y",
                    RegistrantID = "Admin",
                    RegistrantName = "Admin",
                    ModifierID = "Admin",
                    ModifierName = "Admin"
                };

                // Any failure, including a non-"000" result, ends inside this method's catch and
                // is not reported to Save.
                var response = await _itemsApiClient.SaveItemsAsync(requestPackage);

                var readedResponse = response;
                if (readedResponse.ResultCode != "000")
                {
                    throw new Exception();
                }
            }
            catch (Exception e)
            {

            }
        }

        /// <summary>
        /// Inserts an ECRReceipts row by building the SQL text from the values below. ReceiptID is
        /// the import task code, and ECRID is the partner TIN with single quotes doubled as T-SQL
        /// literals require, so a'b becomes a''b.
        /// </summary>
        private void AddWhECRReceipt(long _acct, long _spplrInvcNo, string _spplrTin)
        {
            int OperType = 11;
            long Acct = (long)_acct;
            long ReceiptID = (long)_spplrInvcNo;
            // The receipt date is client time with milliseconds, while UserRealTime takes the
            // server's GETDATE() at insert time.
            string ReceiptDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
            int ReceiptType = 11;
            string ECRID = _spplrTin?.Replace("'", "''");
            string Description = "Approved Import Item";
            double Total = 0;
            int UserId = 1;

            string sql = "INSERT INTO [dbo].[ECRReceipts]" +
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
                $"({OperType}," +
                $"{Acct}," +
                $"{ReceiptID}," +
                $"'{ReceiptDate}'," +
                $"{ReceiptType}," +
                $"'{ECRID}'," +
                $"'{Description}', " +
                $"{Total}, " +
                $"{UserId}," +
                $"GETDATE())";
            // Runs the statement on the warehouse database connection held by GlobalData.WHPro.
            GlobalData.WHPro.dbApp.ExecuteNonQuery(sql);
        }

        /// <summary>
        /// Builds a delivery operation dated today for the given partner, object and operator, and
        /// adds one line for the selected item. A new goods record is created first when the item
        /// Id is 0. The method returns the saved document number, or 0 when validation or saving
        /// fails.
        /// </summary>
        private long AddDeliveryToDB(int partnerId, int objectId, int operatorId)
        {
            WarehouseProOperation operation = new DeliveryOperation(GlobalData.WHPro);
            ((DeliveryOperation)operation).Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);
            long realizationID = 0;

            int PartnerID = partnerId;
            int ObjID = objectId;
            int OperatorID = operatorId;

            // Uses the date only, so a delivery saved at 15:42 is dated at 00:00 of the same day.
            operation.baseOperation.DocDate = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day);
            operation.baseOperation.ObjectID = ObjID;
            operation.baseOperation.PartnerID = PartnerID;
            operation.baseOperation.OperatorID = OperatorID;

            var goodId = 0;
            // The warehouse operation works in double, so the decimal form values are converted
            // here.
            double quantity = (double)this.Quantity;
            double cost = (double) this.Price;
            double singlePrice = (double)this.Price;
            // Id 0 is the placeholder made by SelectNewItem; this branch turns it into a real
            // goods record using the code selections.
            if (this.SelectedItem.Id == 0)
            {
                string country = this.SelectedOriginPlace.Code;
                string prodType = this.SelectedProductType.Code;
                // Product type code "3" creates the goods as gtService; every other code gives
                // gtNormal.
                GoodType type = prodType == "3" ? GoodType.gtService : GoodType.gtNormal;
                string pching = this.SelectedPackagingUnit.Code;
                string cnt = this.SelectedUnitOfQuantity.Code;
                string measure1 = "шт.";
                string internalCode = this.ItemClassificationCode;
                Telbebex.Common.CommonModule.TGood good = new Telbebex.Common.CommonModule.TGood();
                good.BarCode1 = " ";
                good.BarCode3 = " ";
                good.Measure1 = measure1;
                good.Measure2 = String.Empty;
                good.Ratio = 1;
                good.Catalog3 = " ";
                good.Catalog1 = " ";
                good.Catalog2 = " ";
                good.Type = type;
                good.PriceIn = 0;
                good.PriceOut2 = singlePrice;
                good.GroupID = -1;
                good.Name = SelectedImportItem.ItemName;
                good.DisplayName = good.Name;
                good.Code = "";
                good.Description = " ";
                // Stores the position of the chosen tax type in TaxTypes, the inverse of the
                // TaxTypes[VATGroupID] lookups elsewhere. The third entry gives 2, and no
                // selection gives -1.
                good.VATGroupID = this.TaxTypes.ToList().IndexOf(this.SelectedTaxType);

                GlobalData.WHPro.goods.Good = good;
                GlobalData.WHPro.goods.Validate();
                // Good.ID is read only after Add, since the new record's ID exists only once it is
                // inserted.
                GlobalData.WHPro.goods.Add(true);
                goodId = GlobalData.WHPro.goods.Good.ID;
                cost = good.PriceOut2;
                // Builds the six-part string that the later splits depend on, e.g. goods ID 42
                // gives "RW-2-NT-U-0000042-" followed by the chosen item class as the sixth part.
                var gs1 = country + "-" + prodType + "-" + pching + "-" + cnt + "-" + goodId.ToString().PadLeft(7,'0') + "-" + internalCode;
                // Written after Add because the catalog string embeds the new ID. SaveItem,
                // SaveStockItemsTask, Save and LoadDetails all split this string later.
                _whDataService.UpdateGoodsCatalog1(goodId, gs1);
            }
            else
            {
                // For an existing item the line cost is the stored sale price PriceOut2, while
                // singlePrice still comes from the form's Price.
                var good = _whDataService.GetGoodsById(SelectedItem.Id);
                goodId = good.ID;
                cost = good.PriceOut2;
            }

            operation.AddByID(goodId, quantity, cost, 0, singlePrice);

            // The && means Save is attempted only when validation passes; otherwise 0 is returned.
            if (operation.baseOperation.Validate() && operation.Save())
            {
                realizationID = operation.DocNumber;
            }
            return realizationID;
        }

        /// <summary>
        /// Inserts a Documents row tied to the delivery number. The task code is zero-padded to ten
        /// digits, so 12345 becomes "0000012345", and the invoice date is today at midnight.
        /// </summary>
        private void AddWhDocument(long _acct, long taskCode, int paymentType)
        {
            int OperType = 1;
            long Acct = (long)_acct;
            string InvoiceNumber = taskCode.ToString().PadLeft(10,'0');
            string InvoiceDate = DateTime.Now.ToString("yyyy-MM-dd 00:00:00.000");
            int DocumentType = 0;
            int PaymentType = paymentType;
            string ReceiptNumber = " ";
            string Recipient = " ";
            string EGN = " ";
            string Provider = " ";
            string TaxDate = " ";
            string Description = "Imported Item";
            string Place = " ";

            string sql = "INSERT INTO [dbo].[Documents]" +
                "([Acct],[InvoiceNumber],[OperType],[InvoiceDate],[DocumentType],[ExternalInvoiceDate],[ExternalInvoiceNumber],[PaymentType],[Recipient],[EGN],[Provider],[TaxDate],[Reason],[Description],[Place])" +
                $"VALUES({Acct},'{InvoiceNumber}',{OperType},'{InvoiceDate}',{DocumentType},null,'{Place}',{PaymentType},'{Recipient}','{EGN}','{Provider}','{InvoiceDate}','{TaxDate}','{Description}','{TaxDate}')";
            GlobalData.WHPro.dbApp.ExecuteNonQuery(sql);
        }



        public ICommand ShowSearchItemClassPanelCommand { get; private set; }

        /// <summary>
        /// Clearing SelectedItemClass also re-runs Validate through its setter.
        /// </summary>
        private void ShowSearchItemClassPanel(object commandParameter)
        {
            this.SelectItemsPanelHelpMessage = String.Empty;
            this.SelectedItemClass = null;
            this.SearchItemClassPanelVisibility = Visibility.Visible;
        }

        public ICommand HideSearchItemClassPanelCommand { get; private set; }

        private void HideSearchItemClassPanel(object commandParameter)
        {
            this.SearchItemClassPanelVisibility = Visibility.Hidden;
        }

        public ICommand SelectItemClassCommand { get; private set; }

        /// <summary>
        /// Copies the chosen class's ItemCode into ItemClassificationCode, then closes the panel.
        /// Resetting the search string re-runs the filter, so the full list shows the next time the
        /// panel opens.
        /// </summary>
        private void SelectItemClass(object commandParameter)
        {
            if (this.SelectedItemClass is null)
            {
                this.SelectItemsPanelHelpMessage = "Chose some code please!";
                return;
            }
            this.SelectItemsPanelHelpMessage = String.Empty;
            this.ItemClassificationCode = this.SelectedItemClass.ItemCode;
            // Raised by hand so bindings that depend on SelectedItem refresh after the
            // classification code changes.
            OnPropertyChanged(nameof(SelectedItem));
            this.SearchItemClassPanelVisibility = Visibility.Hidden;
            this.ItemClassesSearchString = String.Empty;
        }

        public ICommand ShowSelectPartnerPanelCommand { get; private set; }

        private void ShowSelectPartnerPanel(object commandParameter)
        {
            this.SelectPartnerMessage = String.Empty;
            this.SelectPartnerPanelVisibility = Visibility.Visible;
        }

        public ICommand CancelSelectPartnerCommand { get; private set; }

        private void CancelSelectPartner(object commandParameter)
        {
            this.SelectPartnerPanelVisibility = Visibility.Hidden;
        }

        public ICommand ConfirmSelectPartnerCommand { get; private set; }

        /// <summary>
        /// Builds a new WhPartnerInfo from the picker's Company, Id and Bulstat; the setter then
        /// re-validates. Clearing the picker's selection afterwards makes the next opening start
        /// empty.
        /// </summary>
        private void ConfirmSelectPartner(object commandParameter)
        {
            if (this.SelectPartnerViewModel.SelectedPartner is null)
            {
                this.SelectPartnerMessage = "Select Partner from list";
                return;
            }
            this.SelectPartnerMessage = String.Empty;
            this.SelectedPartner = new WhPartnerInfo()
            {
                Name = this.SelectPartnerViewModel.SelectedPartner.Company,
                Id = this.SelectPartnerViewModel.SelectedPartner.Id,
                Bulstat = this.SelectPartnerViewModel.SelectedPartner.Bulstat
            };
            this.SelectPartnerViewModel.SelectedPartner = null;
            this.SelectPartnerPanelVisibility = Visibility.Hidden;
        }

        public ICommand SelectNewItemCommand { get; private set; }

        /// <summary>
        /// Returns early when a new item is already selected, so repeated clicks keep the same
        /// instance. The title comes from the import item, and the code selections are left as they
        /// were.
        /// </summary>
        private void SelectNewItem(object commandParameter)
        {
            if (this.SelectedItem is not null && this.SelectedItem.Id == 0) return;
            this.SelectedItem = new WhItemInfo()
            {
                Id = 0,
                Title = SelectedImportItem.ItemName,
            };
        }

        public ICommand ShowSelectItemPanelCommand { get; private set; }

        private void ShowSelectItemPanel(object commandParameter)
        {
            this.SelectItemMessage = String.Empty;
            this.SelectItemPanelVisibility = Visibility.Visible;
        }

        public ICommand CancelSelectItemCommand { get; private set; }

        private void CancelSelectItem(object commandParameter)
        {
            this.SelectItemPanelVisibility = Visibility.Hidden;
        }

        public ICommand ConfirmSelectItemCommand { get; private set; }

        /// <summary>
        /// After copying the picked item, LoadDetails fills the code selections from that goods
        /// record's Catalog1 and VAT group.
        /// </summary>
        private void ConfirmSelectItem(object commandParameter)
        {
            if (this.SelectItemViewModel.SelectedItem is null)
            {
                this.SelectItemMessage = "Select Item from list";
                return;
            }
            this.SelectItemMessage = String.Empty;
            this.SelectedItem = new WhItemInfo()
            {
                Title = this.SelectItemViewModel.SelectedItem.Name,
                Id = this.SelectItemViewModel.SelectedItem.Id
            };

            LoadDetails(SelectedItem.Id);

            this.SelectPartnerViewModel.SelectedPartner = null;
            this.SelectItemPanelVisibility = Visibility.Hidden;
        }

        /// <summary>
        /// A Catalog1 with exactly six parts, such as the one built in AddDeliveryToDB, fills
        /// origin, product type, packaging unit, quantity unit and classification code from parts
        /// 0, 1, 2, 3 and 5. Any other shape clears them all.
        /// </summary>
        private void LoadDetails(int id)
        {
            var item = _whDataService.GetGoodsById(id);
            var splitted = item.Catalog1.Split('-');
            if (splitted.Length == 6)
            {
                // A part not found in its list yields null, which the setter also turns into an
                // empty code string.
                this.SelectedOriginPlace = Nations.FirstOrDefault(n => n.Code == splitted[0]);
                this.SelectedProductType = this.ProductTypes.FirstOrDefault(n => n.Code == splitted[1]);
                this.SelectedPackagingUnit = this.PackagingUnits.FirstOrDefault(u => u.Code == splitted[2]);
                this.SelectedUnitOfQuantity = this.QuantityUnitCodes.FirstOrDefault(u => u.Code == splitted[3]);
                this.ItemClassificationCode = splitted[5];
            }
            else
            {
                this.SelectedOriginPlace = null;
                this.SelectedProductType = null;
                this.SelectedPackagingUnit = null;
                this.SelectedUnitOfQuantity = null;
                // Null here makes CanSaveExecute false until a class is chosen through
                // SelectItemClass.
                this.ItemClassificationCode = null;
            }
            // Runs for both shapes of Catalog1; the goods record's VATGroupID is used directly as
            // an index into TaxTypes.
            this.SelectedTaxType = this.TaxTypes[item.VATGroupID];
        }
        /// <summary>
        /// Keeps a class when the search string is empty, or when its name or code contains the
        /// string ignoring case. For example, "ab" matches both "CAB" and "Tablet".
        /// </summary>
        private void RefilterItemCLasses()
        {
            this.FiltredItemClasses = this.SourceItemClasses
            .Where(ic => String.IsNullOrEmpty(ItemClassesSearchString) ||
            ic.ItemName.ToLower().Contains(this.ItemClassesSearchString.ToLower()) ||
            ic.ItemCode.ToLower().Contains(this.ItemClassesSearchString.ToLower()))
                    .ToList();

        }

        /// <summary>
        /// Checks only partner, item, quantity and price. The code selections are enforced solely
        /// by CanSaveExecute, so the error display can be empty while Save stays disabled.
        /// </summary>
        public IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            if (selectedPartner is null)
            {
                yield return new ValidationResult("SelectedPartner is required", new[] { "SelectedPartner" });
            }
            if (selectedItem is null)
            {
                yield return new ValidationResult("SelectedItem is required", new[] { "SelectedItem" });
            }
            if (Quantity <= 0m)
            {
                yield return new ValidationResult("Quantity is required", new[] { "Quantity" });
            }
            if (Price <= 0m)
            {
                yield return new ValidationResult("Price is required", new[] { "Price" });
            }
        }

        /// <summary>
        /// Rebuilds all errors from scratch on each call. It groups the validation results by
        /// member name and raises ErrorsChanged once for each property that has messages.
        /// </summary>
        public void Validate()
        {
            try
            {
                ClearErrors();

                List<ValidationResult> validationResults = new List<ValidationResult>();
                ValidationContext vc = new ValidationContext(this);
                // With validateAllProperties set to true, attribute checks on properties run as
                // well as Validate(ValidationContext).
                Validator.TryValidateObject(this, vc, validationResults, true);

                if (validationResults.Any())
                {
                    // If we have an error list, set the corresponding data validations for display in the UI.
                    foreach (string propertyName in validationResults.SelectMany(r => r.MemberNames).Distinct().ToList())
                    {
                        try
                        {
                            // Each property maps to its distinct messages. On a fresh instance,
                            // "Quantity" maps to the single message "Quantity is required".
                            Errors[propertyName] =
                                validationResults
                                    .Where(r => r.MemberNames.Contains(propertyName))
                                    .Select(r => r.ErrorMessage)
                                    .Distinct()
                                    .ToList();

                            OnErrorsChanged(propertyName);
                        }
                        catch (Exception ex)
                        {

                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }
    }
}
