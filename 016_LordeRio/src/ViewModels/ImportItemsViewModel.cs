/*
 * Lists the items customs declared for this taxpayer and branch, with the lookups that approving
 * one needs. The constructor reads the warehouse database's undeleted companies, the data
 * service's users and the nomenclature objects synchronously. LoadAsync, run by LoadCommand, asks
 * the controller first for item classes and then for imported items, and refills ImportItems; a
 * result or a failure ends in Message. The main window hands SelectedImportItem and these lists to
 * an approval, or makes an update form through ToUpdateImportItem.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Dto;
using LordeRio.Infrastructure.Models.JSON.Imports.SelectImportItems;
using LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass;
using LordeRio.Models.Dto.UpdateImportItem;
using LordeRio.Models.Entities;
using LordeRio.Models.WrapModel.UpdateImportItem;
using LordeRio.Models.Wrapper.UpdateImportItem;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// The items that customs declared for the taxpayer, as the controller lists them, with what
    /// approving one takes: the controller's item classes and the warehouse's companies,
    /// operators and locations.
    /// </summary>
    public class ImportItemsViewModel : BaseViewModel
    {
        /// <summary>The lists' start: asked from then on, the controller gives everything it holds.</summary>
        public const string FirstRequestDate = "20000101000000";

        private SelectImportItemsDto selectedImportItem;
        private string message = string.Empty;

        public ImportItemsViewModel()
        {
            // LoadAsync catches its own exceptions, so a failed read reaches the user through
            // Message instead of escaping the command.
            LoadCommand = new DelegateCommand(async o => await LoadAsync());
            // None of these reads is caught, so any failure here throws from the constructor. A
            // DBNull Company becomes a null name through as.
            RegistrationObjects = new ObservableCollection<RegistrationObject>(GlobalData.WHPro.dbApp
                .ExecuteDataset("SELECT ID, Company FROM registration WHERE Deleted = 0").Tables[0].AsEnumerable()
                .Select(r => new RegistrationObject { Id = Convert.ToInt32(r["ID"]), Name = r["Company"] as string }));
            Operators = new ObservableCollection<Operator>(SD.WhDataService.GetAllUsers().Select(u => new Operator { Id = u.ID, Name = u.Name }));
            WhObjects = new ObservableCollection<WhObject>(GlobalData.WHPro.objects.NomenclatureDataSet.Tables[0].AsEnumerable()
                .Select(r => new WhObject { Id = Convert.ToInt32(r["ID"]), Name = r["Name"] as string }));
        }

        public ICommand LoadCommand { get; }

        /// <summary>
        /// One instance, refilled in place on each load, so the bindings to it stay attached.
        /// </summary>
        public ObservableCollection<SelectImportItemsDto> ImportItems { get; } = new ObservableCollection<SelectImportItemsDto>();

        public SelectImportItemsDto SelectedImportItem
        {
            get { return selectedImportItem; }
            set { SetProperty(ref selectedImportItem, value); }
        }

        /// <summary>
        /// Replaced on each load without a change notice; the main window reads it again each time
        /// it opens an approval.
        /// </summary>
        public List<ItemClass> ItemClasses { get; private set; } = new List<ItemClass>();

        public ObservableCollection<RegistrationObject> RegistrationObjects { get; }

        public ObservableCollection<Operator> Operators { get; }

        public ObservableCollection<WhObject> WhObjects { get; }

        public string Message
        {
            get { return message; }
            set { SetProperty(ref message, value); }
        }

        /// <summary>Reads the item classes and the imported items from the controller.</summary>
        public async Task LoadAsync()
        {
            try
            {
                // Classes are read first: if this call throws, ImportItems keeps its previous
                // contents.
                var classes = await SD.ItemClassApiClient.SelectItemsClassAsync(new ItemClassRequest { Tin = SD.TIN, BranchId = SD.BranchID, LastRequestDate = FirstRequestDate });
                ItemClasses = (classes.Data?.ItemClassList ?? new List<ItemClassificationInformation>())
                    .Select(c => new ItemClass { ItemCode = c.ItemClassificationCode, ItemName = c.ItemClassificationName })
                    .ToList();
                var response = await SD.ImportsApiClient.SelectItemsAsync(new ImportItemRequest { Tin = SD.TIN, BranchId = SD.BranchID, LastRequestDate = FirstRequestDate });
                // Cleared only once the item response is in, so the old list stays while the
                // controller answers.
                ImportItems.Clear();
                foreach (var item in response.Data?.ItemList ?? new List<SelectImportItemsDto>())
                {
                    ImportItems.Add(item);
                }
                // Only the item request's result message is shown, not the class request's.
                Message = response.ResultMessage;
            }
            catch (Exception e)
            {
                Message = "Error: " + e.Message;
            }
        }

        /// <summary>The update of an imported item, started with what the controller listed.</summary>
        public UpdateImportItemWrapper ToUpdateImportItem(SelectImportItemsDto item)
        {
            // Only the task code, sequence, HS code and date come from the listed item;
            // classification, item code, status and remark start null. An exact eight-digit
            // yyyyMMdd date is printed again in the current culture's general format with midnight
            // as its time, and any other text or null gives a null date.
            return new UpdateImportItemWrapper(new UpdateImportItem(new UpdateImportItemDto
            {
                Tin = SD.TIN,
                BranchId = SD.BranchID,
                TaskCode = item.TaskCode,
                // The form reads its dates in the user's culture.
                DeclarationDate = DateTime.TryParseExact(item.DeclarationDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime declarationDate)
                    ? declarationDate.ToString(CultureInfo.CurrentCulture)
                    : null,
                ItemSequence = item.ItemSequence,
                HSCode = item.HSCode,
                ModifierId = SD.ModifierID,
                ModifierName = SD.ModifierName,
            }));
        }
    }
}
