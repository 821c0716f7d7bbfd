using LordeRio.Command;
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient;
using LordeRio.Infrastructure.Models.JSON.Imports.UpdateImportItems;
using LordeRio.Models.Wrapper.UpdateImportItem;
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
    /// Drives the update-import-item screen. Edits go through the UpdateImportItem wrapper, and
    /// sending runs off the UI thread while status, message and panel visibility are pushed back
    /// through the captured dispatcher.
    /// </summary>
    public class UpdateImportItemViewModel : BaseViewModel
    {
        #region Private Fields
        private readonly IImportsApiClient _importsApiClient;
        private UpdateImportItemWrapper _updateImportItem;
        private LoadDataStatus updateImportItemStatus;
        /// <summary>
        /// Captures the dispatcher of the thread that constructs this object, so the view model
        /// must be created on the UI thread. Otherwise the Invoke calls in OnSendExecute would run
        /// on a different thread from the one bound to the view.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
        /// <summary>
        /// Starts Hidden, which keeps its layout space; closing the panel later uses Collapsed,
        /// which frees it.
        /// </summary>
        private Visibility detailsPanelVisibility = Visibility.Hidden;
        /// <summary>
        /// Select is lazy, so every enumeration of this sequence calls
        /// ImportItemStatusValueObject.Create again for each enum value. The values come in order
        /// of their underlying numbers.
        /// </summary>
        private IEnumerable importItemStatuses = Enum.GetValues(typeof(ImportItemStatus))
                                .Cast<ImportItemStatus>()
                                .Select(iis => ImportItemStatusValueObject.Create(iis));
        #endregion

        #region Properties
        /// <summary>
        /// Обертка для отправки данных
        /// </summary>
        public UpdateImportItemWrapper UpdateImportItem
        {
            get => _updateImportItem;
            set
            {
                // Detach from the old wrapper before replacing it, so a discarded wrapper no
                // longer re-evaluates this screen's commands and no longer holds a reference to
                // this view model.
                if (_updateImportItem != null)
                {
                    _updateImportItem.PropertyChanged -= UpdateImportItem_PropertyChanged;
                }
                SetProperty(ref _updateImportItem, value);
                if (_updateImportItem != null)
                {
                    _updateImportItem.PropertyChanged += UpdateImportItem_PropertyChanged;
                }
                InvalidateComands();
            }
        }
        /// <summary>
        /// Список статусов импорта (IEnumerable)
        /// </summary>
        public IEnumerable ImportItemStatuses
        {
            get => importItemStatuses;
            set => SetProperty(ref importItemStatuses, value);
        }
        /// <summary>
        /// Метод, отслеживающий, изменены ли данные в обертке UpdateImportItem
        /// </summary>
        private void UpdateImportItem_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A null or empty name means all properties changed. IsChanged and IsValid are the
            // only wrapper properties the CanExecute checks read.
            if (string.IsNullOrEmpty(e.PropertyName)
                || e.PropertyName == "IsChanged"
                || e.PropertyName == "IsValid")
            {
                InvalidateComands();
            }
        }
        /// <summary>
        /// Метод для синхронизации привязки команд к определенным методам
        /// </summary>
        private void InvalidateComands()
        {
            ((DelegateCommand)ResetCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SaveCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SendCommand).RaiseCanExecuteChanged();
        }
        /// <summary>
        /// Команда: сбросить внесенные данные в обертке UpdateImportItem
        /// </summary>
        public ICommand ResetCommand { get; private set; }
        /// <summary>
        /// Команда: сохранить внесенные данные в обертке UpdateImportItem
        /// </summary>
        public ICommand SaveCommand { get; private set; }
        /// <summary>
        /// Команда: отправить данные по API в обертке UpdateImportItem
        /// </summary>
        public ICommand SendCommand { get; private set; }
        /// <summary>
        /// Команда: скрыть информационный блок о процессе отправки данных
        /// </summary>
        public ICommand HideDetailsPanelCommand { get; private set; }
        /// <summary>
        /// Свойство: отобразить информационный блок о процессе отправки данных
        /// </summary>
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
        /// Метод OnResetExecute: сбросить внесенные данные в обертке UpdateImportItem
        /// </summary>
        private void OnResetExecute(object obj)
        {
            UpdateImportItem.RejectChanges();
        }
        /// <summary>
        /// Метод OnResetCanExecute: возможность выполнения OnResetExecute
        /// </summary>
        private bool OnResetCanExecute(object obj)
        {
            // Reset and Save are offered only while the wrapper holds uncommitted edits.
            return UpdateImportItem != null
                && UpdateImportItem.IsChanged;
        }
        /// <summary>
        /// Метод OnSaveExecute: сохранить внесенные данные в обертке UpdateImportItem
        /// </summary>
        private void OnSaveExecute(object obj)
        {
            UpdateImportItem.AcceptChanges();
        }
        /// <summary>
        /// Метод OnSaveCanExecute: возможность выполнения OnSaveExecute
        /// </summary>
        private bool OnSaveCanExecute(object obj)
        {
            return UpdateImportItem != null
                && UpdateImportItem.IsChanged;
        }
        /// <summary>
        /// Метод OnHideDetailsPanelExecute: скрыть информационный блок о процессе отправки данных
        /// </summary>
        private void OnHideDetailsPanelExecute(object obj)
        {
            DetailsPanelVisibility = Visibility.Collapsed;
            // Resetting to None disables this command again until the next send ends in Error or
            // Success.
            UpdateImportItemStatus = LoadDataStatus.None;
        }
        /// <summary>
        /// Метод OnHideDetailsPanelCanExecute: возможность выполнения OnHideDetailsPanelExecute
        /// </summary>
        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            // The panel can be closed only after a send has finished, never while Loading.
            return UpdateImportItemStatus == LoadDataStatus.Error 
                || UpdateImportItemStatus == LoadDataStatus.Success;
        }
        /// <summary>
        /// Статус процесса отправки данных
        /// </summary>
        public LoadDataStatus UpdateImportItemStatus
        {
            get => updateImportItemStatus;
            set
            {
                updateImportItemStatus = value;
                OnPropertyChanged(nameof(UpdateImportItemStatus));
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }
        private string updateImportItemMessage = string.Empty;
        /// <summary>
        /// Текстовое сообщение информационного блока процесса отправки данных
        /// </summary>
        public string UpdateImportItemMessage
        {
            get => updateImportItemMessage;
            set
            {
                // The three visibility properties depend on UpdateImportItemStatus but are only
                // announced here. Status must therefore be assigned before the message, as every
                // dispatcher block in OnSendExecute does.
                updateImportItemMessage = value;
                OnPropertyChanged(nameof(UpdateImportItemMessage));
                OnPropertyChanged(nameof(UpdateImportItemLoaderVisibility));
                OnPropertyChanged(nameof(UpdateImportItemSuccesLoadIconVisibility));
                OnPropertyChanged(nameof(UpdateImportItemErrorLoadIconVisibility));
            }
        }
        /// <summary>
        /// Отображение спинера в информационном блоке отправки данных
        /// </summary>
        public Visibility UpdateImportItemLoaderVisibility
        {
            get
            {
                return UpdateImportItemStatus == LoadDataStatus.Loading
                    ? Visibility.Visible
                    : Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Свойство, которое управляет видимостью иконки успеха в информационном блоке отправки данных
        /// </summary>
        public Visibility UpdateImportItemSuccesLoadIconVisibility
        {
            get
            {
                return UpdateImportItemStatus == LoadDataStatus.Success
                    ? Visibility.Visible
                    : Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Свойство, которое управляет видимостью иконки ошибки в информационном блоке отправки данных
        /// </summary>
        public Visibility UpdateImportItemErrorLoadIconVisibility
        {
            get
            {
                return UpdateImportItemStatus == LoadDataStatus.Error
                    ? Visibility.Visible
                    : Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Метод OnSendExecute: отправить данные по API в зависимости от значений в обертке UpdateImportItem
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            // SendCommand's CanExecute ignores the status, so this guard is what turns away a
            // second send while one is still Loading.
            if (UpdateImportItemStatus == LoadDataStatus.Loading)
            {
                return;
            }
            UpdateImportItemStatus = LoadDataStatus.Loading;
            await Task.Run(async () =>
            {
                // Invoke blocks this worker until the bound properties are updated on the UI
                // thread, so the panel shows Loading before the request starts.
                dispatcher.Invoke(() =>
                {
                    DetailsPanelVisibility = Visibility.Visible;
                    UpdateImportItemStatus = LoadDataStatus.Loading;
                    UpdateImportItemMessage = "Sending..";
                });

                try
                {
                    UpdateImportItemResponse response = await _importsApiClient.UpdateImportItemsAsync(new UpdateImportItemRequest
                    {
                        Tin = UpdateImportItem.Tin,
                        BranchId = UpdateImportItem.BranchId,
                        TaskCode = UpdateImportItem.TaskCode,
                        DeclarationDate = UpdateImportItem.DeclarationDate.HasValue
                                                                ? UpdateImportItem.DeclarationDate.Value.ToString("yyyyMMdd")
                                                                : "",
                        HSCode = UpdateImportItem.HSCode,
                        ImportItemStatusCode = UpdateImportItem.ImportItemStatus.Code,
                        Remark = UpdateImportItem.Remark,
                        ModifierId = UpdateImportItem.ModifierId,
                        ModifierName = UpdateImportItem.ModifierName,
                        ItemClassificationCode = UpdateImportItem.ItemClassificationCode,
                        ItemCode = UpdateImportItem.ItemCode,
                        ItemSequence = UpdateImportItem.ItemSequence
                    });

                    // Only "000" counts as success; any other code, including null, shows the
                    // service's ResultMessage. A null response throws here and is reported by the
                    // catch below.
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            UpdateImportItemStatus = LoadDataStatus.Error;
                            UpdateImportItemMessage = "Error: " + response.ResultMessage;
                        });
                        return;
                    }

                    dispatcher.Invoke(() =>
                    {
                        UpdateImportItemStatus = LoadDataStatus.Success;
                        UpdateImportItemMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Catching everything keeps the awaited task from faulting. In an async void
                    // handler that fault would be rethrown on the UI thread and could end the
                    // application.
                    dispatcher.Invoke(() =>
                    {
                        UpdateImportItemStatus = LoadDataStatus.Error;
                        UpdateImportItemMessage = "Error: " + e.Message;
                    });
                }
            });
        }
        /// <summary>
        /// Метод OnSendCanExecute: возможность выполнения OnSendExecute
        /// </summary>
        private bool OnSendCanExecute(object obj)
        {
            // Sending needs only valid data, not unsaved edits, so an unchanged item can be sent
            // again.
            return UpdateImportItem != null && UpdateImportItem.IsValid;
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Конструктор UpdateImportItemViewModel: сохраняет необходимые зависимости, инициализирует команды и обработчики событий
        /// </summary>
        /// <param name="importsApiClient">Клиент для работы с API импортов.</param>
        public UpdateImportItemViewModel(IImportsApiClient importsApiClient)
        {
            _importsApiClient = importsApiClient;

            // Commands must exist before any status or wrapper change, because InvalidateComands
            // and the status setter cast them to DelegateCommand.
            SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
            ResetCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
            SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
        }
        #endregion
    }
}
