/*
 * Handles the manager window's dialogs and SNT drafts. Commands open modal windows on the
 * dispatcher, then run the slower work on worker tasks: choosing a sale for a summary SNT,
 * reloading sales, or deleting a draft. The shared IsLoading flag blocks re-entry while work runs.
 * Each task replaces the shared cancelTokenSource and token. After an SNT or invoice dialog
 * closes, the facade's DocumentHasBeenSent flag decides whether the document lists and the sales
 * list are reloaded before the flag is reset.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.UserControls;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel : INotifyPropertyChanged
    {
        #region Команды и способы их осуществления
        public RelayCommand CreateSummarySntOnSaleCommand
        {
            get
            {
                return createSummarySntOnSaleCommand ??
                  (createSummarySntOnSaleCommand = new RelayCommand(obj =>
                  {
                      // Ignored while a load runs. IsLoading is set at once, so a second click
                      // does nothing until the dialog is cancelled or the task below clears it.
                      if(!IsLoading)
                      {
                          IsLoading = true;

                          SelectSalesByDateTimeRangeWindow window = new SelectSalesByDateTimeRangeWindow();
                          window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                          SessionDataManagerFacade.setSelectedMySntInfo(null);
                          if(window.ShowDialog() == true)
                          {
                              // The (merged) sale chosen in the operator's tab, else its first one.
                              var content = (window.DataContext as SelectSalesByDateTimeRangeViewModel)?.SelectedTab?.Content;
                              // Each run replaces the shared source, so StopLoadingCommand reaches
                              // only the most recently started task.
                              cancelTokenSource = new CancellationTokenSource();
                              token = cancelTokenSource.Token;
                              Task t = Task.Factory.StartNew(() =>
                              {
                                  // Culture is per thread, so the worker task sets its own before
                                  // touching data.
                                  Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                  SelectedSale = content?.selectedItems.FirstOrDefault() ?? content?.filtredItems.FirstOrDefault();
                                  IsLoading = false;
                                  // The summary SNT is built from that sale as an SNT on a sale.
                                  if (SelectedSale != null)
                                      dispatcher.Invoke(() => CreateSntOnSaleCommand.Execute(null));
                              }, token);
                          }
                          else
                              IsLoading = false;
                      }
                  }));
            }
        }

        private SntViewModel CreatSntVievModel(MySntInfo selectedInfo, bool isDraft = false)
        {
            // Invoke runs synchronously and returns the new view model, so a worker task can build
            // it on the dispatcher's thread and keep using the result.
            return dispatcher.Invoke(() =>
            {
                return new SntViewModel(selectedInfo, isDraft);
            });
        }

        private InvoiceViewModel2 CreatInvoiceVievModel(MyInvoiceInfo2 selectedInfo)
        {
            return dispatcher.Invoke(() =>
            {
                return new InvoiceViewModel2(selectedInfo);
            });
        }

        public void ShowSntDialog(SntViewModel vm)
        {
            // Invoke blocks the calling thread until the modal window closes and the refresh below
            // finishes.
            dispatcher.Invoke(() =>
            {
                InvoiceKazakhstan.UserControls.SntManagerWindow window = new InvoiceKazakhstan.UserControls.SntManagerWindow(vm);
                window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                window.ShowDialog();
                // Cleared before the lists are refreshed, so that a sales refresh started below
                // keeps the flag set until its task ends.
                IsLoading = false;
                if(SessionDataManagerFacade.DocumentHasBeenSent)
                {
                    // The SNT list is reloaded from the source before RefilterSnt rebuilds the
                    // filtered view from it.
                    sourceSntList = LoadSnts();
                    RefilterSnt();
                    if(IsVisibleSales)
                        RefreshSales();

                    // Reset only after the refresh, so the next dialog starts with the flag
                    // cleared.
                    SessionDataManagerFacade.DocumentHasBeenSent = false;
                }

                // Unsubscribes once the dialog is done, so a later Notify from this view model
                // does not reopen it.
                vm.Notify -= CreateSntVievModelComplete_Notify;
            });
        }

        public void ShowInvoiceDialog(InvoiceViewModel2 vm)
        {
            dispatcher.Invoke(() =>
            {
                InvoiceKazakhstan.UserControls.InvoiceManagerWindow window = new InvoiceKazakhstan.UserControls.InvoiceManagerWindow(vm);
                window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                window.ShowDialog();
                // Same flow as ShowSntDialog, but for invoices: reload, refilter, optionally
                // refresh sales, then reset the flag and unsubscribe.
                IsLoading = false;
                if(SessionDataManagerFacade.DocumentHasBeenSent)
                {
                    sourceInvoiceList = LoadInvoices();
                    RefilterInvoice();

                    if(IsVisibleSales)
                        RefreshSales();

                    SessionDataManagerFacade.DocumentHasBeenSent = false;
                }

                vm.Notify -= CreateInvoiceVievModelComplete_Notify;
            });
        }

        /// <summary>
        /// Sets IsLoading before the task starts and clears it at the task's end. The order
        /// matters: sale list, then merged sales, then FiltredSaleCollection is filled from
        /// sourceSaleList, then the filters are reapplied.
        /// </summary>
        private void RefreshSales()
        {
            // IsLoading is set here, before the task, so it is already true when ShowSntDialog or
            // ShowInvoiceDialog returns.
            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Обновление продаж из Склад Про..";

            Task t = Task.Factory.StartNew((() =>
            {
                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                LoadSaleList();
                LoadMergedSales();

                FillCollection<MyOperationInfo>(FiltredSaleCollection, sourceSaleList);

                RefilterCollections();

                DataGridTitle = "Информация о продажах из Склад Про";
                IsVisibleSales = true;

                LoadMsg = "Загрузка завершена";
                IsLoading = false;
            }), token);
        }

        /// <summary>
        /// Завершение Обработки ВМ СНТ
        /// </summary>
        /// <param name="vm"></param>
        private void CreateSntVievModelComplete_Notify(SntViewModel vm)
        {
            // A null store list means the dialog cannot be filled. The handler unsubscribes, shows
            // a message and clears IsLoading instead of opening the window.
            if(SessionDataManagerFacade.getStores() == null)
            {
                vm.Notify -= CreateSntVievModelComplete_Notify;
                SessionDataManagerFacade.ShowMessage("Неудалось получить данные ВС. Попробуйте позже.");
                IsLoading = false;
                return;
            }

            ShowSntDialog(vm);
        }

        /// <summary>
        /// Завершение обработки ВМ Выписки
        /// </summary>
        /// <param name="vm"></param>
        private void CreateInvoiceVievModelComplete_Notify(InvoiceViewModel2 vm)
        {
            ShowInvoiceDialog(vm);
        }

        public RelayCommand StopLoadingCommand
        {
            get
            {
                return stopLoadingCommand ??
                  (stopLoadingCommand = new RelayCommand(obj =>
                  {
                      // A token passed to StartNew only stops a task that has not started yet;
                      // work already running goes on.
                      cancelTokenSource.Cancel();
                  }));
            }
        }


        /// <summary>
        /// Raises PropertyChanged on every set, even when the value is unchanged.
        /// </summary>
        public Visibility CancelBtnVisibility
        {
            get
            {
                return cancelBtnVisibility;
            }
            set
            {
                cancelBtnVisibility = value;
                OnPropertyChanged("CancelBtnVisibility");
            }
        }
        #endregion

        #region RemoveSntDraft
        public ICommand RemoveSntDraftCommand
        {
            get
            {
                if(removeSntDraftCommand == null)
                {
                    // CanExecute only needs a selected SNT; the loading check is made inside
                    // RemoveSntDraft.
                    removeSntDraftCommand = new RelayCommand(RemoveSntDraft, obj => SelectedSnt != null);
                }
                return removeSntDraftCommand;
            }
        }

        private void RemoveSntDraft(object commandParameter)
        {
            if(!IsLoading && selectedSnt != null)
            {
                // Nothing is deleted unless the user confirms with OK.
                if(MessageBox.Show("Черновик удалится безвозвратно. Вы уверены?", "Warning", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                {
                    IsLoading = true;
                    LoadMsg = "Удаление..";
                    cancelTokenSource = new CancellationTokenSource();
                    token = cancelTokenSource.Token;
                    Task t = Task.Factory.StartNew(() =>
                    {
                        Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                        // With a null or empty number nothing is removed: the attempt is logged
                        // and reported, and IsLoading is still cleared below.
                        if(!String.IsNullOrEmpty(SelectedSnt.Snt.number))
                        {
                            SessionDataManagerFacade.RemoveSntDraft(SelectedSnt.Snt.number);
                            SessionDataManagerFacade.ShowMessage("Черновик удален");
                            // The list item is removed only after the facade call returns, and
                            // through the dispatcher because this runs on the worker task.
                            RemoveSntDraftItem(selectedSnt);
                        }
                        else
                        {
                            SessionDataManagerFacade.WriteLog("Попытка удаления с пустым номером");
                            SessionDataManagerFacade.ShowMessage("Попытка удаления с пустым номером");
                        }
                        IsLoading = false;
                    }, token);
                }
            }
        }

        private void RemoveSntDraftItem(MySntInfo selectedSnt)
        {
            dispatcher.Invoke(() =>
            {
                DraftSntCollection.Remove(selectedSnt);
            });
        }
        #endregion 

        private static object locker = new object();

        /// <summary>
        /// Predicate that is true when the object's Id equals the Id of DefaultRegistrationRow.
        /// </summary>
        bool ns(RegistrationObject o)
        {
            return o.Id == DefaultRegistrationRow.Id;
        }
    }
}
