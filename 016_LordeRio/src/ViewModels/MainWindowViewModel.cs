/*
 * Builds every page's view model once, at construction, and starts each form's Tin, BranchId,
 * registrant and modifier fields from SD. The user, insurance and customer forms also start with
 * UsedYesNo "Y". The three commands connect list pages to task pages: the two import commands
 * replace ImportTask with an approval or an update of the selected imported item, and the purchase
 * command copies the selected supplier sale into the incoming purchase page. Each command does
 * nothing while nothing is selected. The new purchase page is handed a callback that replaces it
 * with a fresh form.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Models.Dto;
using LordeRio.Models.Dto.SaveBranchCustomer;
using LordeRio.Models.Dto.SaveBranchInsurance;
using LordeRio.Models.Dto.SaveBranchUser;
using LordeRio.Models.Dto.SaveStockItems;
using LordeRio.Models.WrapModel.NewPurchase;
using LordeRio.Models.WrapModel.SaveBranchCustomer;
using LordeRio.Models.WrapModel.SaveBranchInsurance;
using LordeRio.Models.WrapModel.SaveBranchUser;
using LordeRio.Models.WrapModel.SaveStockItems;
using LordeRio.Models.Wrapper.SaveBranchCustomer;
using LordeRio.Models.Wrapper.SaveBranchInsurance;
using LordeRio.Models.Wrapper.SaveBranchUser;
using LordeRio.Models.Wrapper.SaveStockItems;
using LordeRio.ViewModels.Wrapper.NewPurchase;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// The main window's jobs, each on its own page: imported items to approve or update,
    /// incoming purchases to approve, a new purchase, a stock movement, and a new branch user,
    /// insurance and customer. The forms start with the taxpayer and branch the server works for.
    /// </summary>
    public class MainWindowViewModel : BaseViewModel
    {
        /// <summary>
        /// Holds either an ImportationViewModel or an UpdateImportItemViewModel, so it is typed as
        /// their shared base.
        /// </summary>
        private BaseViewModel importTask;
        private NewPurchaseRWViewModel newPurchase;

        public MainWindowViewModel()
        {
            ImportItems = new ImportItemsViewModel();
            Purchases = new PurchasesViewModel();
            IncomingPurchases = new IncomingPurchasesViewModel(SD.TransactionsPurchaseApiClient);
            // Built by CreateNewPurchase, the same way as every form that later replaces it.
            NewPurchase = CreateNewPurchase();
            // This class builds the stock, user, insurance and customer pages once and never
            // replaces them or their forms. The stock form's item list starts empty rather than
            // null.
            SaveStockItems = new SaveStockItemsRWViewModel(SD.StockApiClient)
            {
                SaveStockItems = new SaveStockItemsRWWrapper(new SaveStockItemsRWWrapModel(new SaveStockItemsDto
                {
                    Tin = SD.TIN, BranchId = SD.BranchID, RegistrantId = SD.RegistrantID, RegistrantName = SD.RegistrantName,
                    ModifierId = SD.ModifierID, ModifierName = SD.ModifierName, ItemList = new List<SaveStockItemInformationDto>(),
                })),
            };
            NewBranchUser = new NewBranchUserViewModel(SD.BranchesApiClient)
            {
                NewBranchUser = new SaveBranchUserWrapper(new SaveBranchUserWrapModel(new SaveBranchUserDto
                {
                    Tin = SD.TIN, BranchId = SD.BranchID, UsedYesNo = "Y", RegistrantID = SD.RegistrantID, RegistrantName = SD.RegistrantName,
                    ModifierID = SD.ModifierID, ModifierName = SD.ModifierName,
                })),
            };
            NewBranchInsurance = new NewBranchInsuranceViewModel(SD.BranchesApiClient)
            {
                NewBranchInsurance = new SaveBranchInsuranceWrapper(new SaveBranchInsuranceWrapModel(new SaveBranchInsuranceDto
                {
                    Tin = SD.TIN, BranchId = SD.BranchID, UsedYesNo = "Y", RegistrantID = SD.RegistrantID, RegistrantName = SD.RegistrantName,
                    ModifierID = SD.ModifierID, ModifierName = SD.ModifierName,
                })),
            };
            NewBranchCustomer = new NewBranchCustomerViewModel(SD.BranchesApiClient)
            {
                NewBranchCustomer = new SaveBranchCustomerWrapper(new SaveBranchCustomerWrapModel(new SaveBranchCustomerDto
                {
                    Tin = SD.TIN, BranchId = SD.BranchID, UsedYesNo = "Y", RegistrantID = SD.RegistrantID, RegistrantName = SD.RegistrantName,
                    ModifierID = SD.ModifierID, ModifierName = SD.ModifierName,
                })),
            };
            ApproveImportItemCommand = new DelegateCommand(ApproveImportItem);
            UpdateImportItemCommand = new DelegateCommand(UpdateImportItem);
            ApprovePurchaseCommand = new DelegateCommand(ApprovePurchase);
        }

        public ImportItemsViewModel ImportItems { get; }

        /// <summary>The approval (ImportationViewModel) or update of the chosen imported item.</summary>
        public BaseViewModel ImportTask
        {
            get { return importTask; }
            set { SetProperty(ref importTask, value); }
        }

        public PurchasesViewModel Purchases { get; }

        public IncomingPurchasesViewModel IncomingPurchases { get; }

        /// <summary>A new purchase; once one is sent, the next starts on a new form.</summary>
        public NewPurchaseRWViewModel NewPurchase
        {
            get { return newPurchase; }
            set { SetProperty(ref newPurchase, value); }
        }

        public SaveStockItemsRWViewModel SaveStockItems { get; }

        public NewBranchUserViewModel NewBranchUser { get; }

        public NewBranchInsuranceViewModel NewBranchInsurance { get; }

        public NewBranchCustomerViewModel NewBranchCustomer { get; }

        public ICommand ApproveImportItemCommand { get; }

        public ICommand UpdateImportItemCommand { get; }

        public ICommand ApprovePurchaseCommand { get; }

        private NewPurchaseRWViewModel CreateNewPurchase()
        {
            // The callback sets NewPurchase to a fresh form, and that raises PropertyChanged so
            // the page rebinds to an empty purchase. The fresh form gets the same callback, so
            // every run of it can be followed by another.
            return new NewPurchaseRWViewModel(SD.TransactionsPurchaseApiClient, () => NewPurchase = CreateNewPurchase())
            {
                NewPurchase = new NewPurchaseRWWrapper(new NewPurchase(new SavePurchaseDto
                {
                    Tin = SD.TIN, BranchId = SD.BranchID, RegistrantId = SD.RegistrantID, RegistrantName = SD.RegistrantName,
                    ModifierId = SD.ModifierID, ModifierName = SD.ModifierName, ItemList = new List<SavePurchaseItemInfoDto>(),
                })),
            };
        }

        /// <summary>Opens the approval of the chosen imported item; once it is approved the list is read again.</summary>
        private void ApproveImportItem(object parameter)
        {
            // With nothing selected, the command returns and the current ImportTask stays as it
            // was.
            if (ImportItems.SelectedImportItem == null)
            {
                return;
            }

            // The callback runs LoadCommand, so a finished approval reloads both the item classes
            // and the imported items. The lookups are the list page's own instances, not copies,
            // and both class properties start as the same list.
            ImportTask = new ImportationViewModel(SD.ImportsApiClient, SD.WhDataService, () => ImportItems.LoadCommand.Execute(null))
            {
                SelectedImportItem = ImportItems.SelectedImportItem,
                RegistrationObjects = ImportItems.RegistrationObjects,
                Operators = ImportItems.Operators,
                WhObjects = ImportItems.WhObjects,
                SourceItemClasses = ImportItems.ItemClasses,
                FiltredItemClasses = ImportItems.ItemClasses,
            };
        }

        private void UpdateImportItem(object parameter)
        {
            if (ImportItems.SelectedImportItem == null)
            {
                return;
            }

            // No reload callback is passed here, so an update does not refresh the list from this
            // class.
            ImportTask = new UpdateImportItemViewModel(SD.ImportsApiClient)
            {
                UpdateImportItem = ImportItems.ToUpdateImportItem(ImportItems.SelectedImportItem),
            };
        }

        /// <summary>Takes the chosen supplier's sale into the approval, at the step of its warehouse delivery.</summary>
        private void ApprovePurchase(object parameter)
        {
            if (Purchases.SelectedPurchase == null)
            {
                return;
            }

            // The selected sale replaces any purchase the incoming page held before its step
            // changes. A sale with no warehouse delivery still passes, with a null invoice number.
            IncomingPurchases.NewPurchase = Purchases.ToNewPurchase(Purchases.SelectedPurchase);
            IncomingPurchases.SelectStepCommand.Execute(IncomingPurchasesProcessSteps.WarehousePurchaseInfo);
        }
    }
}
