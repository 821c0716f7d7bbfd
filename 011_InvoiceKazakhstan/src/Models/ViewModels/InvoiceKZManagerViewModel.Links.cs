/*
 * Lets the user link electronic invoices (ЭСФ) and SNT documents to warehouse sales or deliveries,
 * remove those links, adjust declaration stock balances from a linked invoice, and open the
 * dialogs reached from the header and list double-clicks. Each command is built once, checks
 * IsLoading so that no second operation starts while one runs, and then does its work in one of
 * two ways: directly on the calling thread around a modal dialog, or in a background task that
 * reads SelectedSnt or SelectedInvoice. A link writes an InvoiceKZDocumentsInfoRow and stores the
 * warehouse number in whNumber. Whether whNumber is empty decides which of the link and unlink
 * commands are enabled. Sales links get the number by parsing the document number. Delivery links
 * get it from an operation chosen in SelectOperationWindow.
 */
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
using InvoiceKazakhstan.SntWebService;
using InvoiceKazakhstan.TaxpayerStoreWebService;
using InvoiceKazakhstan.UserControls;
using InvoiceKazakhstan.VstoreBalanceWebService;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel : INotifyPropertyChanged
    {
        #region SalesMethods

        /// <summary>
        /// Links the selected SNT to a sale whose number is taken from the SNT number itself. It
        /// can run only while the SNT has no whNumber, so an SNT that is already linked must be
        /// unlinked first.
        /// </summary>
        public RelayCommand LinkSntToSaleCommand
        {
            get
            {
                // The command is built on the first read and reused after that, so every binding
                // to this property shares one RelayCommand instance.
                return linkSntToSaleCommand ??
                  (linkSntToSaleCommand = new RelayCommand(obj =>
                  {
                      // IsLoading works as a re-entry guard: a second click during the background
                      // work is ignored even if the button still looks enabled.
                      if (selectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Привязка СНТ к продаже..";

                          // A new token source replaces the shared cancelTokenSource/token pair
                          // each time a command starts background work, so the pair always belongs
                          // to the most recently started task.
                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          // The parsing and database work run off the UI thread. IsLoading is
                          // cleared at the end of the task, or at the early return when no sale
                          // number can be parsed.
                          var task = Task.Factory.StartNew(() =>
                          {
                              // DateTime.Parse below reads the document date with the thread's
                              // current culture, so this assignment decides which date format is
                              // accepted on this worker thread.
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              // cut to 10+ numbers, drop zeros from start
                              Regex rx = new Regex(@"^\d{16}\d{2,}$");
                              // The regex above matches only strings of 18 or more characters, all
                              // of them digits.
                              string parsedSntNumber = string.Empty;

                              // For a number matching the regex, only the ten characters at
                              // indexes 6 to 15 are kept. Any zeros before the first non-zero
                              // digit in that window are dropped, and zeros after it are kept.
                              // Example: "123456" + "0000012345" + "67" gives "12345", and a
                              // window of "0010200000" gives "10200000".
                              if (rx.IsMatch(SelectedSnt.Snt.number))
                              {
                                  // The flag stays true only until the first non-zero digit is
                                  // copied. After that, every character is appended, zeros
                                  // included.
                                  bool isFirstZerro = true;
                                  // The bounds 6 and 16 need the string to be at least 16
                                  // characters long, and the regex match guarantees that.
                                  for (int i = 6; i < 16; i++)
                                  {
                                      // remove first zerro
                                      if (SelectedSnt.Snt.number[i] != '0' || !isFirstZerro)
                                      {
                                          parsedSntNumber += SelectedSnt.Snt.number[i].ToString();
                                          isFirstZerro = false;
                                      }
                                  }
                              }
                              else
                              {
                                  // Any other format contributes its leading run of digits:
                                  // "4521/A" gives "4521". A number that starts with a non-digit
                                  // gives an empty string, which the TryParse check below rejects.
                                  parsedSntNumber = new string(SelectedSnt.Snt.number.TakeWhile(char.IsDigit).ToArray());
                              }

                              // A number whose digits name no sale (none, or more than an int
                              // holds) links nothing.
                              if (!Int32.TryParse(parsedSntNumber, out _))
                              {
                                  IsLoading = false;
                                  SessionDataManagerFacade.ShowMessage("Номер СНТ не содержит номера продажи");
                                  return;
                              }

                              // The code 2 passed here is the same document type that the insert
                              // below stores as the row's second argument, and the delivery
                              // commands use 1 instead. If a row already exists for this
                              // registration number, type and session TIN, it is passed to
                              // MarkDocumentAsDeleted with false rather than inserted again.
                              if (InvoiceKZDocumentsInfoRow.HasDocument(SelectedSnt.registrationNumber, 2, SessionDataManagerFacade.getSessionTin()))
                              {
                                  InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedSnt.registrationNumber, SessionDataManagerFacade.getSessionTin(), false);
                              }
                              else
                              {
                                  // The first argument is 0, the sale number parsed above is
                                  // stored as an int, and the SNT type is reduced to two flags,
                                  // fixed and returned. The invoice commands fill the two slots in
                                  // between instead. The date string is parsed with the worker
                                  // thread's culture set above.
                                  InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(
                                      0, 2, Int32.Parse(parsedSntNumber), SelectedSnt.sntId.ToString(),
                                      SelectedSnt.registrationNumber, SelectedSnt.Snt.number,
                                      SelectedSnt.Snt.sntType == ENUMs.SntType.FIXED_SNT,
                                      false, false, SelectedSnt.Snt.sntType == ENUMs.SntType.RETURNED_SNT,
                                      SelectedSnt.status == SntStatus.CANCELED,
                                      DateTime.Parse(SelectedSnt.Snt.date), SessionDataManagerFacade.getSessionTin(), false));
                              }

                              // Setting whNumber is what marks the SNT as linked in the UI. It
                              // disables this command and enables UnlinkSntFromSaleCommand, since
                              // both command predicates test this field.
                              SelectedSnt.whNumber = parsedSntNumber;

                              IsLoading = false;
                          }, token);
                      }
                  }, obj => selectedSnt != null && string.IsNullOrEmpty(selectedSnt.whNumber)));
            }
        }

        /// <summary>
        /// Does the same as LinkSntToSaleCommand but for the selected invoice: it parses
        /// Invoice.num and stores invoice-specific flags for fixed and additional invoices, plus
        /// the canceled status.
        /// </summary>
        public RelayCommand LinkEsfToSaleCommand
        {
            get
            {
                return linkEsfToSaleCommand ??
                  (linkEsfToSaleCommand = new RelayCommand(obj =>
                  {
                      if (selectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Привязка ЭСФ к продаже..";

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              // cut to 10+ numbers, drop zeros from start
                              Regex rx = new Regex(@"^\d{16}\d{2,}$");
                              string parsedInvoiceNumber = string.Empty;

                              // The same 18-digit rule applies here: characters 6 to 15 are kept,
                              // without their leading zeros. A 20-digit number such as
                              // "11111100000987654322" gives "987654".
                              if (rx.IsMatch(SelectedInvoice.Invoice.num))
                              {
                                  bool isFirstZerro = true;
                                  for (int i = 6; i < 16; i++)
                                  {
                                      // remove first zerro
                                      if (SelectedInvoice.Invoice.num[i] != '0' || !isFirstZerro)
                                      {
                                          parsedInvoiceNumber += SelectedInvoice.Invoice.num[i].ToString();
                                          isFirstZerro = false;
                                      }
                                  }
                              }
                              else
                              {
                                  parsedInvoiceNumber = new string(SelectedInvoice.Invoice.num.TakeWhile(char.IsDigit).ToArray());
                              }

                              // Both an empty result and a digit run above 2147483647 fail here.
                              // For example, a window of "3000000000" gives ten digits that are
                              // too large for an int, so the user gets a message instead of a
                              // link.
                              if (!Int32.TryParse(parsedInvoiceNumber, out _))
                              {
                                  IsLoading = false;
                                  SessionDataManagerFacade.ShowMessage("Номер ЭСФ не содержит номера продажи");
                                  return;
                              }

                              // When this check and the call below take the existing-row branch,
                              // no new number is written to the row. Only whNumber on the
                              // in-memory invoice is updated further down.
                              if (InvoiceKZDocumentsInfoRow.HasDocument(SelectedInvoice.registrationNumber, 2,SessionDataManagerFacade.getSessionTin()))
                              {
                                  InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedInvoice.registrationNumber, SessionDataManagerFacade.getSessionTin(), false);
                              }
                              else
                              {
                                  InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(
                                      0, 2, Int32.Parse(parsedInvoiceNumber), SelectedInvoice.invoiceId.ToString(),
                                      SelectedInvoice.registrationNumber, SelectedInvoice.Invoice.num,
                                      SelectedInvoice.Invoice.invoiceType == ENUMs.InvoiceType.FIXED_INVOICE,
                                      SelectedInvoice.Invoice.invoiceType == ENUMs.InvoiceType.ADDITIONAL_INVOICE,
                                      false, false, SelectedInvoice.invoiceStatus == InvoiceStatus.CANCELED,
                                      DateTime.Parse(SelectedInvoice.Invoice.date), SessionDataManagerFacade.getSessionTin(), false));
                              }

                              // A non-empty whNumber enables UnlinkEsfFromSaleCommand,
                              // WriteOffDeclarationInfoCommand and AddDeclarationInfoCommand, all
                              // of which require it.
                              SelectedInvoice.whNumber = parsedInvoiceNumber;

                               IsLoading = false;
                          }, token);
                      }
                  }, obj => SelectedInvoice != null && string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }

        /// <summary>
        /// Removes the sale link from the selected SNT on the calling thread, with no background
        /// task. It can run only when whNumber is non-empty.
        /// </summary>
        public RelayCommand UnlinkSntFromSaleCommand
        {
            get
            {
                return unlinkSntFromSaleCommand ??
                  (unlinkSntFromSaleCommand = new RelayCommand(obj =>
                  {
                      // IsLoading is set and cleared around synchronous work in this method, so it
                      // only blocks other commands for the duration of this call.
                      if (SelectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Отвязка СНТ от продажи..";

                          // delete
                          InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(selectedSnt.registrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                          // Clearing whNumber switches the enabled state back, so the link
                          // commands become available again for this SNT.
                          SelectedSnt.whNumber = string.Empty;

                          IsLoading = false;
                      }
                  }, obj => selectedSnt != null && !string.IsNullOrEmpty(selectedSnt.whNumber)));
            }
        }

        /// <summary>
        /// Invoice version of UnlinkSntFromSaleCommand: it marks the row for the invoice's
        /// registration number and clears the in-memory link.
        /// </summary>
        public RelayCommand UnlinkEsfFromSaleCommand
        {
            get
            {
                return unlinkEsfFromSaleCommand ??
                  (unlinkEsfFromSaleCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Отвязка ЭСФ от продажи..";

                          // The flag passed is true, while the link commands pass false to this
                          // same method for an existing row.
                          InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedInvoice.registrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                          SelectedInvoice.whNumber = string.Empty;

                          IsLoading = false;
                      }
                  }, obj => SelectedInvoice != null && !string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }

        /// <summary>
        /// Lowers declaration stock balances by the quantities on the selected, already linked
        /// invoice. It is enabled only while whNumber is set.
        /// </summary>
        public RelayCommand WriteOffDeclarationInfoCommand
        {
            get
            {
                return writeOffDeclarationInfoCommand ??
                  (writeOffDeclarationInfoCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          // It goes on only for invoices whose deliveryDocNum is exactly "NON
                          // SNT". For any other value it returns before IsLoading is set, so
                          // nothing is shown or changed.
                          if(selectedInvoice.Invoice.deliveryDocNum != "NON SNT")
                          {
                              return;
                          }

                          IsLoading = true;
                          LoadMsg = "Актуализация остатков..";
                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;
                          Task task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // This counter counts only the declaration rows that were actually
                              // updated. Skipped products and products that threw an exception are
                              // not included.
                              int count = 0;

                              foreach (var product in SelectedInvoice.Invoice.productSet.products)
                              {
                                  try
                                  {
                                      // Trim throws on a null declaration field. The catch below
                                      // then skips just that product and the loop continues.
                                      string DeclarationNumber = product.productDeclaration.Trim();
                                      string ProductNumberInDeclaration = product.productNumberInDeclaration.Trim();
                                      if (string.IsNullOrEmpty(DeclarationNumber) ||
                                          string.IsNullOrEmpty(ProductNumberInDeclaration))
                                      {
                                          continue;
                                      }

                                      // The row is looked up by declaration number and product
                                      // position within the declaration.
                                      var declInfoRow = InvoiceKZDeclarationInfoRow.GetDeclrationInfoRow(DeclarationNumber, ProductNumberInDeclaration);
                                      // A GoodId of 0 is treated as "no balance row for this
                                      // declaration line", so that product is skipped and not
                                      // counted.
                                      if(declInfoRow.GoodId == 0)
                                      {
                                          continue;
                                      }
                                      // The quantity is parsed with the culture set at the top of
                                      // the task, so the decimal separator expected depends on it.
                                      double quantity = Double.Parse(product.quantity);
                                      // The balance is clamped so it never goes negative. Qtty 10
                                      // minus quantity 3 gives 7, and Qtty 5 minus quantity 8
                                      // gives 0, not -3.
                                      double newVal = 
                                          (declInfoRow.Qtty < quantity) ?
                                          0 : (declInfoRow.Qtty - quantity);

                                      InvoiceKZDeclarationInfoRow.UpdateDeclarationInfoQtty(
                                          declInfoRow.GoodId, declInfoRow.DeclarationNumberForSnt, 
                                          declInfoRow.ProductNumberInDeclaration, newVal);
                                      // The count goes up only after the update call returns. If
                                      // the update throws, the exception is caught below and this
                                      // product is not counted.
                                      count++;


                                  }
                                  catch (Exception ex)
                                  {
                                  }
                              }

                              // The summary is shown even when the count is 0, for example when no
                              // product carried a declaration or every product failed.
                              SessionDataManagerFacade.ShowMessage($"Информация обновлена\nКоличество измененных остатков: {count}");
                              IsLoading = false;
                          }, token);
                      }
                  }, obj => SelectedInvoice != null && !string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }
        
        /// <summary>
        /// Adds the invoice's product quantities to the declaration stock balances. It creates
        /// missing balance rows, and it reports every product it examined.
        /// </summary>
        public RelayCommand AddDeclarationInfoCommand
        {
            get
            {
                return addDeclarationInfoCommand ??
                  (addDeclarationInfoCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Актуализация остатков..";
                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;
                          Task task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // Despite its name, this string collects one report line per product
                              // that gets as far as the line-building step, whether or not its
                              // balance is later changed.
                              string exceptionMsg = string.Empty;

                              foreach (var product in SelectedInvoice.Invoice.productSet.products)
                              {
                                  try
                                  {
                                      string DeclarationNumber = product.productDeclaration.Trim();
                                      string ProductNumberInDeclaration = product.productNumberInDeclaration.Trim();
                                      // A GoodId already set on the product, for example by the
                                      // double-click detailing below, is used first. Lookups by
                                      // name and then by alias run only while the id is still 0.
                                      int GoodId = product.GoodId;
                                      if(GoodId == 0)
                                      {
                                          GoodId = SessionDataManagerFacade.getGoodIdByName(product.description);
                                      }
                                      if (GoodId == 0)
                                      {
                                          GoodId = SessionDataManagerFacade.getGoodIdByAlias(product.description);
                                      }
                                      // A quantity that cannot be parsed throws here, before the
                                      // report line is built, so that product is missing from the
                                      // message as well as from the balances.
                                      double quantity = Double.Parse(product.quantity);
                                      
                                      // The line is appended before the GoodId and declaration
                                      // checks below, so products that are then skipped still show
                                      // up, with GoodID(0) or an empty declaration part.
                                      exceptionMsg += $"{product.description}: GoodID({GoodId})," +
                                          "Declaration(" +
                                          $"{DeclarationNumber}-{ProductNumberInDeclaration}),Quantity({quantity})\n";
                                      // Without a matched good, no row can be inserted or updated,
                                      // so the product is only reported.
                                      if (GoodId == 0)
                                      {
                                          continue;
                                      }
                                      if (string.IsNullOrEmpty(DeclarationNumber) ||
                                          string.IsNullOrEmpty(ProductNumberInDeclaration))
                                      {
                                          continue;
                                      }


                                      var declInfoRow = InvoiceKZDeclarationInfoRow.GetDeclrationInfoRow(DeclarationNumber, ProductNumberInDeclaration);
                                      // An Id of 0 means the lookup found no row. A new row is
                                      // then inserted with this product's quantity as its starting
                                      // balance.
                                      if (declInfoRow.Id == 0)
                                      {
                                          InvoiceKZDeclarationInfoRow.InsertDeclrationInfoList(GoodId,
                                            DeclarationNumber, ProductNumberInDeclaration, quantity);
                                      }
                                      else
                                      {
                                          // For an existing row, the quantity is added to it: Qtty
                                          // 4 plus quantity 6 stores 10. Unlike the write-off, no
                                          // upper bound or clamping is applied.
                                          double newVal = declInfoRow.Qtty + quantity;
                                          InvoiceKZDeclarationInfoRow.UpdateDeclarationInfoQtty(
                                              declInfoRow.GoodId, declInfoRow.DeclarationNumberForSnt,
                                              declInfoRow.ProductNumberInDeclaration, newVal);
                                      }

                                  }
                                  catch (Exception ex)
                                  {
                                  }
                              }

                              // The collected report is shown as the message. For an invoice with
                              // no products it is an empty string.
                              SessionDataManagerFacade.ShowMessage(exceptionMsg);

                              IsLoading = false;
                          }, token);
                      }
                  }, obj => SelectedInvoice != null && !string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }

        #endregion


        #region DeliveryMethods

        /// <summary>
        /// Links the selected SNT to a delivery operation that the user picks in a modal dialog.
        /// The warehouse number then comes from that operation instead of being parsed from the SNT
        /// number.
        /// </summary>
        public RelayCommand LinkSntToDeliveryCommand
        {
            get
            {
                return linkSntToDeliveryCommand ??
                  (linkSntToDeliveryCommand = new RelayCommand(obj =>
                  {
                      if (selectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Привязка СНТ к поставке..";

                            // for links
                            int operType = 1;

                          // The dialog receives the operation type 1, the same value later used in
                          // HasDocument and stored in the inserted row.
                          SelectOperationWindow dialog = new SelectOperationWindow(operType);
                          dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;

                          // The stored selection is cleared before the dialog opens. If the dialog
                          // closes without a choice, the task below then sees null and not an
                          // operation picked earlier.
                          SessionDataManagerFacade.SetSelectedMyOperationInfo(null);

                          // ShowDialog blocks the UI thread until the user closes the window, so
                          // the background task below starts only after a choice has been made or
                          // abandoned.
                          dialog.ShowDialog();

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // The selection made inside the dialog is read back through the
                              // facade on the worker thread.
                              var selectedOperation = SessionDataManagerFacade.GetSelectedMyOperationInfo();

                              // When nothing was chosen, no row is written and whNumber stays
                              // empty, so only IsLoading is reset.
                              if (selectedOperation != null)
                              {
                                  // The operation's Acct value becomes the warehouse number. It is
                                  // stored as a string in whNumber and parsed back to an int for
                                  // the database row.
                                  string whNum = selectedOperation.Acct.ToString();
                                  if (InvoiceKZDocumentsInfoRow.HasDocument(SelectedSnt.registrationNumber, operType, SessionDataManagerFacade.getSessionTin()))
                                  {
                                      InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedSnt.registrationNumber, SessionDataManagerFacade.getSessionTin(), false);
                                  }
                                  else
                                  {
                                      // The arguments are the same as in the sale link, except
                                      // that the type is operType 1 and the number comes from
                                      // Acct.
                                      InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(
                                          0, operType, Int32.Parse(whNum), SelectedSnt.sntId.ToString(),
                                          SelectedSnt.registrationNumber, SelectedSnt.Snt.number,
                                          SelectedSnt.Snt.sntType == ENUMs.SntType.FIXED_SNT,
                                          false, false, SelectedSnt.Snt.sntType == ENUMs.SntType.RETURNED_SNT,
                                          SelectedSnt.status == SntStatus.CANCELED,
                                          DateTime.Parse(SelectedSnt.Snt.date), SessionDataManagerFacade.getSessionTin(), false));
                                  }

                                  // After this, LinkSntToDeliveryCommand is disabled and the
                                  // unlink commands are enabled for this SNT.
                                  SelectedSnt.whNumber = whNum;
                              }

                              // IsLoading is cleared whether or not an operation was chosen.
                              IsLoading = false;
                          }, token);
                      }
                  }, obj => selectedSnt != null && string.IsNullOrEmpty(selectedSnt.whNumber)));
            }
        }

        /// <summary>
        /// Invoice version of LinkSntToDeliveryCommand: the operation is chosen the same way, and
        /// the row carries invoice flags and Invoice.num.
        /// </summary>
        public RelayCommand LinkEsfToDeliveryCommand
        {
            get
            {
                return linkEsfToDeliveryCommand ??
                  (linkEsfToDeliveryCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Привязка ЭСФ к поставке..";

                          // for links
                          int operType = 1;
                          SelectOperationWindow dialog = new SelectOperationWindow(operType);
                          dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;

                          // The shared selection is reset before the dialog opens, for the same
                          // reason as in the SNT version: a cancelled dialog must leave nothing
                          // behind for the task to read.
                          SessionDataManagerFacade.SetSelectedMyOperationInfo(null);

                          dialog.ShowDialog();

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              var selectedOperation = SessionDataManagerFacade.GetSelectedMyOperationInfo();

                              if (selectedOperation != null)
                              {
                                  // If Acct does not fit in an int, the Int32.Parse below throws
                                  // inside the task, and the code after it, including the
                                  // IsLoading reset, does not run.
                                  string whNum = selectedOperation.Acct.ToString();
                                  if (InvoiceKZDocumentsInfoRow.HasDocument(SelectedInvoice.registrationNumber, operType, SessionDataManagerFacade.getSessionTin()))
                                  {
                                      InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedInvoice.registrationNumber, SessionDataManagerFacade.getSessionTin(), false);
                                  }
                                  else
                                  {
                                      InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(
                                          0, operType, Int32.Parse(whNum), SelectedInvoice.invoiceId.ToString(),
                                          SelectedInvoice.registrationNumber, SelectedInvoice.Invoice.num,
                                          SelectedInvoice.Invoice.invoiceType == ENUMs.InvoiceType.FIXED_INVOICE,
                                          SelectedInvoice.Invoice.invoiceType == ENUMs.InvoiceType.ADDITIONAL_INVOICE,
                                          false, false, SelectedInvoice.invoiceStatus == InvoiceStatus.CANCELED,
                                          DateTime.Parse(SelectedInvoice.Invoice.date), SessionDataManagerFacade.getSessionTin(), false));
                                  }

                                  SelectedInvoice.whNumber = whNum;
                              }

                              IsLoading = false;
                          }, token);
                      }
                  }, obj => SelectedInvoice != null && string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }

        /// <summary>
        /// Removes the delivery link from the selected SNT, synchronously. It makes the same call
        /// as the sale unlink, keyed only by registration number and session TIN.
        /// </summary>
        public RelayCommand UnlinkSntFromDeliveryCommand
        {
            get
            {
                return unlinkSntFromDeliveryCommand ??
                  (unlinkSntFromDeliveryCommand = new RelayCommand(obj =>
                  {
                      if (selectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Отвязка СНТ от поставки..";

                          // No document type is passed here, so the same call is made for a
                          // delivery link as for a sale link.
                          InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(selectedSnt.registrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                          SelectedSnt.whNumber = string.Empty;

                          IsLoading = false;
                      }
                  }, obj => selectedSnt != null && !string.IsNullOrEmpty(selectedSnt.whNumber)));
            }
        }

        /// <summary>
        /// Removes the delivery link from the selected invoice by marking its row with true and
        /// clearing whNumber.
        /// </summary>
        public RelayCommand UnlinkEsfFromDeliveryCommand
        {
            get
            {
                return unlinkEsfFromDeliveryCommand ??
                  (unlinkEsfFromDeliveryCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Отвязка ЭСФ от поставки..";

                          InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(SelectedInvoice.registrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                          SelectedInvoice.whNumber = string.Empty;

                          IsLoading = false;
                      }
                  }, obj => SelectedInvoice != null && !string.IsNullOrEmpty(SelectedInvoice.whNumber)));
            }
        }
        #endregion

        #region Header xD

        /// <summary>
        /// Opens the login window modally so the user can sign in again. IsLoading stays set while
        /// the window is open.
        /// </summary>
        public RelayCommand RelogCommand
        {
            get
            {
                return relogCommand ??
                  (relogCommand = new RelayCommand(obj =>
                  {
                      if (!IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Авторизация";

                          // The Loaded handler from the facade is attached before ShowDialog, so
                          // it runs when the window first loads.
                          LoginWindow dialog = new LoginWindow();
                          dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                          dialog.ShowDialog();

                          IsLoading = false;
                      }
                  }));
            }
        }

        /// <summary>
        /// Opens the goods dictionary window modally. IsLoading blocks other commands until the
        /// window is closed.
        /// </summary>
        public RelayCommand GetGoodsDictCommand
        {
            get
            {
                return getGoodsDictCommand ??
                  (getGoodsDictCommand = new RelayCommand(obj =>
                  {
                      if (!IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Работа со справочником товаров";

                          SelectGoodWindow2 dialog = new SelectGoodWindow2();
                          dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                          dialog.ShowDialog();

                          IsLoading = false;
                      }
                  }));
            }
        }

        /// <summary>
        /// Fetches the taxpayer store list and the current balances on a worker thread, then opens
        /// the store manager window on the UI thread.
        /// </summary>
        public RelayCommand GetStoreListCommand
        {
            get
            {
                return getStoreListCommand ??
                  (getStoreListCommand = new RelayCommand(obj =>
                  {
                      if (!IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Работа с Виртуальным складом";

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          Task task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // The response objects are created first and then replaced through
                              // the out parameters of the facade calls.
                              ListTaxpayerStoreResponse listTaxpayerStoreResponse = new ListTaxpayerStoreResponse();
                              TaxpayerStoreWebServiceOperationsFacade.getTaxpayerStoreList(out listTaxpayerStoreResponse);

                              BalanceQueryCurrentStatusResponse balanceQueryCurrentStatusResponse = new BalanceQueryCurrentStatusResponse();
                              // The two numbers are passed through to QueryCurrentStatus as given.
                              VstoreBalanceWebServiceOperationFacade.QueryCurrentStatus(out balanceQueryCurrentStatusResponse, 0, 1000000);

                              // The window has to be created on the UI thread, so this call hands
                              // the work over to the dispatcher, and IsLoading is cleared there.
                              CreateStoreWindow(listTaxpayerStoreResponse.taxpayerStoreList, balanceQueryCurrentStatusResponse.balances);
                          }, token);
                      }
                  }));
            }
        }

        /// <summary>
        /// Opens the store manager window on the dispatcher's thread and clears IsLoading once the
        /// window is closed. The window is filled from SessionDataManagerFacade.getStores after
        /// refreshStores, not from the two arrays passed in.
        /// </summary>
        public void CreateStoreWindow(TaxpayerStore[] taxpayerStoreList, Balance[] balances)
        {
            // Invoke is synchronous, so the calling worker thread waits here until the modal
            // window is closed.
            dispatcher.Invoke(new Action(() => {
                // The stores are refreshed right before they are read, so the window shows the
                // current store list.
                SessionDataManagerFacade.refreshStores();
                StoresManagerWindow storeDialog = new StoresManagerWindow(SessionDataManagerFacade.getStores());
                storeDialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                storeDialog.ShowDialog();
                // IsLoading is cleared only after ShowDialog returns, which keeps other commands
                // blocked while the store window is open.
                IsLoading = false;
            }));
        }

        /// <summary>
        /// Opens the selected invoice in its own view model. On the first open it fills in partner,
        /// goods matches, prices and warehouse products.
        /// </summary>
        public RelayCommand SelectedInvoiceDoubleClickCommand
        {
            get
            {
                return selectedInvoiceDoubleClickCommand ??
                  (selectedInvoiceDoubleClickCommand = new RelayCommand(obj =>
                  {
                      if (SelectedInvoice != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Формирование ..";

                          // Partners, goods and objects are reloaded first, so the matching below
                          // works against current data.
                          SessionDataManagerFacade.RefreshPartners();
                          SessionDataManagerFacade.RefreshGoods();
                          SessionDataManagerFacade.RefreshObjects();

                          // The invoice is also stored in the facade before detailing, so code
                          // that reads the selected invoice from there sees this one.
                          SessionDataManagerFacade.setSelectedMyInvoiceInfo(SelectedInvoice);

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          // Detailing runs once per invoice. IsDetalized is set after it, so later
                          // double-clicks reuse the filled data, and a product's GoodId is not
                          // looked up again.
                          if (!SelectedInvoice.IsDetalized)
                          {
                              SessionDataManagerFacade.FillPartner(SelectedInvoice);
                              foreach (ProductV2 product in SelectedInvoice.Invoice.productSet.products)
                              {
                                  // инфо
                                  int goodId = SessionDataManagerFacade.SearchInGoods(product);
                                  // A goodId above 0 means the product matched a known good, and
                                  // its outgoing price is copied. Otherwise, for example when the
                                  // result is 0, the price is set to 0.
                                  product.priceOut = goodId > 0 ? SessionDataManagerFacade.GetPriceOutByGoodId(goodId) : 0F;
                                  // The stored GoodId lets AddDeclarationInfoCommand skip its name
                                  // and alias lookups for this product.
                                  product.GoodId = goodId;
                                  product.IsContained = goodId > 0;
                              }

                              // The warehouse product set is filled after the per-product GoodId
                              // values are set.
                              SessionDataManagerFacade.FillWhProductSet(SelectedInvoice);

                              SelectedInvoice.IsDetalized = true;
                          }

                          // The view model is created on a worker thread. IsLoading is not cleared
                          // in this command, so it stays set until other code clears it, for
                          // example the Notify handler subscribed below.
                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              // The handler is attached after CreatInvoiceVievModel returns, on
                              // the same worker thread.
                              var invoiceVievModel = CreatInvoiceVievModel(SelectedInvoice);
                              invoiceVievModel.Notify += CreateInvoiceVievModelComplete_Notify;

                          }, token);
                      }
                  }));
            }
        }

        /// <summary>
        /// Opens the selected registered SNT in its view model. Existing SNTs are detailed once
        /// before that, including their partner and every special product category.
        /// </summary>
        public RelayCommand SelectedSntDoubleClickCommand
        {
            get
            {
                return selectedSntDoubleClickCommand ??
                  (selectedSntDoubleClickCommand = new RelayCommand(obj =>
                  {
                      if (selectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Обработка СНТ";

                          SessionDataManagerFacade.setSelectedMySntInfo(selectedSnt);

                          // New SNTs and SNTs already detailed skip filling. Only an existing,
                          // undetailed SNT gets its product sets and partner loaded.
                          if (!selectedSnt.IsNewSnt && !selectedSnt.IsDetalized)
                          {
                              // Each category of goods is filled through its own facade call:
                              // general, alcohol, oil, biofuel, tobacco, other digitally marked
                              // goods and export-controlled goods.
                              SessionDataManagerFacade.FillWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillAlcoholWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillOilWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillBiofuelWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillTobaccoWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillOtherProductWithDigitalMarkWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillExportControWhProductSet(selectedSnt);
                              SessionDataManagerFacade.FillPartner(selectedSnt);

                              // The flag stops the fill calls from running again on the next
                              // double-click.
                              selectedSnt.IsDetalized = true;
                          }

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              // The selection set above is checked again through the facade. Only
                              // if that check finds nothing is IsLoading cleared here. On the
                              // other path it stays set after the view model is created.
                              if (SessionDataManagerFacade.getSelectedMySntInfo() != null)
                              {
                                  // False is passed as the second argument, while the draft
                                  // command below passes true for the same method.
                                  var sntVievModel = CreatSntVievModel(selectedSnt, false);
                                  sntVievModel.Notify += CreateSntVievModelComplete_Notify;
                              }
                              else
                              {
                                  IsLoading = false;
                              }

                          }, token);
                      }
                  }));
            }
        }

        /// <summary>
        /// Opens the selected SNT as a draft: it is stored in the facade and passed to
        /// CreatSntVievModel with true, without the detailing that the non-draft command does.
        /// </summary>
        public RelayCommand SelectedSntDraftDoubleClickCommand
        {
            get
            {
                return selectedSntDraftDoubleClickCommand ??
                  (selectedSntDraftDoubleClickCommand = new RelayCommand(obj =>
                  {
                      if (selectedSnt != null && !IsLoading)
                      {
                          IsLoading = true;
                          LoadMsg = "Обработка СНТ";

                          // No fill calls are made before the view model is built. The SNT goes to
                          // CreatSntVievModel in its current state.
                          SessionDataManagerFacade.setSelectedMySntInfo(selectedSnt);

                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;

                          var task = Task.Factory.StartNew(() =>
                          {
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");

                              if (SessionDataManagerFacade.getSelectedMySntInfo() != null)
                              {
                                  // Notify gets the same completion handler as the non-draft SNT
                                  // command.
                                  var sntVievModel = CreatSntVievModel(selectedSnt, true);
                                  sntVievModel.Notify += CreateSntVievModelComplete_Notify;
                              }
                              else
                              {
                                  IsLoading = false;
                              }

                          }, token);
                      }
                  }));
            }
        }

        /// <summary>
        /// Opens the selected U-form in a modal manager window on the calling thread.
        /// </summary>
        public RelayCommand SelectedUFormDoubleClickCommand
        {
            get
            {
                return selectedUFormDoubleClickCommand ??
                  (selectedUFormDoubleClickCommand = new RelayCommand(obj =>
                  {
                      if (selectedUForm != null && !IsLoading)
                      {
                          // The view model is built around selectedUForm.UForm with IsSendable set
                          // to false.
                          UFormManagerViewModel uFormManagerVievModel = new UFormManagerViewModel(selectedUForm.UForm) { IsSendable = false };
                          UFormManagerWindow uFormManagerWindow = new UFormManagerWindow(uFormManagerVievModel);
                          uFormManagerWindow.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                          uFormManagerWindow.ShowDialog();
                          // IsLoading is cleared after the modal window closes. This command does
                          // not set it at the start.
                          IsLoading = false;
                      }
                  }));
            }
        }
        #endregion
    }
}
