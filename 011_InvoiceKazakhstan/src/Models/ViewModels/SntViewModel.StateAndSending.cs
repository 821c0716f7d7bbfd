using System;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Threading;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.SntWebService;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the SNT window: the SNT being edited or viewed, and its sending to IS ESF.
    /// A draft is opened as a fresh copy (tryToCopyMySntInfo). Notify is raised, from a worker,
    /// once the virtual-warehouse stores are loaded and the window may open.
    /// </summary>
    public partial class SntViewModel : INotifyPropertyChanged
    {
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;

        /// <summary>
        /// Captured from the constructing thread; the manager builds this view model on the UI
        /// thread.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        private bool isLoading;
        private MySntInfo selectedSnt;

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        public delegate void LoadingCompleteHandler(SntViewModel vm);

        public event LoadingCompleteHandler Notify;

        public bool IsLoading
        {
            get => isLoading;
            set
            {
                isLoading = value;
                OnPropertyChanged(nameof(IsLoading));
            }
        }

        public bool IsDraft { get; private set; }

        public MySntInfo SelectedSnt
        {
            get => selectedSnt;
            set
            {
                selectedSnt = value;
                OnPropertyChanged(nameof(SelectedSnt));
                OnPropertyChanged(nameof(IsSendable));
            }
        }

        /// <summary>Only a new SNT (built here, fixed, returned or a draft copy) can be sent.</summary>
        public bool IsSendable => SelectedSnt != null && SelectedSnt.IsNewSnt;

        public SntViewModel(MySntInfo mySntInfo, bool isDraft)
        {
            IsDraft = isDraft;
            SelectedSnt = isDraft ? tryToCopyMySntInfo(mySntInfo) : mySntInfo;

            Task.Factory.StartNew(() =>
            {
                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                // The store lists of the products (seller's and customer's virtual warehouse) are
                // read before the window opens; the manager checks getStores() in its handler.
                SessionDataManagerFacade.refreshStores();
                // As in InvoiceViewModel2, the caller subscribes to Notify after the constructor
                // returns.
                Thread.Sleep(1000);
                Notify?.Invoke(this);
            });
        }

        private RelayCommand sendSntCommand;
        public RelayCommand SendSntCommand
        {
            get
            {
                return sendSntCommand ??
                    (sendSntCommand = new RelayCommand((obj) =>
                    {
                        if (SelectedSnt != null && !IsLoading)
                        {
                            IsLoading = true;

                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;

                            Task.Factory.StartNew(() =>
                            {
                                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                                SendSnt();
                                IsLoading = false;
                            }, token);
                        }
                    },
                    (obj) => IsSendable && !IsLoading));
            }
        }

        /// <summary>
        /// Builds the products the service reads from the warehouse lines, hands the SNT to the
        /// session (whose upload list carries its body and signature), signs it and uploads it. On
        /// acceptance the SNT gets its id and registration number, the sale it was built from is
        /// recorded in the local tables, and the manager reloads its lists.
        /// </summary>
        private void SendSnt()
        {
            FillProducts(SelectedSnt.Snt);
            SessionDataManagerFacade.setSelectedMySntInfo(SelectedSnt);

            var signed = "";
            var kalc = (KalkanCryptCOMLib.KalkanCryptCOM)Activator.CreateInstance(typeof(KalkanCryptCOMLib.KalkanCryptCOM));
            kalc.Init();
            kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
            kalc.SignData("", 2049, SessionDataManagerFacade.getSntBodyString(), ref signed);
            SessionDataManagerFacade.setSntSignature(signed);

            UploadSntResponse response;
            if (!SntWebServiceOperationFacade.UploadSnt(out response))
                return;

            if (response.acceptedList != null && response.acceptedList.Length > 0)
            {
                SelectedSnt.sntId = response.acceptedList[0].id;
                SelectedSnt.registrationNumber = response.acceptedList[0].registrationNumber;
                SelectedSnt.IsNewSnt = false;
                OnPropertyChanged(nameof(IsSendable));
                SessionDataManagerFacade.DocumentHasBeenSent = true;

                // The SNT is registered; a failure of the local record is logged and shown.
                try
                {
                    if (!string.IsNullOrEmpty(SelectedSnt.whNumber))
                        AddSaleInfoToInvoiceKZdbTable(SelectedSnt);
                }
                catch (Exception ex)
                {
                    SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                    SessionDataManagerFacade.ShowMessage(ex.Message);
                }

                SessionDataManagerFacade.ShowMessage("СНТ отправлена");
            }
            else if (response.declinedList != null)
            {
                SessionDataManagerFacade.ShowMessage(string.Join("\n", response.declinedList
                    .Where(d => d.errorList != null)
                    .SelectMany(d => d.errorList)
                    .Select(e => e.property + ": " + e.text)));
            }
        }

        /// <summary>
        /// An SNT built from a sale holds only warehouse lines; each set without products gets one
        /// product per warehouse line (a set read from the service keeps its products). The
        /// set's total is the sum of its lines.
        /// </summary>
        private void FillProducts(SntV1 snt)
        {
            if (snt.productSet.products.Count == 0)
            {
                foreach (WhProduct wp in snt.productSet.whProducts.Where(p => !p.IsIgnored))
                {
                    snt.productSet.products.Add(new SntProductV1
                    {
                        productNumber = snt.productSet.products.Count + 1,
                        productName = wp.productName,
                        tnvedCode = wp.tnvedCode,
                        gtinCode = wp.gtinCode,
                        productId = wp.productId,
                        truOriginCode = wp.truOriginCode,
                        measureUnitCode = wp.measureCode,
                        quantity = wp.quantity,
                        price = wp.priceOut,
                        priceWithoutTax = wp.priceWithoutTax,
                        priceWithTax = wp.priceWithTax,
                        ndsRate = wp.ndsRate,
                        ndsAmount = wp.ndsAmount,
                        exciseRate = wp.exciseRate,
                        exciseAmount = wp.exciseAmount,
                        whProduct = wp,
                        balance = wp.balances.FirstOrDefault(),
                    });
                }
                snt.productSet.totalPriceWithTax = snt.productSet.products.Sum(p => p.priceWithTax);
            }
        }
    }
}
