/*
 * Drives a form that creates one branch customer and exposes Reset, Save, Send and
 * HideDetailsPanel commands for binding. It holds a SaveBranchCustomerWrapper and posts it to
 * IBranchesApiClient.SaveBrancheCustomersAsync. When the wrapper raises a change for IsChanged or
 * IsValid, the Reset, Save and Send commands re-query, so their buttons enable as the user edits.
 * A send moves SendNewBranchCustomerStatus through Loading to Success or Error, and the loader and
 * icon visibilities are derived from that status. HideDetailsPanel then dismisses the result panel
 * and returns the status to None.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheCustomers;
using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Models.Wrapper.SaveBranchCustomer;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// NewBranchCustomer must be assigned after construction. Until it is, Reset, Save and Send all
    /// report that they cannot execute.
    /// </summary>
    public class NewBranchCustomerViewModel : BaseViewModel
    {
        private readonly IBranchesApiClient _branchesApiClient;

        public NewBranchCustomerViewModel(IBranchesApiClient branchesApiClient)
        {
            _branchesApiClient = branchesApiClient;

            // The commands are created only here and are never replaced, so the casts to
            // DelegateCommand in InvalidateComands and in the status setter depend on this
            // constructor having run.
            SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
            ResetCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
            SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
        }

        private SaveBranchCustomerWrapper _newBranchCustomer;

        public SaveBranchCustomerWrapper NewBranchCustomer
        {
            get { return _newBranchCustomer; }
            set
            {
                // The handler is detached from the outgoing wrapper before the field is replaced
                // and attached to the incoming one afterwards. This way only the current wrapper's
                // changes re-query the commands, and assigning null leaves nothing hooked.
                if (_newBranchCustomer != null)
                {
                    _newBranchCustomer.PropertyChanged -= NewBranchCustomer_PropertyChanged;
                }
                SetProperty(ref _newBranchCustomer, value);
                if (_newBranchCustomer != null)
                {
                    _newBranchCustomer.PropertyChanged += NewBranchCustomer_PropertyChanged;
                }
            }
        }

        private void NewBranchCustomer_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A null or empty property name means every property changed, so it is treated like
            // IsChanged or IsValid. Any other name is ignored here.
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == "IsChanged" || e.PropertyName == "IsValid")
            {
                InvalidateComands();
            }
        }

        /// <summary>
        /// Makes WPF re-run CanExecute for Reset, Save and Send. HideDetailsPanel is left out
        /// because it depends on the send status, not on the wrapper.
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
        /// The panel starts Hidden, which keeps its layout space, while dismissing it sets
        /// Collapsed, which frees that space.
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

        /// <summary>
        /// Relies on CanExecute having required a non-null wrapper.
        /// </summary>
        private void OnResetExecute(object obj)
        {
            NewBranchCustomer.RejectChanges();
        }

        private bool OnResetCanExecute(object obj)
        {
            return NewBranchCustomer != null && NewBranchCustomer.IsChanged;
        }
        /// <summary>
        /// Save only calls AcceptChanges on the wrapper and sends nothing; the API is reached only
        /// through SendCommand.
        /// </summary>
        private void OnSaveExecute(object obj)
        {
            NewBranchCustomer.AcceptChanges();
        }

        private bool OnSaveCanExecute(object obj)
        {
            return NewBranchCustomer != null && NewBranchCustomer.IsChanged;
        }

        /// <summary>
        /// Setting the status to None also disables this command again, because its CanExecute
        /// accepts only Error or Success and the status setter re-queries it.
        /// </summary>
        private void OnHideDetailsPanelExecute(object obj)
        {
            DetailsPanelVisibility = Visibility.Collapsed;
            SendNewBranchCustomerStatus = LoadDataStatus.None;
        }

        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            return SendNewBranchCustomerStatus == LoadDataStatus.Error || SendNewBranchCustomerStatus == LoadDataStatus.Success;
        }

        /// <summary>
        /// Captured from the thread that constructs the view model. The send task passes work to it
        /// with Invoke so that property updates run synchronously on that thread.
        /// </summary>
        Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        private LoadDataStatus sendNewBranchCustomerStatus;

        /// <summary>
        /// The setter re-queries HideDetailsPanelCommand on every assignment but does not notify
        /// the three visibility properties. Those are notified by the message setter, so each
        /// update sets the status first and the message second, as every Invoke in OnSendExecute
        /// does.
        /// </summary>
        public LoadDataStatus SendNewBranchCustomerStatus
        {
            get { return sendNewBranchCustomerStatus; }
            set
            {
                sendNewBranchCustomerStatus = value;
                OnPropertyChanged();
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }

        private string sendNewBranchCustomerMessage = string.Empty;

        public string SendNewBranchCustomerMessage
        {
            get { return sendNewBranchCustomerMessage; }
            set
            {
                sendNewBranchCustomerMessage = value;
                OnPropertyChanged();
                OnPropertyChanged("SendNewBranchCustomerLoaderVisibility");
                OnPropertyChanged("SendNewBranchCustomerSuccesLoadIconVisibility");
                OnPropertyChanged("SendNewBranchCustomerErrorLoadIconVisibility");
            }
        }

        public Visibility SendNewBranchCustomerLoaderVisibility
        {
            get
            {
                // Only Loading shows the loader; None, Success and Error all give Collapsed.
                return SendNewBranchCustomerStatus == LoadDataStatus.Loading ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchCustomerSuccesLoadIconVisibility
        {
            get
            {
                return SendNewBranchCustomerStatus == LoadDataStatus.Success ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchCustomerErrorLoadIconVisibility
        {
            get
            {
                return SendNewBranchCustomerStatus == LoadDataStatus.Error ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// The guard and the Loading assignment run on the calling thread before any await. After
        /// that, a pool thread shows the panel, calls the API and reports Success or Error back
        /// through the dispatcher. The request is built from the wrapper's current values whether
        /// or not Save was run.
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            if (SendNewBranchCustomerStatus == LoadDataStatus.Loading)
            {
                return;
            }
            SendNewBranchCustomerStatus = LoadDataStatus.Loading;

            await Task.Run(async () =>
            {
                // Loading is already set on the UI thread before the task starts, so a quick
                // second click is stopped by the guard above.
                dispatcher.Invoke(() =>
                {
                    DetailsPanelVisibility = Visibility.Visible;
                    SendNewBranchCustomerStatus = LoadDataStatus.Loading;
                    SendNewBranchCustomerMessage = "Sending..";
                });

                try
                {
                    // UsedYesNo is sent as "Y" when true and "N" when false. The wrapper's
                    // CustomerTin, ModifierId and RegistrantId fill the request's CustomerTIN,
                    // ModifierID and RegistrantID.
                    var response = await _branchesApiClient.SaveBrancheCustomersAsync(new SaveBranchCustomerRequest
                    {
                        Tin = NewBranchCustomer.Tin,
                        Address = NewBranchCustomer.Address,
                        BranchId = NewBranchCustomer.BranchId,
                        Contact = NewBranchCustomer.Contact,
                        CustomerName = NewBranchCustomer.CustomerName,
                        CustomerNumber = NewBranchCustomer.CustomerNumber,
                        CustomerTIN = NewBranchCustomer.CustomerTin,
                        Email = NewBranchCustomer.Email,
                        FaxNumber = NewBranchCustomer.FaxNumber,
                        ModifierID = NewBranchCustomer.ModifierId,
                        ModifierName = NewBranchCustomer.ModifierName,
                        RegistrantID = NewBranchCustomer.RegistrantId,
                        RegistrantName = NewBranchCustomer.RegistrantName,
                        Remark = NewBranchCustomer.Remark,
                        UsedYesNo = NewBranchCustomer.UsedYesNo ? "Y":"N",
                    });

                    // Any ResultCode other than "000" counts as failure and shows the server's
                    // text; for example, a code of "001" with message X displays "Error: X".
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            SendNewBranchCustomerStatus = LoadDataStatus.Error;
                            SendNewBranchCustomerMessage = $"Error: {response.ResultMessage}";
                        });
                        // Returning here skips the Success update below, so the panel stays on
                        // Error.
                        return;
                    }

                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchCustomerStatus = LoadDataStatus.Success;
                        SendNewBranchCustomerMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Exceptions thrown inside the try, from reading the wrapper or from the API
                    // call, end in Error with the exception's message. The catch therefore keeps
                    // them from faulting the awaited task.
                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchCustomerStatus = LoadDataStatus.Error;
                        SendNewBranchCustomerMessage = $"Error: {e.Message}";
                    });
                }
            });
        }

        private bool OnSendCanExecute(object obj)
        {
            // Send needs only a valid wrapper, not an unsaved change, so a valid record can be
            // sent again after a Success or Error result.
            return NewBranchCustomer != null && NewBranchCustomer.IsValid;
        }
    }
}
