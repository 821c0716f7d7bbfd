/*
 * View model for a stepped form that edits one stock save record held in a
 * SaveStockItemsRWWrapper, lets the user add and remove item lines, accept or roll back edits, and
 * send the record through IStockApiClient. When the wrapper reports a change to IsChanged or
 * IsValid, the view model recomputes totals and re-queries the Reset, Save and Send commands.
 * Changing CurrentStep switches which of five panels is visible and revalidates the wrapper.
 * Sending runs on a background task and pushes status and message updates back through the
 * dispatcher captured when the instance is created. SaveStockItems must be assigned before a step
 * change or any command other than AddItem's can-execute, since those dereference it.
 */
using LordeRio.Command;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.JSON.Stock.SaveStockItems;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Infrastructure.Services.ApiClients.StockApiClient;
using LordeRio.Models.Dto;
using LordeRio.Models.Dto.SaveStockItems;
using LordeRio.Models.Wrapper.SaveStockItems;
using LordeRio.Models.WrapModel.SaveStockItems;
using LordeRio.Utils.StaticExtensions.Base.Enums;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using System.Windows;

namespace LordeRio.ViewModels
{
	public class SaveStockItemsRWViewModel : BaseViewModel
	{
		#region Constructors


		/// <summary>
		/// AddItem is always executable and SelectStep has no can-execute check; the other commands
		/// are re-queried from the setters and change handlers below.
		/// </summary>
		public SaveStockItemsRWViewModel(IStockApiClient stockApiClient)
		{
			_stockApiClient = stockApiClient;

			SelectStepCommand = new DelegateCommand(SelectStep);
			ResetCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
			SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
			AddItemCommand = new DelegateCommand(OnAddItemExecute, OnAddItemCanExecute);
			RemoveItemCommand = new DelegateCommand(OnRemoveItemExecute, OnRemoveItemCanExecute);
			SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
			HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
		}


		#endregion // Constructors


		#region Commands


		public System.Windows.Input.ICommand SelectStepCommand { get; private set; }
		public System.Windows.Input.ICommand ResetCommand { get; private set; }
		public System.Windows.Input.ICommand SaveCommand { get; private set; }

		public System.Windows.Input.ICommand AddItemCommand { get; private set; }
		public System.Windows.Input.ICommand RemoveItemCommand { get; private set; }
		public System.Windows.Input.ICommand SendCommand { get; private set; }

		public System.Windows.Input.ICommand HideDetailsPanelCommand { get; private set; }


		#endregion // Commands


		#region Service


		private readonly IStockApiClient _stockApiClient;


		#endregion // Service


		#region Properties


		private SaveStockItemsRWWrapper _saveStockItems;
		public SaveStockItemsRWWrapper SaveStockItems
		{
			get { return _saveStockItems; }
			set
			{
				// Unsubscribing from the old wrapper before replacing it stops a discarded wrapper
				// from still triggering total recalculation and command re-queries on this view
				// model.
				if (_saveStockItems != null) _saveStockItems.PropertyChanged -= _saveStockItems_PropertyChanged;
				SetProperty(ref _saveStockItems, value);
				if (_saveStockItems != null) _saveStockItems.PropertyChanged += _saveStockItems_PropertyChanged;
			}
		}
		private void _saveStockItems_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			// A null or empty property name means all properties changed, so it is handled like
			// IsChanged or IsValid; other property changes are ignored here.
			if (String.IsNullOrEmpty(e.PropertyName) || e.PropertyName == "IsChanged" || e.PropertyName == "IsValid")
			{
				RecalcTotalValues();
				InvalidateComands();
			}
		}
		private void RecalcTotalValues()
		{
			SaveStockItems.RecalcTotalValues();
		}
		/// <summary>
		/// Only the three commands that depend on the wrapper are re-queried here; RemoveItem is
		/// re-queried from SelectedItem and HideDetailsPanel from SendStatus.
		/// </summary>
		private void InvalidateComands()
		{
			((DelegateCommand)ResetCommand).RaiseCanExecuteChanged();
			((DelegateCommand)SaveCommand).RaiseCanExecuteChanged();
			((DelegateCommand)SendCommand).RaiseCanExecuteChanged();
		}


		public Visibility DetailsPanelVisibility
		{
			get => detailsPanelVisibility;
			set
			{
				detailsPanelVisibility = value;
				OnPropertyChanged(nameof(DetailsPanelVisibility));
			}
		}
		/// <summary>
		/// Setting the status back to None also disables this command again through the SendStatus
		/// setter.
		/// </summary>
		private void OnHideDetailsPanelExecute(object obj)
		{
			DetailsPanelVisibility = Visibility.Collapsed;
			SendStatus = LoadDataStatus.None;
		}
		private bool OnHideDetailsPanelCanExecute(object obj)
		{
			return
				SendStatus == LoadDataStatus.Error ||
				SendStatus == LoadDataStatus.Success;
		}
		/// <summary>
		/// This setter does not raise the three loader and icon visibility properties; SendMessage
		/// does, so each send step sets the status first and the message second for the icons to
		/// match the new status.
		/// </summary>
		public LoadDataStatus SendStatus
		{
			get => sendStatus;
			set
			{
				sendStatus = value;
				OnPropertyChanged(nameof(SendStatus));
				((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
			}
		}
		public string SendMessage
		{
			get => sendMessage;
			set
			{
				sendMessage = value;
				OnPropertyChanged(nameof(SendMessage));
				OnPropertyChanged(nameof(SendLoaderVisibility));
				OnPropertyChanged(nameof(SendSuccesLoadIconVisibility));
				OnPropertyChanged(nameof(SendErrorLoadIconVisibility));
			}
		}
		public Visibility SendLoaderVisibility
		{
			get
			{
				if (SendStatus != LoadDataStatus.Loading) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility SendSuccesLoadIconVisibility
		{
			get
			{
				if (SendStatus != LoadDataStatus.Success) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility SendErrorLoadIconVisibility
		{
			get
			{
				if (SendStatus != LoadDataStatus.Error) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		/// <summary>
		/// The Loading check and assignment happen on the calling thread before Task.Run, so a
		/// second click during a send returns at once instead of starting a parallel request.
		/// </summary>
		private async void OnSendExecute(object obj)
		{
			if (SendStatus == LoadDataStatus.Loading) return;
			SendStatus = LoadDataStatus.Loading;

			await Task.Run(async () =>
			{
				dispatcher.Invoke(() =>
				{
					DetailsPanelVisibility = Visibility.Visible;
					SendStatus = LoadDataStatus.Loading;
					SendMessage = "Sending..";
				});

				try
				{
					// The request is built on the background thread from the wrapper's current
					// values. A null OccurredDate makes .Value throw, which ends in the catch
					// below. Dates are sent as eight digits, year then month then day. An item
					// without an expiry date sends an empty string.
					var response = await _stockApiClient.SaveStockItemsAsync(
					   new SaveStockRequest
					   {
						   Tin = SaveStockItems.Tin,
						   BranchId = SaveStockItems.BranchId,
						   StoredAndReleasedNumber = SaveStockItems.StoredAndReleasedNumber,
						   OriginalStoredAndReleasedNumber = SaveStockItems.OriginalStoredAndReleasedNumber,
						   RegistrationTypeCode = SaveStockItems.RegistrationType.Code,
						   CustomerTin = SaveStockItems.CustomerTin,
						   CustomerName = SaveStockItems.CustomerName,
						   CustomerBranchOfficeId = SaveStockItems.CustomerBranchOfficeId,
						   StoredAndReleasedTypeCode = SaveStockItems.StoredAndReleasedType.Code,

						   OccurredDate = SaveStockItems.OccurredDate.Value.ToString("yyyyMMdd"),
						   TotalItemCount = SaveStockItems.TotalItemCount,
						   TotalTaxableAmount = SaveStockItems.TotalTaxableAmount,
						   TotalTaxAmount = SaveStockItems.TotalTaxAmount,
						   TotalAmount = SaveStockItems.TotalAmount,

						   Remark = SaveStockItems.Remark,

						   RegistrantId = SaveStockItems.RegistrantId,
						   RegistrantName = SaveStockItems.RegistrantName,
						   ModifierId = SaveStockItems.ModifierId,
						   ModifierName = SaveStockItems.ModifierName,
						   ItemList = SaveStockItems.ItemList.Select(i => new SaveStockItemInformation
						   {
							   ItemSequence = i.ItemSequence,
							   ItemCode = i.ItemCode,
							   ItemClassificationCode = i.ItemClassificationCode,
							   ItemName = i.ItemName,
							   Barcode = i.Barcode,
							   PackagingUnitCode = i.PackagingUnit.Code,
							   PackageQuantity = i.PackageQuantity,
							   QuantityUnitCode = i.QuantityUnit.Code,
							   UnitQuantity = i.UnitQuantity,
							   ItemExpiredDate = i.ItemExpiredDate.HasValue ? i.ItemExpiredDate.Value.ToString("yyyyMMdd") : "",
							   UnitPrice = i.UnitPrice,
							   SupplyAmount = i.SupplyAmount,
							   DiscountAmount = i.DiscountAmount,
							   TaxableAmount = i.TaxableAmount,
							   TaxAmount = i.TaxAmount,
							   TaxationTypeCode = i.TaxationType.Code,
							   TotalAmount = i.TotalAmount,
						   }).ToList()
					   });

					// Any result code other than the success constant counts as a failure, and the
					// server's ResultMessage is shown to the user.
					if (response.ResultCode != SuccessResponseResultCode)
					{
						dispatcher.Invoke(() =>
						{
							SendStatus = LoadDataStatus.Error;
							SendMessage = $"Error: {response.ResultMessage}";
						});
						return;
					}

					dispatcher.Invoke(() =>
					{
						SendStatus = LoadDataStatus.Success;
						SendMessage = "Success";
					});
					return;
				}
				catch (Exception ex)
				{
					dispatcher.Invoke(() =>
					{
						SendStatus = LoadDataStatus.Error;
						SendMessage = $"Error: {ex.Message}";
					});
					return;
				}
			});
		}
		/// <summary>
		/// Sending is allowed only while the wrapper reports itself valid. The Save command does
		/// not have to run first.
		/// </summary>
		private bool OnSendCanExecute(object obj)
		{
			return
				SaveStockItems != null &&
				SaveStockItems.IsValid;
		}


		/// <summary>
		/// Raising all five panel visibility properties on each change hides the old panel and
		/// shows the new one. Validate runs after every step change.
		/// </summary>
		public SaveStockItemsSteps CurrentStep
		{
			get => currentStep;
			set
			{
				currentStep = value;
				OnPropertyChanged(nameof(CurrentStep));
				OnPropertyChanged(nameof(SellerInfoPanelVisibilty));
				OnPropertyChanged(nameof(CustomerInfoPanelVisibilty));
				OnPropertyChanged(nameof(TransactionInfoPanelVisibilty));
				OnPropertyChanged(nameof(ItemsInfoPanelVisibilty));
				OnPropertyChanged(nameof(SummaryInfoPanelVisibilty));
				SaveStockItems.Validate();
			}
		}
		public Visibility SellerInfoPanelVisibilty
		{
			get
			{
				if (CurrentStep != SaveStockItemsSteps.SellerInfo) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility CustomerInfoPanelVisibilty
		{
			get
			{
				if (CurrentStep != SaveStockItemsSteps.CustomerInfo) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility TransactionInfoPanelVisibilty
		{
			get
			{
				if (CurrentStep != SaveStockItemsSteps.TransactionInfo) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility ItemsInfoPanelVisibilty
		{
			get
			{
				if (CurrentStep != SaveStockItemsSteps.ItemsInfo) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public Visibility SummaryInfoPanelVisibilty
		{
			get
			{
				if (CurrentStep != SaveStockItemsSteps.SummaryInfo) return Visibility.Collapsed;
				return Visibility.Visible;
			}
		}
		public string CurrentStepTitle
		{
			get => currentStepTitle;
			set
			{
				currentStepTitle = value;
				OnPropertyChanged(nameof(CurrentStepTitle));
			}
		}
		/// <summary>
		/// Parameters that are not a SaveStockItemsSteps value are ignored.
		/// </summary>
		private void SelectStep(object commandParameter)
		{
			if (commandParameter is SaveStockItemsSteps step)
			{
				CurrentStep = step;
				// The title comes from the enum name, so ItemsInfo becomes "Items Info"; this
				// matches the initial "Seller Info" title.
				CurrentStepTitle = step.ToString().Replace("Info", " Info");
			}
		}


		public SaveStockItemInfoRWWrapper SelectedItem
		{
			get => selectedItem;
			set
			{
				selectedItem = value;
				OnPropertyChanged(nameof(SelectedItem));
				OnPropertyChanged(nameof(ItemDetailsVisibility));
				((DelegateCommand)RemoveItemCommand).RaiseCanExecuteChanged();
			}
		}
		/// <summary>
		/// Hidden rather than Collapsed keeps the details area's layout space when nothing is
		/// selected.
		/// </summary>
		public Visibility ItemDetailsVisibility
		{
			get
			{
				if (SelectedItem == null) return Visibility.Hidden;
				return Visibility.Visible;
			}
		}
		public IEnumerable PackagingUnits
		{
			get => packagingUnits;
			set => SetProperty(ref packagingUnits, value);
		}
		public IEnumerable QuantityUnits
		{
			get => quantityUnits;
			set => SetProperty(ref quantityUnits, value);
		}
		public IEnumerable TaxationTypes
		{
			get => taxationTypes;
			set => SetProperty(ref taxationTypes, value);
		}
		public IEnumerable RegistrationTypes
		{
			get => registrationTypes;
			set => SetProperty(ref registrationTypes, value);
		}
		public IEnumerable StockInOutTypes
		{
			get => stockInOutTypes;
			set => SetProperty(ref stockInOutTypes, value);
		}


		#endregion // Properties


		#region Commands implementation


		/// <summary>
		/// The wrapper's own RejectChanges decides what is rolled back; the resulting IsChanged
		/// event then re-queries Reset and Save.
		/// </summary>
		private void OnResetExecute(object obj)
		{
			SaveStockItems.RejectChanges();
		}
		private bool OnResetCanExecute(object obj)
		{
			return
				SaveStockItems != null &&
				SaveStockItems.IsChanged;
		}


		/// <summary>
		/// Saving only accepts the edits on the wrapper and makes no API call; sending is done only
		/// by SendCommand.
		/// </summary>
		private void OnSaveExecute(object obj)
		{
			SaveStockItems.AcceptChanges();
		}
		private bool OnSaveCanExecute(object obj)
		{
			return
				SaveStockItems != null &&
				SaveStockItems.IsChanged;
		}


		private void OnAddItemExecute(object obj)
		{
			// Sequence numbers are 1-based and follow list order, so with three items the new one
			// gets 4. It is then selected so its details panel opens.
			SaveStockItems.ItemList.Add(new SaveStockItemInfoRWWrapper(new SaveStockItemInfoRWWrapModel(new SaveStockItemInformationDto { ItemSequence = (uint)SaveStockItems.ItemList.Count + 1 })));
			SelectedItem = SaveStockItems.ItemList.Last();
		}
		private bool OnAddItemCanExecute(object obj)
		{
			return true;
		}


		private void OnRemoveItemExecute(object obj)
		{
			// After removal the remaining items are renumbered from 1 to keep the sequence
			// gapless; removing the second of items 1, 2, 3 leaves 1, 2.
			SaveStockItems.ItemList.Remove(SelectedItem);
			for (int i = 0; i < SaveStockItems.ItemList.Count; i++)
			{
				SaveStockItems.ItemList[i].ItemSequence = (uint)i + 1;
			}
		}
		private bool OnRemoveItemCanExecute(object obj)
		{
			return SelectedItem != null;
		}


		#endregion // Commands implementation


		private LoadDataStatus sendStatus;
		private string sendMessage = string.Empty;
		private Visibility detailsPanelVisibility = Visibility.Hidden;
		/// <summary>
		/// Captured on the thread that constructs the view model, so construction must happen on
		/// the UI thread for the background send to update bound properties correctly.
		/// </summary>
		private System.Windows.Threading.Dispatcher dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;
		private SaveStockItemsSteps currentStep;
		public string currentStepTitle = "Seller Info";
		private SaveStockItemInfoRWWrapper selectedItem;

		/// <summary>
		/// These are deferred LINQ queries with no ToList, so every enumeration by a bound control
		/// calls Create again. Packaging units are built from dictionary keys, while quantity units
		/// use each value's Code.
		/// </summary>
		IEnumerable packagingUnits = PackagingUnitCodes.Codes.Select(kv => PackagingUnitCodeValueObject.Create(kv.Key));
		IEnumerable quantityUnits = UnitOfQuantityCodes.Codes.Select(kv => UnitOfQuantityCodeValueObject.Create(kv.Value.Code));
		IEnumerable taxationTypes = Enum.GetValues(typeof(TaxTypeRW)).Cast<TaxTypeRW>().Select(rt => TaxTypeRWValueObject.Create(rt));
		IEnumerable registrationTypes = Enum.GetValues(typeof(RegistrationType)).Cast<RegistrationType>().Select(rt => RegistrationTypeValueObject.Create(rt));
		IEnumerable stockInOutTypes = Enum.GetValues(typeof(StockInOutType)).Cast<StockInOutType>().Select(st => StockInOutTypeValueObject.Create(st));


		/// <summary>
		/// Compared with the ResultCode of each send response to tell success from failure.
		/// </summary>
		private const string SuccessResponseResultCode = "000";
	}
}
