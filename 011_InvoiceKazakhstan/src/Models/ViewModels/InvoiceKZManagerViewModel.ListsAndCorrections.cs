/*
 * Loads sales, deliveries, invoices (ЭСФ), SNT documents, SNT drafts and form-journal entries into
 * the view model, then narrows them to the chosen date range and direction. Each load command
 * first checks IsLoading and replaces cancelTokenSource and the shared token field. It then runs
 * its stages on a background task, checking the token between stages and reporting progress
 * through LoadMsg and the log. The source lists keep the full result, and the Refilter methods
 * rebuild the bound Filtred collections from them inside dispatcher.Invoke. The correction
 * commands rewrite the selected invoice or SNT in place into a fixed, additional or returned
 * document and open an editing view model for it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.UFormWebService;
using SntDirection = InvoiceKazakhstan.SntWebService.SntDirection;
namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel: INotifyPropertyChanged
    {
        /// <summary>
        /// Rebuilds FiltredSntCollection from sourceSntList. An item is kept only when its
        /// direction matches Direction by name and its parsed Snt.date lies in the range DateFrom
        /// to DateTo, both ends inclusive. Example: with DateTo at midnight on the 31st, an SNT
        /// dated the 31st gives Compare 0 and is kept.
        /// </summary>
        private void RefilterSnt()
        {
            // The collection is cleared and filled inside the dispatcher call, so this work runs
            // on the dispatcher thread and the calling task waits until it finishes.
            dispatcher.Invoke(() =>
            {
                // The collection is cleared first, so a cancelled run leaves only the items added
                // before the token check stopped the loop.
                FiltredSntCollection.Clear();
                foreach (var i in sourceSntList)
                {
                    // This return leaves only the dispatcher delegate. Items already added stay in
                    // the collection.
                    if (token.IsCancellationRequested)
                    {
                        return;
                    }
                    {
                        // The directions are compared as ToString names rather than as values, so
                        // the two enums only need matching member names. A date string that
                        // DateTime.Parse cannot read throws a FormatException out of Invoke.
                        if (i.direction.ToString() == Direction.ToString() && 
                            DateTime.Compare(DateTime.Parse(i.Snt.date), DateFrom) >= 0 && DateTime.Compare(DateTime.Parse(i.Snt.date), DateTo) <= 0) 
                            FiltredSntCollection.Add(i);
                    }
                }
            });
        }
        /// <summary>
        /// Applies the same direction and inclusive date filter as RefilterSnt to
        /// sourceInvoiceList, using Invoice.date, and rebuilds FiltredInvoiceCollection. This loop
        /// does not read the token, so once started it always runs through the whole source list.
        /// </summary>
        private void RefilterInvoice()
        {
            dispatcher.Invoke(() =>
            {
                FiltredInvoiceCollection.Clear();
                foreach (var i in sourceInvoiceList)
                {
                    {
                        if (i.direction.ToString() == Direction.ToString() && 
                            DateTime.Compare(DateTime.Parse(i.Invoice.date), DateFrom) >= 0 && DateTime.Compare(DateTime.Parse(i.Invoice.date), DateTo) <= 0)
                            FiltredInvoiceCollection.Add(i);
                    }
                }
            });
        }
        /// <summary>
        /// Queries form updates from DateFrom with UFormWebServiceOperationsFacade.queryUpdates and
        /// converts each returned entry with GetMyUFormInfo. If queryUpdates returns false, the
        /// result is an empty list rather than null. Only DateFrom goes to the service; DateTo is
        /// applied later by RefilterUForm.
        /// </summary>
        private List<MyUFormInfo> LoadUForms()
        {
            List<MyUFormInfo> result = new List<MyUFormInfo>();
            UFormQueryUpdatesResponse receivedList;
            if (UFormWebServiceOperationsFacade.queryUpdates(out receivedList, DateFrom, 0L, 1000, true, true))
            {
                // Entries are added in the order the service returned them. receivedList is read
                // only after the call has reported success.
                foreach (var b in receivedList.uFormInfoList)
                {
                    GetMyUFormInfo(b, ref result);
                }

            }
            return result;
        }
        /// <summary>
        /// Builds one MyUFormInfo from a service entry and appends it to list. The body string is
        /// parsed into the UForm object, and the id, both dates, status, cancel reason,
        /// registration number and creator login are copied across. list is passed by ref but only
        /// added to, never reassigned, so the caller's list receives the item.
        /// </summary>
        private void GetMyUFormInfo(InvoiceKazakhstan.UFormWebService.UFormInfo uFormInfo, ref List<MyUFormInfo> list)
        {
            MyUFormInfo myUFormInfo = new MyUFormInfo();
            // The parsed UForm supplies the date that RefilterUForm later filters on.
            myUFormInfo.UForm = ParsingManager.getUFormFromBodyString(uFormInfo.uFormBody);
            myUFormInfo.UFormId = uFormInfo.uFormId;
            myUFormInfo.InputDate = uFormInfo.inputDate;
            myUFormInfo.LastUpdateDate = uFormInfo.lastUpdateDate;
            myUFormInfo.Status = uFormInfo.status;
            myUFormInfo.CancelReason = uFormInfo.cancelReason;
            myUFormInfo.RegistrationNumber = uFormInfo.registrationNumber;
            myUFormInfo.CreatorLogin = uFormInfo.creatorLogin;
            list.Add(myUFormInfo);
        }
        /// <summary>
        /// Rebuilds FiltredUFormCollection from sourceUFormList by date only, with both bounds
        /// inclusive. Unlike the SNT and invoice filters, it does not look at Direction. It stops
        /// early on cancellation and leaves the entries already added in place.
        /// </summary>
        private void RefilterUForm()
        {
            dispatcher.Invoke(() =>
            {
                FiltredUFormCollection.Clear();
                foreach (var i in sourceUFormList)
                {
                    if (token.IsCancellationRequested)
                    {
                        return;
                    }
                    {
                        if (DateTime.Compare(DateTime.Parse(i.UForm.date), DateFrom) >= 0 && DateTime.Compare(DateTime.Parse(i.UForm.date), DateTo) <= 0)
                            FiltredUFormCollection.Add(i);
                    }
                }
            });
        }
        /// <summary>
        /// Sets to false every IsVisible flag whose current value differs from sender. With sender
        /// false, every flag that is true differs, so all six flags end up false. With sender true,
        /// only the false flags differ, and setting them false again changes nothing.
        /// </summary>
        private void ClearOtherVisibleFlags(bool sender)
        {
            if (IsVisibleSales != sender) IsVisibleSales = false;
            if (IsVisibleSnt != sender) IsVisibleSnt = false;
            if (IsVisibleDeliveries != sender) IsVisibleDeliveries = false;
            if (IsVisibleEsf != sender) IsVisibleEsf = false;
            if (IsVisibleUForm != sender) IsVisibleUForm = false;
            if (IsVisibleDraftSnt != sender) IsVisibleDraftSnt = false;
        }
        // метод OnPropertyChanged, в который мы передаем наименование изменяемого свойства
        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            // The event is raised for every property name, including the filter ones, before any
            // refiltering starts.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));

            // A change to DateFrom, DateTo, Direction or SelectedRegistrationObject re-applies the
            // filters through RefilterCollections. Any other property name only raises the event.
            if (prop == nameof(DateFrom) ||
                prop == nameof(DateTo) ||
                prop == nameof(Direction) ||
                prop == nameof(SelectedRegistrationObject)
                )
                RefilterCollections();
        }

        // событие, возникающее при изменении свойства
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// The command is created on first read and cached, so later reads return the same
        /// instance. When run, it does nothing while IsLoading is set. Otherwise it starts a
        /// background task that loads sales with LoadSaleList, merges them with LoadMergedSales,
        /// fills FiltredSaleCollection from sourceSaleList and refilters, checking the token before
        /// each stage.
        /// </summary>
        public RelayCommand GetSaleByDatesCommand
        {
            get
            {
                return getSaleByDatesCommand ??
                  (getSaleByDatesCommand = new RelayCommand((obj) =>
                  {
                      // IsLoading is set here on the calling thread and cleared only at the end of
                      // the task, so a second run started during a load returns at once.
                      if (IsLoading) return;
                      IsLoading = true;
                      // Each run gets a new token source that replaces the previous one. The
                      // shared token field is what the stage checks and the Refilter methods read.
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      LoadMsg = "Загрузка продаж из Склад Про..";
                      // Passing token to StartNew only decides whether the task starts at all.
                      // Once the task is running, cancellation is seen only through the
                      // IsCancellationRequested checks below.
                      Task.Factory.StartNew(() =>
                 {
                     // The culture returned by SessionDataManagerFacade.SetUICulture("bg-BG") is
                     // set on this worker thread, so it governs culture-sensitive parsing and
                     // formatting done here.
                     Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                     // The cancel button is shown only during the database fetch and is hidden
                     // right after it, before the processing stages.
                     CancelBtnVisibility = Visibility.Visible;
                     try
                     {

                         if (!token.IsCancellationRequested)
                         {
                             LoadMsg = "Получение данных из БД";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                             LoadSaleList();
                         }
                         CancelBtnVisibility = Visibility.Hidden;
                         if (!token.IsCancellationRequested)
                         {
                             LoadMsg = "Обработка данных(Этап 1)";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                             LoadMergedSales();
                         }
                         if (!token.IsCancellationRequested)
                         {
                             LoadMsg = "Обработка данных(Этап 2)";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                             // FiltredSaleCollection is filled from sourceSaleList, and then
                             // RefilterCollections applies the current date, direction and
                             // registration filters.
                             FillCollection<MyOperationInfo>(FiltredSaleCollection, sourceSaleList);
                         }
                         if (!token.IsCancellationRequested)
                         {
                             LoadMsg = "Обработка данных(Этап 3)";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                             RefilterCollections();
                         }
                         // The title and IsVisibleSales are set even after cancellation, so the
                         // sales grid appears with whatever was loaded before the stop.
                         DataGridTitle = "Информация о продажах из Склад Про";
                         IsVisibleSales = true;
                         // The final message is chosen from the token state at the very end, so a
                         // cancellation during the last stage still reports the cancelled status.
                         if (token.IsCancellationRequested)
                         {
                             LoadMsg = "Загрузка отменена";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                         }
                         else
                         {
                             LoadMsg = "Загрузка завершена";
                             SessionDataManagerFacade.WriteLog(LoadMsg);
                         }
                     }
                     catch (Exception e)
                     {
                         // The log gets the full message and stack trace, while the user sees at
                         // most the first 100 characters of the message. For example, a
                         // 250-character message is shown as characters 0 to 99.
                         SessionDataManagerFacade.WriteLog(e.Message + "\n" + e.StackTrace);
                         SessionDataManagerFacade.ShowMessage(e.Message.Length > 100 ? e.Message.Substring(0, 100) : e.Message);
                     }
                     // This runs after both success and a caught exception, so the button is
                     // hidden and IsLoading is released in either case.
                     CancelBtnVisibility = Visibility.Hidden;
                     IsLoading = false;
                 }, token);
                  }));
            }
        }
        /// <summary>
        /// Runs the same pipeline as GetSaleByDatesCommand, except that the first stage calls
        /// LoadSaleList2. Both commands share IsLoading and the token, so only one of them can run
        /// at a time.
        /// </summary>
        public RelayCommand GetSaleByDatesCommand2
        {
            get
            {
                return getSaleByDatesCommand2 ??
                  (getSaleByDatesCommand2 = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      LoadMsg = "Загрузка продаж из Склад Про..";
                      Task.Factory.StartNew(() =>
                      {
                          Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                          CancelBtnVisibility = Visibility.Visible;
                          try
                          {

                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Получение данных из БД";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                                  LoadSaleList2();
                              }
                              CancelBtnVisibility = Visibility.Hidden;
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Обработка данных(Этап 1)";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                                  LoadMergedSales();
                              }
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Обработка данных(Этап 2)";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                                  FillCollection<MyOperationInfo>(FiltredSaleCollection, sourceSaleList);
                              }
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Обработка данных(Этап 3)";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                                  RefilterCollections();
                              }
                              DataGridTitle = "Информация о продажах из Склад Про";
                              IsVisibleSales = true;
                              if (token.IsCancellationRequested)
                              {
                                  LoadMsg = "Загрузка отменена";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                              }
                              else
                              {
                                  LoadMsg = "Загрузка завершена";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                              }
                          }
                          catch (Exception e)
                          {
                              SessionDataManagerFacade.WriteLog(e.Message + "\n" + e.StackTrace);
                              SessionDataManagerFacade.ShowMessage(e.Message.Length > 100 ? e.Message.Substring(0, 100) : e.Message);
                          }
                          CancelBtnVisibility = Visibility.Hidden;
                          IsLoading = false;
                      }, token);
                  }));
            }
        }
        /// <summary>
        /// Команда, вызывающая загрузку данных поставок из БД Склад Про
        /// </summary>
        public RelayCommand GetDeliveryByDatesCommand
        {
            get
            {
                // Uses the same guard and token pattern as the sales commands, with three stages:
                // LoadDeliveryList, filling FiltredDeliveryCollection from sourceDeliveryList,
                // then RefilterCollections. Here the culture setup and the cancel button are
                // inside the try block. The stage messages are not logged; only the final status
                // is.
                return getDeliveryByDatesCommand ??
                  (getDeliveryByDatesCommand = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      Task.Factory.StartNew(() =>
                      {
                          try
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              CancelBtnVisibility = Visibility.Visible;
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Загрузка поставок из Склад Про..";
                                  LoadDeliveryList();
                              }
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Обработка данных (Этап1)";
                                  FillCollection<MyOperationInfo>(FiltredDeliveryCollection, sourceDeliveryList);
                              }
                              if (!token.IsCancellationRequested)
                              {
                                  LoadMsg = "Обработка данных (Этап2)";
                                  RefilterCollections();
                              }
                              if (token.IsCancellationRequested)
                              {
                                  LoadMsg = "Загрузка отменена";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                              }
                              else
                              {
                                  LoadMsg = "Загрузка завершена";
                                  SessionDataManagerFacade.WriteLog(LoadMsg);
                              }
                          }
                          catch (Exception e)
                          {
                              // The log line records LoadMsg, which names the stage that was
                              // running, plus the exception message, without the stack trace.
                              SessionDataManagerFacade.WriteLog(LoadMsg + "\n" + e.Message);
                              SessionDataManagerFacade.ShowMessage(e.Message.Length > 100 ? e.Message.Substring(0, 100) : e.Message);
                          }
                          // These steps run after the try/catch, so the deliveries grid is shown
                          // in every outcome. LoadMsg always ends as the completed message, so the
                          // cancelled status written above stays only in the log.
                          DataGridTitle = "Информация о поставках из Склад Про";
                          IsVisibleDeliveries = true;
                          LoadMsg = "Загрузка завершена";
                          CancelBtnVisibility = Visibility.Hidden;
                          IsLoading = false;
                      }, token);
                  }));
            }
        }
        public RelayCommand GetInvoicesByCriteriaCommand
        {
            get
            {
                // Loads invoices through LoadInvoices into sourceInvoiceList, fills
                // FiltredInvoiceCollection and refilters. The cancel button stays visible through
                // all three stages, not just the fetch.
                return getInvoicesByCriteriaCommand ??
                  (getInvoicesByCriteriaCommand = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;


                      LoadMsg = "Загрузка ЭСФ..";
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      Task.Factory.StartNew(() =>
                  {
                      Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                      CancelBtnVisibility = Visibility.Visible;

                      if (!token.IsCancellationRequested)
                      {
                          LoadMsg = "Отправка запроса к ИСЭСФ..";
                          SessionDataManagerFacade.WriteLog(LoadMsg);
                          // sourceInvoiceList is replaced only while the token is clear. A
                          // cancelled run keeps the previous list, and later refilters go on using
                          // it.
                          sourceInvoiceList = LoadInvoices();
                      }

                      if (!token.IsCancellationRequested)
                      {
                          LoadMsg = "Обработка результата(этап 1)";
                          SessionDataManagerFacade.WriteLog(LoadMsg);
                          FillCollection<MyInvoiceInfo2>(FiltredInvoiceCollection, sourceInvoiceList);
                      }
                      if (!token.IsCancellationRequested)
                      {
                          LoadMsg = "Обработка результата(этап 2)";
                          SessionDataManagerFacade.WriteLog(LoadMsg);
                          RefilterCollections();
                      }
                      CancelBtnVisibility = Visibility.Hidden;
                      if (!token.IsCancellationRequested)
                      {
                          LoadMsg = "Загрузка завершена";
                          SessionDataManagerFacade.WriteLog(LoadMsg);
                      }
                      else
                      {
                          LoadMsg = "Загрузка отменена";
                          SessionDataManagerFacade.WriteLog(LoadMsg);
                      }
                      // The title, visibility and IsLoading are set whether or not the run was
                      // cancelled.
                      DataGridTitle = "Информация об ЭСФ ";
                      IsVisibleEsf = true;
                      IsLoading = false;
                  }, token);
                  }));
            }
        }
        public RelayCommand GetSntDraftsCommand
        {
            get
            {
                // Loads SNT drafts into SessionDataManagerFacade.draftSntList, a list held by the
                // facade rather than by this view model. DraftSntCollection is filled from it with
                // no date or direction filtering. This command does not change the cancel button's
                // visibility.
                return getSntDraftsCommand ??
                  (getSntDraftsCommand = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;
                      LoadMsg = "Загрузка СНТ..";
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      Task.Factory.StartNew(() =>
                      {
                          Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Отправка запроса..";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                              // Fetch and fill form a single stage: if the token is clear both
                              // run, otherwise neither does.
                              SessionDataManagerFacade.draftSntList = LoadDraftSnts();
                              FillCollection<MySntInfo>(DraftSntCollection, SessionDataManagerFacade.draftSntList);
                          }
                          DataGridTitle = "Информация о СНТ";
                          IsVisibleDraftSnt = true;
                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Загрузка завершена";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                          }
                          else
                          {
                              LoadMsg = "Загрузка отменена";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                          }
                          IsLoading = false;
                      }, token);
                  }));
            }
        }
        /// <summary>
        /// The drafts come straight from SessionDataManagerFacade.LoadSntDrafts, with no local
        /// processing.
        /// </summary>
        private List<MySntInfo> LoadDraftSnts()
        {
            return SessionDataManagerFacade.LoadSntDrafts();
        }
        public RelayCommand GetSntByCriteriaCommand
        {
            get
            {
                // Loads SNT documents with LoadSnts into sourceSntList and fills
                // FiltredSntCollection. It then calls RefilterSnt directly rather than
                // RefilterCollections, so only the SNT list is refiltered. The cancel button's
                // visibility is not changed here.
                return getSntByCriteriaCommand ??
                  (getSntByCriteriaCommand = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;
                      LoadMsg = "Загрузка СНТ..";
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      Task.Factory.StartNew(() =>
                      {
                          Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Отправка запроса к ИСЭСФ..";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                              sourceSntList = LoadSnts();
                          }
                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Обработка результата(этап 1)";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                              FillCollection<MySntInfo>(FiltredSntCollection, sourceSntList);
                          }
                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Обработка результата(этап 2)";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                              // RefilterSnt clears FiltredSntCollection and rebuilds it, so the
                              // fill just above is replaced by the filtered subset.
                              RefilterSnt();
                          }
                          DataGridTitle = "Информация о СНТ";
                          IsVisibleSnt = true;
                          if (!token.IsCancellationRequested)
                          {
                              LoadMsg = "Загрузка завершена";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                          }
                          else
                          {
                              LoadMsg = "Загрузка отменена";
                              SessionDataManagerFacade.WriteLog(LoadMsg);
                          }
                          IsLoading = false;
                      }, token);
                  }));
            }
        }
        public RelayCommand GetUFormsByCriteriaCommand
        {
            get
            {
                // Loads the form journal in one step with no stage checks. LoadUForms queries from
                // DateFrom, and RefilterUForm applies both date bounds. The new token is read only
                // inside RefilterUForm.
                return getUFormsByCriteriaCommand ??
                  (getUFormsByCriteriaCommand = new RelayCommand((obj) =>
                  {
                      if (IsLoading) return;
                      IsLoading = true;
                      LoadMsg = "Загрузка Журнала форм..";
                      cancelTokenSource = new CancellationTokenSource();
                      token = cancelTokenSource.Token;
                      Task.Factory.StartNew(() =>
                      {
                          Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                          // Each run replaces sourceUFormList. If the query fails, the list
                          // becomes empty and the refilter clears the grid.
                          sourceUFormList = LoadUForms();
                          RefilterUForm();
                          DataGridTitle = "Журнал форм";
                          IsVisibleUForm = true;
                          LoadMsg = "Загрузка завершена";
                          IsLoading = false;
                      }, token);
                  }));
            }
        }
        public RelayCommand CreateFixedInvoiceCommand
        {
            get
            {
                // Turns the selected invoice in place into a fixed invoice and opens an editor for
                // it. CanExecute needs a selection whose CanCreateFixedInvoice is true. The
                // partner is filled on the calling thread the first time only, guarded by
                // IsDetalized, before the background task rewrites the invoice.
                return createFixedInvoiceCommand ??
                  (createFixedInvoiceCommand = new RelayCommand((obj) =>
                  {
                      if (SelectedInvoice != null)
                          if (!IsLoading)
                          {
                              IsLoading = true;
                              LoadMsg = "Формирование исправленной ..";
                              // The selection is registered with SessionDataManagerFacade before
                              // the rewrite below.
                              SessionDataManagerFacade.setSelectedMyInvoiceInfo(SelectedInvoice);
                              cancelTokenSource = new CancellationTokenSource();
                              token = cancelTokenSource.Token;
                              if (!SelectedInvoice.IsDetalized)
                              {
                                  SessionDataManagerFacade.FillPartner(SelectedInvoice);
                                  SelectedInvoice.IsDetalized = true;
                              }

                              Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // relatedInvoice records the original registration number, input
                              // date and number, so the new document points back at the invoice it
                              // corrects. These values must be copied before num, date and
                              // registrationNumber are overwritten below.
                              SelectedInvoice.Invoice.relatedInvoice = new RelatedInvoice();
                              SelectedInvoice.Invoice.relatedInvoice.registrationNumber = SelectedInvoice.registrationNumber;
                              SelectedInvoice.Invoice.relatedInvoice.date = SelectedInvoice.inputDate.ToString("dd.MM.yyyy");
                              SelectedInvoice.Invoice.relatedInvoice.num = SelectedInvoice.Invoice.num;
                              // The invoice is dated today as a dd.MM.yyyy string.
                              SelectedInvoice.Invoice.date = DateTime.Now.ToString("dd.MM.yyyy");
                              SelectedInvoice.IsNewInvoice = true;
                              SelectedInvoice.Invoice.invoiceType = InvoiceType.FIXED_INVOICE;
                              SelectedInvoice.Invoice.num = SelectedInvoice.Invoice.num;
                              // A two-digit suffix is appended, chosen by IsOnSnt. A number 123
                              // becomes 12313 when IsOnSnt is true and 12303 otherwise.
                              SelectedInvoice.Invoice.num += SelectedInvoice.IsOnSnt ? "13" : "03";
                              // The registration number is cleared, so the original one is kept
                              // only in relatedInvoice.
                              SelectedInvoice.registrationNumber = string.Empty;
                              // The completion handler is attached to the Notify event of the view
                              // model that CreatInvoiceVievModel returns. IsLoading is not reset
                              // anywhere in this command.
                              CreatInvoiceVievModel(SelectedInvoice).Notify += CreateInvoiceVievModelComplete_Notify;
                          }, token);
                          }

                  }, (obj) => (SelectedInvoice != null) && SelectedInvoice.CanCreateFixedInvoice));
            }
        }
        public RelayCommand CreateAdditionalInvoiceCommand
        {
            get
            {
                // Performs the same in-place rewrite as the fixed-invoice command, but produces an
                // additional invoice with a newly obtained number instead of the original one.
                // CanExecute needs a selection whose CanCreateAdditionalInvoice is true.
                return createAdditionalInvoiceCommand ??
                  (createAdditionalInvoiceCommand = new RelayCommand((obj) =>
                  {
                      if (SelectedInvoice != null)
                          if (!IsLoading)
                          {
                              IsLoading = true;
                              LoadMsg = "Формирование dopolnitelnoy ..";
                              SessionDataManagerFacade.setSelectedMyInvoiceInfo(SelectedInvoice);
                              cancelTokenSource = new CancellationTokenSource();
                              token = cancelTokenSource.Token;
                              if (!SelectedInvoice.IsDetalized)
                              {
                                  SessionDataManagerFacade.FillPartner(SelectedInvoice);
                                  SelectedInvoice.IsDetalized = true;
                              }
                              Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              SelectedInvoice.Invoice.relatedInvoice = new RelatedInvoice();
                              SelectedInvoice.Invoice.relatedInvoice.registrationNumber = SelectedInvoice.registrationNumber;
                              SelectedInvoice.Invoice.relatedInvoice.date = SelectedInvoice.inputDate.ToString("dd.MM.yyyy");
                              SelectedInvoice.Invoice.relatedInvoice.num = SelectedInvoice.Invoice.num;
                              SelectedInvoice.Invoice.date = DateTime.Now.ToString("dd.MM.yyyy");
                              SelectedInvoice.IsNewInvoice = true;
                              SelectedInvoice.Invoice.invoiceType = InvoiceType.ADDITIONAL_INVOICE;
                              // The new number comes from
                              // InvoiceKZDocumentsInfoRow.GetMaxAdditionalInvoiceDocNumber for the
                              // selection's whNumber and IsOnSnt and is formatted by
                              // FormatInvoiceNumber. relatedInvoice.num above still holds the
                              // original number because it was copied first.
                              SelectedInvoice.Invoice.num = FormatInvoiceNumber(InvoiceKZDocumentsInfoRow.GetMaxAdditionalInvoiceDocNumber(SelectedInvoice.whNumber, 2, SelectedInvoice.IsOnSnt));
                              // Suffix 12 is appended when IsOnSnt is true and 02 otherwise, so a
                              // formatted number X becomes X12 or X02.
                              SelectedInvoice.Invoice.num += SelectedInvoice.IsOnSnt ? "12" : "02";
                              SelectedInvoice.registrationNumber = string.Empty;
                              CreatInvoiceVievModel(SelectedInvoice).Notify += CreateInvoiceVievModelComplete_Notify;
                          }, token);
                          }

                  }, (obj) => (SelectedInvoice != null && SelectedInvoice.CanCreateAdditionalInvoice)));
            }
        }
        public RelayCommand CreateFixedSntCommand
        {
            get
            {
                // Rewrites the selected SNT in place into a fixed SNT and opens the SNT editor.
                // The command has no CanExecute predicate, so the null check on SelectedSnt is the
                // only guard on the selection.
                return createFixedSntCommand ??
                  (createFixedSntCommand = new RelayCommand((obj) =>
                  {
                      if (SelectedSnt != null)
                          if (!IsLoading)
                          {
                              IsLoading = true;
                              LoadMsg = "Формирование исправленной СНТ..";
                              SessionDataManagerFacade.setSelectedMySntInfo(SelectedSnt);
                              // A fixed SNT loads all product sets and the partner, as the return
                              // below does.
                              if (!SelectedSnt.IsDetalized)
                              {
                                  SessionDataManagerFacade.FillWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillAlcoholWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillOilWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillBiofuelWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillTobaccoWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillOtherProductWithDigitalMarkWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillExportControWhProductSet(SelectedSnt);
                                  SessionDataManagerFacade.FillPartner(SelectedSnt);
                                  SelectedSnt.IsDetalized = true;
                              }
                              // The token is created after the synchronous product-set loading, so
                              // that loading cannot be cancelled through it.
                              cancelTokenSource = new CancellationTokenSource();
                              token = cancelTokenSource.Token;

                              Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              // relatedRegistrationNumber is set to the original registration
                              // number, linking back to it. Unlike the invoice path, the
                              // selection's own registrationNumber is not cleared.
                              SelectedSnt.Snt.relatedRegistrationNumber = SelectedSnt.registrationNumber;
                              SelectedSnt.Snt.sntType = SntType.FIXED_SNT;
                              SelectedSnt.Snt.date = DateTime.Now.ToString("dd.MM.yyyy");
                              SelectedSnt.IsNewSnt = true;
                              // Suffix 30 is appended to the existing number, so 456 becomes
                              // 45630.
                              SelectedSnt.Snt.number += "30";
                              // The completion handler is attached to the Notify event of the SNT
                              // view model. IsLoading is not reset in this command.
                              CreatSntVievModel(SelectedSnt, false).Notify += CreateSntVievModelComplete_Notify;
                          }, token);
                          }

                  }));
            }
        }
        public RelayCommand CreateReturnedSntCommand
        {
            get
            {
                // Rewrites the selected SNT in place into a returned SNT and sets its direction to
                // OUTBOUND. The old consignor becomes the consignee, the consignor is cleared, and
                // the seller and customer swap places. The execute body does not check SelectedSnt
                // for null and relies on the CanExecute predicate below, which requires a
                // selection.
                return createReturnedSntCommand ??
                  (createReturnedSntCommand = new RelayCommand((obj) =>
                  {

                      if (!IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Формирование возваратной СНТ..";
                          SessionDataManagerFacade.setSelectedMySntInfo(SelectedSnt);
                          // Detail loading is the same as in the fixed-SNT path and is skipped
                          // once IsDetalized is set, so a second correction of the same object
                          // does not load again.
                          if (!SelectedSnt.IsDetalized)
                          {
                              SessionDataManagerFacade.FillWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillAlcoholWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillOilWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillBiofuelWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillTobaccoWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillOtherProductWithDigitalMarkWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillExportControWhProductSet(SelectedSnt);
                              SessionDataManagerFacade.FillPartner(SelectedSnt);
                              SelectedSnt.IsDetalized = true;
                          }
                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          Task.Factory.StartNew(() =>
                      {
                          Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                          SelectedSnt.Snt.relatedRegistrationNumber = SelectedSnt.registrationNumber;
                          SelectedSnt.Snt.date = DateTime.Now.ToString("dd.MM.yyyy");
                          // The document date and the shipping date are both set to today as
                          // dd.MM.yyyy strings.
                          SelectedSnt.Snt.shippingDate = DateTime.Now.ToString("dd.MM.yyyy");
                          selectedSnt.Snt.sntType = SntType.RETURNED_SNT;
                          selectedSnt.IsNewSnt = true;
                          // Suffix 20 is appended to the existing number, so 456 becomes 45620.
                          SelectedSnt.Snt.number += "20";

                          // Clones are taken before any reassignment, so the swaps below read the
                          // original parties and not objects that have already been overwritten.
                          SntConsignorV1 consignor_old = selectedSnt.Snt.consignor.Clone();
                          SntConsigneeV1 consignee_old = selectedSnt.Snt.consignee.Clone();

                          // The old consignor, converted with ToConsignee, becomes the consignee,
                          // and the consignor is set to null instead of taking the old consignee.
                          selectedSnt.Snt.consignee = consignor_old.ToConsignee();
                          selectedSnt.Snt.consignor = null;

                          SntCustomerV1 customer_old = selectedSnt.Snt.customer.Clone();
                          SntSellerV1 seller_old = selectedSnt.Snt.seller.Clone();
                          // The old seller becomes the customer through ToCustomer, and the old
                          // customer becomes the seller through ToSeller.
                          selectedSnt.Snt.customer = seller_old.ToCustomer();
                          selectedSnt.Snt.seller = customer_old.ToSeller();
                          // The returned SNT is set to OUTBOUND whatever direction the original
                          // had.
                          selectedSnt.direction = SntDirection.OUTBOUND;
                          CreatSntVievModel(selectedSnt, false).Notify += CreateSntVievModelComplete_Notify;
                      }, token);
                      }

                  }, (obj) =>
                  {
                      // Allowed only for a primary or fixed SNT. An inbound one qualifies at once.
                      // An outbound one qualifies only if one of its customer statuses is checked
                      // and has type RETAIL or INDIVIDUAL. Example: an outbound primary SNT whose
                      // customer has only an unchecked RETAIL status gives false.
                      if (SelectedSnt != null && (SelectedSnt.Snt.sntType == SntType.PRIMARY_SNT || SelectedSnt.Snt.sntType == SntType.FIXED_SNT) && (SelectedSnt.direction == SntDirection.INBOUND
                          || ((SelectedSnt.direction == SntDirection.OUTBOUND) && SelectedSnt.Snt.customer.statuses.Any((s) => (((SntCustomerTypeV1)s.type == SntCustomerTypeV1.RETAIL) || ((SntCustomerTypeV1)s.type == SntCustomerTypeV1.INDIVIDUAL)) && s.isChecked)))) return true;
                      return false;
                  }));
            }
        }
    }
}
