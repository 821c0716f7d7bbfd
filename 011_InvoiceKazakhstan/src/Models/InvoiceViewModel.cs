using System;
using System.ComponentModel;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.UserControls;
using KalkanCryptCOMLib;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// View model of the older invoice window (MainWindow): the invoice built from an SNT, the
    /// criteria of the list it came from, and the toolbar's commands: send (create), confirm,
    /// decline, revoke, additional (credit) invoice, link to / unlink from a sale, delete the
    /// unsent draft, log in again.
    /// </summary>
    public class InvoiceViewModel : INotifyPropertyChanged
    {
        private MyInvoiceInfo invoiceInfo;
        private bool godMode;
        private bool isLoading;
        private long invoiceId;
        private string registrationNumber;
        private string whNumber;
        private string reason = string.Empty;

        public MyInvoiceInfo InvoiceInfo
        {
            get { return invoiceInfo; }
            set
            {
                invoiceInfo = value;
                OnPropertyChanged("InvoiceInfo");
            }
        }

        public Criteria Criteria { get; set; }

        /// <summary>Alt+G in the window: lets every field be edited.</summary>
        public bool GodMode
        {
            get { return godMode; }
            set
            {
                godMode = value;
                OnPropertyChanged("GodMode");
            }
        }

        public bool IsLoading
        {
            get { return isLoading; }
            set
            {
                isLoading = value;
                OnPropertyChanged("IsLoading");
            }
        }

        /// <summary>The id IS ESF gave the invoice when it was sent (0 while it is a draft).</summary>
        public long InvoiceId
        {
            get { return invoiceId; }
            set
            {
                invoiceId = value;
                OnPropertyChanged("InvoiceId");
            }
        }

        public string RegistrationNumber
        {
            get { return registrationNumber; }
            set
            {
                registrationNumber = value;
                OnPropertyChanged("RegistrationNumber");
            }
        }

        /// <summary>The warehouse sale (account) the invoice is linked to.</summary>
        public string WhNumber
        {
            get { return whNumber; }
            set
            {
                whNumber = value;
                OnPropertyChanged("WhNumber");
            }
        }

        public InvoiceViewModel(MyInvoiceInfo myInvoiceInfo, Criteria criteria)
        {
            InvoiceInfo = myInvoiceInfo;
            Criteria = criteria;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        private bool IsDraft
        {
            get { return InvoiceInfo.invoiceStatus == InvoiceStatus.DRAFT; }
        }

        /// <summary>Signs the text with the signing key (KalkanCrypt).</summary>
        private string Sign(string data)
        {
            var signed = "";
            var kalc = (KalkanCryptCOM)Activator.CreateInstance(typeof(KalkanCryptCOM));
            kalc.Init();
            kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
            kalc.SignData("", 2049, data, ref signed);
            return signed;
        }

        /// <summary>Runs the action on a worker under the module's culture, with IsLoading set.</summary>
        private void RunLoading(Action action)
        {
            IsLoading = true;
            Task.Factory.StartNew(() =>
            {
                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                try
                {
                    action();
                }
                catch (Exception ex)
                {
                    SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                }
                IsLoading = false;
            });
        }

        /// <summary>Asks for the reason of a revoke or decline; false when the dialog is cancelled.</summary>
        private bool AskReason()
        {
            var window = new ReasonWindow(reason);
            window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
            if (window.ShowDialog() != true)
                return false;
            reason = window.reason;
            SessionDataManagerFacade.setReason(reason);
            return true;
        }

        private RelayCommand createInvoiceCommand;
        /// <summary>
        /// Sends the draft: its XML body is signed and uploaded, then read back for its id, number
        /// and status.
        /// </summary>
        public RelayCommand CreateInvoiceCommand
        {
            get
            {
                return createInvoiceCommand ??
                    (createInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading) return;
                        RunLoading(() =>
                        {
                            SessionDataManagerFacade.setCurrentInvoice(InvoiceInfo.invoice);
                            if (!UploadInvoiceServiceOperationFacade.SendInvoice(Sign(SessionDataManagerFacade.getInvoiceBodyString())))
                                return;

                            QueryInvoiceResponse response;
                            InvoiceServiceOperationsFacade.QueryInvoiceById(out response);
                            if (response.invoiceInfoList[0].invoiceStatus != InvoiceStatus.FAILED)
                            {
                                InvoiceId = response.invoiceInfoList[0].invoiceId;
                                RegistrationNumber = response.invoiceInfoList[0].registrationNumber;
                                InvoiceInfo.invoiceStatus = response.invoiceInfoList[0].invoiceStatus;
                                SessionDataManagerFacade.DocumentHasBeenSent = true;
                                SessionDataManagerFacade.ShowMessage("Фактура отправлена");
                            }
                            else
                            {
                                SessionDataManagerFacade.ShowMessage(response.invoiceInfoList[0].cancelReason);
                            }
                        });
                    },
                    (obj) => IsDraft));
            }
        }

        private RelayCommand confirmInvoiceCommand;
        public RelayCommand ConfirmInvoiceCommand
        {
            get
            {
                return confirmInvoiceCommand ??
                    (confirmInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading) return;
                        RunLoading(() =>
                        {
                            SessionDataManagerFacade.setSelectedIdList(new long[] { InvoiceId });
                            if (InvoiceServiceOperationsFacade.confirmInvoiceById())
                            {
                                InvoiceInfo.invoiceStatus = InvoiceStatus.DELIVERED;
                                SessionDataManagerFacade.ShowMessage("ЭСФ подтвержден");
                            }
                        });
                    },
                    (obj) => InvoiceInfo.invoiceStatus == InvoiceStatus.CREATED));
            }
        }

        private RelayCommand declineInvoiceCommand;
        public RelayCommand DeclineInvoiceCommand
        {
            get
            {
                return declineInvoiceCommand ??
                    (declineInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading || !AskReason()) return;
                        RunLoading(() =>
                        {
                            SessionDataManagerFacade.setCurrentInvoiceId(InvoiceId);
                            SessionDataManagerFacade.setSelectedIdList(new long[] { InvoiceId });
                            SessionDataManagerFacade.setInvoiceSignatureIdWithReason(Sign(ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService())));
                            if (InvoiceServiceOperationsFacade.declineInvoiceById())
                            {
                                InvoiceInfo.invoiceStatus = InvoiceStatus.DECLINED;
                                SessionDataManagerFacade.ShowMessage("ЭСФ отклонен");
                            }
                        });
                    },
                    (obj) => InvoiceInfo.invoiceStatus == InvoiceStatus.CREATED || InvoiceInfo.invoiceStatus == InvoiceStatus.DELIVERED));
            }
        }

        private RelayCommand revokeInvoiceCommand;
        public RelayCommand RevokeInvoiceCommand
        {
            get
            {
                return revokeInvoiceCommand ??
                    (revokeInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading || !AskReason()) return;
                        RunLoading(() =>
                        {
                            SessionDataManagerFacade.setCurrentInvoiceId(InvoiceId);
                            SessionDataManagerFacade.setInvoiceSignatureIdWithReason(Sign(ParsingManager.GenerateSignedData(SessionDataManagerFacade.getInvoiceIdWithReasonsList_LocalService())));
                            if (InvoiceServiceOperationsFacade.RevokeInvoiceById())
                            {
                                InvoiceInfo.invoiceStatus = InvoiceStatus.REVOKED;
                                if (!string.IsNullOrEmpty(RegistrationNumber))
                                    InvoiceKZDocumentsInfoRow.MarkDocumentAsRevoked(RegistrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                                SessionDataManagerFacade.ShowMessage("Фактура отозвана");
                            }
                        });
                    },
                    (obj) => !IsDraft && InvoiceInfo.invoiceStatus != InvoiceStatus.REVOKED));
            }
        }

        private RelayCommand creditInvoiceCommand;
        /// <summary>
        /// Makes the sent invoice the related invoice of a new additional (credit) invoice, a
        /// draft again, to be edited and sent.
        /// </summary>
        public RelayCommand CreditInvoiceCommand
        {
            get
            {
                return creditInvoiceCommand ??
                    (creditInvoiceCommand = new RelayCommand((obj) =>
                    {
                        InvoiceInfo.invoice.relatedInvoice = new RelatedInvoice
                        {
                            registrationNumber = RegistrationNumber,
                            date = InvoiceInfo.invoice.date,
                            num = InvoiceInfo.invoice.num,
                        };
                        InvoiceInfo.invoice.invoiceType = ENUMs.InvoiceType.ADDITIONAL_INVOICE;
                        InvoiceInfo.invoice.date = DateTime.Now.ToString("dd.MM.yyyy");
                        InvoiceInfo.invoice.num += "02";
                        InvoiceInfo.invoiceStatus = InvoiceStatus.DRAFT;
                        InvoiceId = 0;
                        RegistrationNumber = string.Empty;
                        OnPropertyChanged("InvoiceInfo");
                    },
                    (obj) => !IsLoading && (InvoiceInfo.invoiceStatus == InvoiceStatus.CREATED || InvoiceInfo.invoiceStatus == InvoiceStatus.DELIVERED)));
            }
        }

        private RelayCommand linkInvoiceCommand;
        /// <summary>Links the sent invoice to a warehouse sale chosen in the operations dialog.</summary>
        public RelayCommand LinkInvoiceCommand
        {
            get
            {
                return linkInvoiceCommand ??
                    (linkInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading) return;
                        int operType = 2;
                        SessionDataManagerFacade.SetSelectedMyOperationInfo(null);
                        SelectOperationWindow dialog = new SelectOperationWindow(operType);
                        dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                        dialog.ShowDialog();
                        RunLoading(() =>
                        {
                            var selectedOperation = SessionDataManagerFacade.GetSelectedMyOperationInfo();
                            if (selectedOperation == null)
                                return;
                            string tin = SessionDataManagerFacade.getSessionTin();
                            if (InvoiceKZDocumentsInfoRow.HasDocument(RegistrationNumber, operType, tin))
                            {
                                InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(RegistrationNumber, tin, false);
                            }
                            else
                            {
                                InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(
                                    0, operType, selectedOperation.Acct, InvoiceId.ToString(),
                                    RegistrationNumber, InvoiceInfo.invoice.num,
                                    InvoiceInfo.invoice.invoiceType == ENUMs.InvoiceType.FIXED_INVOICE,
                                    InvoiceInfo.invoice.invoiceType == ENUMs.InvoiceType.ADDITIONAL_INVOICE,
                                    false, false, InvoiceInfo.invoiceStatus == InvoiceStatus.CANCELED,
                                    DateTime.Parse(InvoiceInfo.invoice.date), tin, false));
                            }
                            WhNumber = selectedOperation.Acct.ToString();
                        });
                    },
                    (obj) => !IsDraft && string.IsNullOrEmpty(WhNumber)));
            }
        }

        private RelayCommand unlinkInvoiceCommand;
        public RelayCommand UnlinkInvoiceCommand
        {
            get
            {
                return unlinkInvoiceCommand ??
                    (unlinkInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading) return;
                        InvoiceKZDocumentsInfoRow.MarkDocumentAsDeleted(RegistrationNumber, SessionDataManagerFacade.getSessionTin(), true);
                        WhNumber = string.Empty;
                    },
                    (obj) => !string.IsNullOrEmpty(WhNumber)));
            }
        }

        private RelayCommand deleteInvoiceCommand;
        /// <summary>Drops the unsent draft: the window (the command's parameter) is closed.</summary>
        public RelayCommand DeleteInvoiceCommand
        {
            get
            {
                return deleteInvoiceCommand ??
                    (deleteInvoiceCommand = new RelayCommand((obj) =>
                    {
                        if (MessageBox.Show("Черновик удалится безвозвратно. Вы уверены?", "Warning", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                            (obj as Window)?.Close();
                    },
                    (obj) => IsDraft && !IsLoading));
            }
        }

        private RelayCommand relogCommand;
        public RelayCommand RelogCommand
        {
            get
            {
                return relogCommand ??
                    (relogCommand = new RelayCommand((obj) =>
                    {
                        if (IsLoading) return;
                        LoginWindow dialog = new LoginWindow();
                        dialog.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                        dialog.ShowDialog();
                    }));
            }
        }
    }
}
