/*
 * Drives a form that creates one branch insurance entry and exposes Reset, Save, Send and
 * HideDetailsPanel commands for binding. It holds a SaveBranchInsuranceWrapper and posts it to
 * IBranchesApiClient.SaveBrancheInsurancesAsync. Wrapper changes named IsChanged or IsValid
 * re-query Reset, Save and Send. A send moves SendNewBranchInsuranceStatus from Loading to Success
 * or Error, which drives the loader and result icons. HideDetailsPanel clears the panel and sets
 * the status back to None.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheInsurances;
using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Models.Wrapper.SaveBranchInsurance;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// NewBranchInsurance must be assigned after construction. While it is null, Reset, Save and
    /// Send cannot execute.
    /// </summary>
    public class NewBranchInsuranceViewModel : BaseViewModel
    {
        private readonly IBranchesApiClient _branchesApiClient;

        public NewBranchInsuranceViewModel(IBranchesApiClient branchesApiClient)
        {
            _branchesApiClient = branchesApiClient;

            // These commands are never reassigned, so the later casts to DelegateCommand depend on
            // these exact instances.
            SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
            ResetCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
            SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
        }

        private SaveBranchInsuranceWrapper _newBranchInsurance;

        public SaveBranchInsuranceWrapper NewBranchInsurance
        {
            get { return _newBranchInsurance; }
            set
            {
                // The handler is unhooked from the old wrapper before the field changes and hooked
                // to the new one after. As a result, only the current wrapper re-queries the
                // commands, and a null value hooks nothing.
                if (_newBranchInsurance != null)
                {
                    _newBranchInsurance.PropertyChanged -= NewBranchInsurance_PropertyChanged;
                }
                SetProperty(ref _newBranchInsurance, value);
                if (_newBranchInsurance != null)
                {
                    _newBranchInsurance.PropertyChanged += NewBranchInsurance_PropertyChanged;
                }
            }
        }

        private void NewBranchInsurance_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A null or empty name signals that all properties changed, so it re-queries the
            // commands just as IsChanged or IsValid do. Other names are ignored.
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == "IsChanged" || e.PropertyName == "IsValid")
            {
                InvalidateComands();
            }
        }

        /// <summary>
        /// Only the wrapper-dependent commands are re-queried here; HideDetailsPanelCommand is
        /// re-queried from the status setter instead.
        /// </summary>
        private void InvalidateComands()
        {
            ((DelegateCommand)ResetCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SaveCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)SendCommand).RaiseCanExecuteChanged();
        }

        public ICommand ResetCommand { get; private set; }

        public ICommand SaveCommand { get; private set; }

        public ICommand SendCommand { get; private set; }

        public ICommand HideDetailsPanelCommand { get; private set; }

        /// <summary>
        /// Hidden at first so the panel keeps its space; dismissing uses Collapsed.
        /// </summary>
        private Visibility detailsPanelVisibility = Visibility.Hidden;

        public Visibility DetailsPanelVisibility
        {
            get { return detailsPanelVisibility; }
            set
            {
                detailsPanelVisibility = value;
                OnPropertyChanged();
            }
        }

        private void OnResetExecute(object obj)
        {
            // Depends on CanExecute having already ensured the wrapper is not null.
            NewBranchInsurance.RejectChanges();
        }

        private bool OnResetCanExecute(object obj)
        {
            return NewBranchInsurance != null && NewBranchInsurance.IsChanged;
        }
        private void OnSaveExecute(object obj)
        {
            // This only commits the wrapper's tracked changes locally and makes no API call.
            NewBranchInsurance.AcceptChanges();
        }

        private bool OnSaveCanExecute(object obj)
        {
            return NewBranchInsurance != null && NewBranchInsurance.IsChanged;
        }

        private void OnHideDetailsPanelExecute(object obj)
        {
            // Returning the status to None disables this command again, since it is enabled only
            // for Error or Success.
            DetailsPanelVisibility = Visibility.Collapsed;
            SendNewBranchInsuranceStatus = LoadDataStatus.None;
        }

        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            return SendNewBranchInsuranceStatus == LoadDataStatus.Error || SendNewBranchInsuranceStatus == LoadDataStatus.Success;
        }

        

        /// <summary>
        /// The dispatcher of the constructing thread. Invoke on it runs the status and message
        /// updates from the send task back on that thread.
        /// </summary>
        Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        private LoadDataStatus sendNewBranchInsuranceStatus;

        /// <summary>
        /// Each assignment re-queries HideDetailsPanelCommand. The visibility properties are
        /// notified only by the message setter, so updates assign the status before the message.
        /// </summary>
        public LoadDataStatus SendNewBranchInsuranceStatus
        {
            get { return sendNewBranchInsuranceStatus; }
            set
            {
                sendNewBranchInsuranceStatus = value;
                OnPropertyChanged();
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }

        private string sendNewBranchInsuranceMessage = string.Empty;

        public string SendNewBranchInsuranceMessage
        {
            get { return sendNewBranchInsuranceMessage; }
            set
            {
                sendNewBranchInsuranceMessage = value;
                OnPropertyChanged();
                OnPropertyChanged("SendNewBranchInsuranceLoaderVisibility");
                OnPropertyChanged("SendNewBranchInsuranceSuccesLoadIconVisibility");
                OnPropertyChanged("SendNewBranchInsuranceErrorLoadIconVisibility");
            }
        }

        public Visibility SendNewBranchInsuranceLoaderVisibility
        {
            get
            {
                // Visible only while Loading; any other status collapses the loader.
                return SendNewBranchInsuranceStatus == LoadDataStatus.Loading ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchInsuranceSuccesLoadIconVisibility
        {
            get
            {
                return SendNewBranchInsuranceStatus == LoadDataStatus.Success ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchInsuranceErrorLoadIconVisibility
        {
            get
            {
                return SendNewBranchInsuranceStatus == LoadDataStatus.Error ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// The guard runs before the first await, so a send already in Loading returns at once.
        /// Otherwise the API is called on a pool thread, and the result comes back through the
        /// dispatcher. The request uses whatever the wrapper holds at that moment, saved or not.
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            if (SendNewBranchInsuranceStatus == LoadDataStatus.Loading)
            {
                return;
            }

            SendNewBranchInsuranceStatus = LoadDataStatus.Loading;

            await Task.Run(async () =>
            {
                // Loading is already set on the UI thread above, so a quick second click stops
                // at the guard; this also shows the panel and message.
                dispatcher.Invoke(() =>
                {
                    DetailsPanelVisibility = Visibility.Visible;
                    SendNewBranchInsuranceStatus = LoadDataStatus.Loading;
                    SendNewBranchInsuranceMessage = "Sending..";
                });

                try
                {
                    // PremiumRate is passed through unchanged and UsedYesNo becomes "Y" or "N".
                    // ModifierId and RegistrantId map to ModifierID and RegistrantID.
                    var response = await _branchesApiClient.SaveBrancheInsurancesAsync(new SaveBranchInsuranceRequest
                    {
                        Tin = NewBranchInsurance.Tin,
                        BranchId = NewBranchInsurance.BranchId,
                        InsuranceName = NewBranchInsurance.InsuranceName,
                        InsuranceCode = NewBranchInsurance.InsuranceCode,
                        PremiumRate = NewBranchInsurance.PremiumRate,
                        ModifierID = NewBranchInsurance.ModifierId,
                        ModifierName = NewBranchInsurance.ModifierName,
                        RegistrantID = NewBranchInsurance.RegistrantId,
                        RegistrantName = NewBranchInsurance.RegistrantName,
                        UsedYesNo = NewBranchInsurance.UsedYesNo ? "Y":"N",
                    });

                    // A ResultCode other than "000" is treated as failure; for example, a result
                    // of "002" with message X ends as Error showing "Error: X".
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            SendNewBranchInsuranceStatus = LoadDataStatus.Error;
                            SendNewBranchInsuranceMessage = $"Error: {response.ResultMessage}";
                        });
                        // Leaving here prevents the Success block below from overwriting the Error
                        // status.
                        return;
                    }

                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchInsuranceStatus = LoadDataStatus.Success;
                        SendNewBranchInsuranceMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Any exception inside the try becomes an Error status showing the exception's
                    // message, so the awaited task completes without faulting.
                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchInsuranceStatus = LoadDataStatus.Error;
                        SendNewBranchInsuranceMessage = $"Error: {e.Message}";
                    });
                }
            });
        }

        private bool OnSendCanExecute(object obj)
        {
            // Send depends only on IsValid, so an unchanged but valid entry can be sent, and sent
            // again after a result.
            return NewBranchInsurance != null && NewBranchInsurance.IsValid;
        }
    }
}
