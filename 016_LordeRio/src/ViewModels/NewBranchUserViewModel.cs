/*
 * Drives a form that creates one branch user and exposes Reset, Save, Send and HideDetailsPanel
 * commands for binding. It holds a SaveBranchUserWrapper and posts it, including the password and
 * authority code, to IBranchesApiClient.SaveBrancheUsersAsync. IsChanged and IsValid changes from
 * the wrapper re-query Reset, Save and Send. The send result is tracked in
 * SendNewBranchUserStatus, from which the loader and icon visibilities are computed.
 * HideDetailsPanel then hides the panel and resets the status to None.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using LordeRio.Command;
using LordeRio.Infrastructure.Models.JSON.Branches.SaveBrancheUsers;
using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Models.Wrapper.SaveBranchUser;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// NewBranchUser must be set after construction; until then, Reset, Save and Send stay
    /// disabled.
    /// </summary>
    public class NewBranchUserViewModel : BaseViewModel
    {
        private readonly IBranchesApiClient _branchesApiClient;

        public NewBranchUserViewModel(IBranchesApiClient branchesApiClient)
        {
            _branchesApiClient = branchesApiClient;

            // Created once and never replaced, which the DelegateCommand casts elsewhere in the
            // class depend on.
            SaveCommand = new DelegateCommand(OnSaveExecute, OnSaveCanExecute);
            ResetCommand = new DelegateCommand(OnResetExecute, OnResetCanExecute);
            SendCommand = new DelegateCommand(OnSendExecute, OnSendCanExecute);
            HideDetailsPanelCommand = new DelegateCommand(OnHideDetailsPanelExecute, OnHideDetailsPanelCanExecute);
        }

        private SaveBranchUserWrapper _newBranchUser;

        public SaveBranchUserWrapper NewBranchUser
        {
            get { return _newBranchUser; }
            set
            {
                // The event is moved from the outgoing wrapper to the incoming one around the
                // field update. Only the current wrapper can then trigger command re-queries, and
                // null hooks nothing.
                if (_newBranchUser != null)
                {
                    _newBranchUser.PropertyChanged -= NewBranchUser_PropertyChanged;
                }
                SetProperty(ref _newBranchUser, value);
                if (_newBranchUser != null)
                {
                    _newBranchUser.PropertyChanged += NewBranchUser_PropertyChanged;
                }
            }
        }

        private void NewBranchUser_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // An empty or null name stands for all properties and is handled like IsChanged or
            // IsValid. Every other name is ignored.
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == "IsChanged" || e.PropertyName == "IsValid")
            {
                InvalidateComands();
            }
        }

        /// <summary>
        /// Re-queries only the commands whose CanExecute reads the wrapper.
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
        /// Initially Hidden, keeping its space in the layout; HideDetailsPanel later collapses it.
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
            // Assumes a non-null wrapper, which CanExecute has required.
            NewBranchUser.RejectChanges();
        }

        private bool OnResetCanExecute(object obj)
        {
            return NewBranchUser != null && NewBranchUser.IsChanged;
        }
        private void OnSaveExecute(object obj)
        {
            // Commits the wrapper's changes locally; sending is a separate step through
            // SendCommand.
            NewBranchUser.AcceptChanges();
        }

        private bool OnSaveCanExecute(object obj)
        {
            return NewBranchUser != null && NewBranchUser.IsChanged;
        }

        private void OnHideDetailsPanelExecute(object obj)
        {
            // Resetting to None turns this command off again, since only Error and Success enable
            // it.
            DetailsPanelVisibility = Visibility.Collapsed;
            SendNewBranchUserStatus = LoadDataStatus.None;
        }

        private bool OnHideDetailsPanelCanExecute(object obj)
        {
            return SendNewBranchUserStatus == LoadDataStatus.Error || SendNewBranchUserStatus == LoadDataStatus.Success;
        }

        /// <summary>
        /// Holds the constructing thread's dispatcher, so the send task can apply status changes
        /// there with Invoke.
        /// </summary>
        Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        private LoadDataStatus sendNewBranchUserStatus;

        /// <summary>
        /// The setter re-queries HideDetailsPanelCommand. The three visibility notifications come
        /// from the message setter, so status must be set before the message.
        /// </summary>
        public LoadDataStatus SendNewBranchUserStatus
        {
            get { return sendNewBranchUserStatus; }
            set
            {
                sendNewBranchUserStatus = value;
                OnPropertyChanged();
                ((DelegateCommand)HideDetailsPanelCommand).RaiseCanExecuteChanged();
            }
        }

        private string sendNewBranchUserMessage = string.Empty;

        public string SendNewBranchUserMessage
        {
            get { return sendNewBranchUserMessage; }
            set
            {
                sendNewBranchUserMessage = value;
                OnPropertyChanged();
                OnPropertyChanged("SendNewBranchUserLoaderVisibility");
                OnPropertyChanged("SendNewBranchUserSuccesLoadIconVisibility");
                OnPropertyChanged("SendNewBranchUserErrorLoadIconVisibility");
            }
        }

        public Visibility SendNewBranchUserLoaderVisibility
        {
            get
            {
                // Loading gives Visible; every other status gives Collapsed.
                return SendNewBranchUserStatus == LoadDataStatus.Loading ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchUserSuccesLoadIconVisibility
        {
            get
            {
                return SendNewBranchUserStatus == LoadDataStatus.Success ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public Visibility SendNewBranchUserErrorLoadIconVisibility
        {
            get
            {
                return SendNewBranchUserStatus == LoadDataStatus.Error ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Because the status check and the Loading assignment happen before any await, only one
        /// send runs at a time. The API call runs on a pool thread, and the outcome returns through
        /// the dispatcher.
        /// </summary>
        private async void OnSendExecute(object obj)
        {
            if (SendNewBranchUserStatus == LoadDataStatus.Loading)
            {
                return;
            }
            SendNewBranchUserStatus = LoadDataStatus.Loading;

            await Task.Run(async () =>
            {
                // Loading is already set on the UI thread before the task starts, so a quick
                // second click is stopped by the guard above.
                dispatcher.Invoke(() =>
                {
                    DetailsPanelVisibility = Visibility.Visible;
                    SendNewBranchUserStatus = LoadDataStatus.Loading;
                    SendNewBranchUserMessage = "Sending..";
                });

                try
                {
                    // UserId maps to UserID, and the password is copied from the wrapper into the
                    // request. UsedYesNo true becomes "Y", false "N".
                    var response = await _branchesApiClient.SaveBrancheUsersAsync(new SaveBranchUserRequest
                    {
                        Tin = NewBranchUser.Tin,
                        Address = NewBranchUser.Address,
                        BranchId = NewBranchUser.BranchId,
                        Contact = NewBranchUser.Contact,
                        UserName = NewBranchUser.UserName,
                        UserID = NewBranchUser.UserId,
                        AuthorityCode = NewBranchUser.AuthorityCode,
                        Password = NewBranchUser.Password,
                        ModifierID = NewBranchUser.ModifierId,
                        ModifierName = NewBranchUser.ModifierName,
                        RegistrantID = NewBranchUser.RegistrantId,
                        RegistrantName = NewBranchUser.RegistrantName,
                        Remark = NewBranchUser.Remark,
                        UsedYesNo = NewBranchUser.UsedYesNo ? "Y":"N",
                    });

                    // Any ResultCode but "000" is a failure; a result of "005" with message X, for
                    // example, shows "Error: X".
                    if (response.ResultCode != "000")
                    {
                        dispatcher.Invoke(() =>
                        {
                            SendNewBranchUserStatus = LoadDataStatus.Error;
                            SendNewBranchUserMessage = $"Error: {response.ResultMessage}";
                        });
                        // The return keeps the Success update below from running after an error.
                        return;
                    }

                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchUserStatus = LoadDataStatus.Success;
                        SendNewBranchUserMessage = "Success";
                    });
                }
                catch (Exception e)
                {
                    // Exceptions inside the try end as Error with their message instead of
                    // faulting the awaited task.
                    dispatcher.Invoke(() =>
                    {
                        SendNewBranchUserStatus = LoadDataStatus.Error;
                        SendNewBranchUserMessage = $"Error: {e.Message}";
                    });
                }
            });
        }

        private bool OnSendCanExecute(object obj)
        {
            // Only IsValid is required, so a valid user can be sent without unsaved changes and
            // resent after a result.
            return NewBranchUser != null && NewBranchUser.IsValid;
        }
    }
}
