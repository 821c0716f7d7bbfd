/*
 * Loads marketplace FBS postings through OzonApiFacade and turns them into sale operations,
 * delivery-cost edits and payment entries in the warehouse database through DbHelper. The load
 * commands fetch postings by status within DateFrom and DateTo, by a posting number, or by the
 * unpaid numbers stored in the database. They run on a pool task and copy the result into
 * PostingViewCollection on the UI dispatcher. The selected posting and product decide which
 * commands are enabled, and the commands share one busy flag, IsLoading, which each checks before
 * starting and clears when done. The chosen registration object, operator, warehouse object and
 * payment type are mirrored into SessionDataManager for the rest of the session.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using SelnoLor.Facades;
using SelnoLor.Helper;
using SelnoLor.Models;
using SelnoLor.Models.Ozon.PostingFbsGet;
using SelnoLor.Models.Ozon.PostingFbsListV3;
using SelnoLor.Properties;
using SelnoLor.Views;
using TelbebexUtilityCenter;
using SelnoLor.Models.WhProDB;

namespace SelnoLor.ViewModels
{
    /// <summary>
    /// Holds the view state for one postings window and its commands, with no static state of its
    /// own. Shared session values are read from and written to SessionDataManager and DbHelper.
    /// </summary>
    public class PostingManagerViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Taken from the thread that constructs the view model, so construction has to happen on
        /// the UI thread that owns the bound collection. FillCollection, RefreshPostingCollection
        /// and the window-opening commands send their work through it.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
        /// <summary>
        /// Every command makes a new source and token before it starts its task. FillCollection
        /// checks this token between items and stops copying once cancellation is requested.
        /// </summary>
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;

        /// <summary>
        /// Acts as the busy flag. Each command returns at once while it is set, so a second click
        /// during a running task is ignored.
        /// </summary>
        private bool isLoading;
        private string loadMsg = string.Empty;

        private ObservableCollection<PostingInfo> postingViewCollection;
        private PostingInfo selectedPosting;
        private PostingProductInfo selectedProduct;

        private DateTime dateFrom;
        private DateTime dateTo;

        private RegistrationObject registrationObject = new RegistrationObject();
        private Operator selectedOperator;
        private WhObject selectedWhObject;
        private PaymentType paymentType = new PaymentType();

        private Visibility lotsVisibility = Visibility.Collapsed;

        /// <summary>
        /// Also raises PostingViewCollectionVisibility, because that getter reads IsLoading.
        /// </summary>
        public bool IsLoading
        {
            get => isLoading;
            set
            {
                isLoading = value;
                OnPropertyChanged("IsLoading");
                OnPropertyChanged("PostingViewCollectionVisibility");
            }
        }
        public string LoadMsg
        {
            get => loadMsg;
            set
            {
                loadMsg = value;
                OnPropertyChanged("LoadMsg");
            }
        }

        /// <summary>
        /// The setter raises no change notification. The constructor assigns the instance once, and
        /// all later loads change that same instance in place through Clear and Add.
        /// </summary>
        public ObservableCollection<PostingInfo> PostingViewCollection 
        { 
            get => postingViewCollection;
            set => postingViewCollection = value;
        }
        /// <summary>
        /// Besides storing the selection, this prepares lot planning for a posting that can still
        /// become a sale. RefreshPostingCollection assigns it again after a refill, so this logic
        /// runs again then as well.
        /// </summary>
        public PostingInfo SelectedPosting 
        { 
            get => selectedPosting;
            set 
            {
                selectedPosting = value;

                // Lot planning applies only when the lot database is on, the posting is
                // delivering, it has no Acct yet (no sale made from it) and it has at least one
                // product. A null selection skips this block and leaves SelectedProduct as it was.
                if (SessionDataManager.IsLotDb && selectedPosting != null && selectedPosting.Status == "delivering" && string.IsNullOrEmpty(SelectedPosting.Acct) && selectedPosting.ProductInfos.Count > 0 )
                {
                    // Lots are filled once per posting object. Selecting the same posting again
                    // reuses the plan it already has.
                    if (!selectedPosting.IsLotsFilled)
                    {
                        selectedPosting.FillLots();
                    }

                    // Selects the first product so the lot grid has a row to show as soon as the
                    // posting is picked.
                    SelectedProduct = selectedPosting.ProductInfos[0];
                }

                // Uses the same condition as the block above, so the lot panel is visible exactly
                // when lots were prepared.
                LotsVisibility = SessionDataManager.IsLotDb && selectedPosting != null && selectedPosting.Status == "delivering" && string.IsNullOrEmpty(SelectedPosting.Acct) && selectedPosting.ProductInfos.Count > 0 ? Visibility.Visible : Visibility.Collapsed;

                OnPropertyChanged("SelectedPosting"); 
            } 
        }
        public PostingProductInfo SelectedProduct
        {
            get => selectedProduct;
            set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }


        /// <summary>
        /// Cuts the time to midnight: a date picked at 14:35 becomes 00:00:00 of the same day, so
        /// that whole day is inside the range.
        /// </summary>
        public DateTime DateFrom
        {
            get => dateFrom;
            set
            {
                dateFrom = new DateTime(value.Year, value.Month, value.Day, 0, 0, 0);
                OnPropertyChanged("DateFrom");
            }
        }
        /// <summary>
        /// Moves the time to 23:59:59 of the chosen day. DateTo = DateTime.Now in the constructor
        /// therefore covers the rest of today.
        /// </summary>
        public DateTime DateTo
        {
            get => dateTo;
            set
            {
                dateTo = new DateTime(value.Year, value.Month, value.Day, 23, 59, 59);
                OnPropertyChanged("DateTo");
            }
        }

        /// <summary>
        /// Refers to the list kept in DbHelper, so the combo box shows the same instance other code
        /// uses.
        /// </summary>
        public ObservableCollection<RegistrationObject> RegistrationObjects { get; set; }
        /// <summary>
        /// The setter writes the value through to SessionDataManager, so code that reads the
        /// current registration object sees the user's choice at once.
        /// </summary>
        public RegistrationObject SelectedRegistrationObject
        {
            get => registrationObject;
            set
            {
                registrationObject = value;
                SessionDataManager.CurrentRegistrationObject = value;
                OnPropertyChanged("SelectedRegistrationObject");
            }
        }
        public ObservableCollection<Operator> Operators { get; set; }
        /// <summary>
        /// Mirrored to SessionDataManager.CurrentOperator. The constructor restores it from the
        /// last-used operator id.
        /// </summary>
        public Operator SelectedOperator
        {
            get => selectedOperator;
            set
            {
                selectedOperator = value;
                SessionDataManager.CurrentOperator = value;
                OnPropertyChanged("SelectedOperator");
            }
        }
        public ObservableCollection<WhObject> WhObjects { get; set; }
        /// <summary>
        /// Mirrored to SessionDataManager.CurrentWhObject, which CheckGoodsRemnants uses to pick
        /// the lots of this warehouse object.
        /// </summary>
        public WhObject SelectedWhObject
        {
            get => selectedWhObject;
            set
            {
                selectedWhObject = value;
                SessionDataManager.CurrentWhObject = value;
                OnPropertyChanged("SelectedWhObject");
            }
        }
        public ObservableCollection<PaymentType> PaymentTypes { get; set; }
        /// <summary>
        /// Mirrored to SessionDataManager.CurrentPaymentType, in the same way as the other
        /// selections.
        /// </summary>
        public PaymentType SelectedPaymentType
        {
            get => paymentType;
            set
            {
                paymentType = value;
                SessionDataManager.CurrentPaymentType = value;
                OnPropertyChanged("SelectedPaymentType");
            }
        }

        /// <summary>
        /// Sets the default date range and fills every selector from the lists in DbHelper. It
        /// restores the last choices kept in SessionDataManager where they still exist.
        /// </summary>
        public PostingManagerViewModel()
        {
            PostingViewCollection = new ObservableCollection<PostingInfo>();

            // Starts 31 days before today at midnight. The DateFrom setter would cut off the time
            // anyway.
            DateFrom = new DateTime(DateTime.Now.AddDays(-31).Year, DateTime.Now.AddDays(-31).Month, DateTime.Now.AddDays(-31).Day, 0, 0, 0);
            DateTo = DateTime.Now;

            RegistrationObjects = DbHelper.RegistrationObjects;
            // FirstOrDefault gives null when no registration object has the default row's id.
            SelectedRegistrationObject = RegistrationObjects.Where(o => o.Id == DbHelper.DefaultRegistrationRow.Id).FirstOrDefault();

            Operators = DbHelper.Operators;
            try
            {
                // First throws when no operator has the last-used id. The catch then falls back to
                // the first operator, or to null if the list is empty. The two selectors below
                // follow the same pattern.
                SelectedOperator = Operators.Where(o => o.Id == SessionDataManager.LastSelectedOperatorId).First();
            }
            catch (Exception)
            {
                SelectedOperator = Operators.FirstOrDefault();
            }  

            WhObjects = DbHelper.WhObjects;
            try
            {
                SelectedWhObject = WhObjects.Where(w => w.Id == SessionDataManager.LastSelectedObjectId).First();
            }
            catch (Exception)
            {
                SelectedWhObject = WhObjects.FirstOrDefault();
            }
           
            PaymentTypes = DbHelper.PaymentTypes;
            try
            {
                SelectedPaymentType = PaymentTypes.Where(w => w.Id == SessionDataManager.LastSelectedPaymentTypeId).First();
            }
            catch (Exception)
            {
                SelectedPaymentType = PaymentTypes.FirstOrDefault();
            }
        }

        /// <summary>
        /// Requests delivering postings created within DateFrom and DateTo, sorted ascending. Only
        /// one page is asked for: at most 1000 postings, from offset 0.
        /// </summary>
        public List<PostingInfo> GetDeliveringList()
        {
            // The local DateTime is formatted as it is. The trailing Z is literal text, and no
            // time-zone conversion happens here.
            var dateFromStr = dateFrom.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");
            var dateToStr = dateTo.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");

            var responseV3 = OzonApiFacade.PostingFbsListV3(
                    "asc",
                    new postingv3GetFbsPostingListRequestFilter(
                            null,
                            null,
                            null,
                            dateFromStr,
                            dateToStr,
                            "delivering",
                            null
                        ),
                     1000,
                     0,
                    new Models.Ozon.PostingFbsListV3.postingv3FbsPostingWithParams(
                            true,
                            true,
                            true,
                            false
                        )
                );
            // A null result gives an empty list. A result with null postings makes Select throw,
            // and the calling task catches that.
            if (responseV3.result != null)
            {
                // Each API posting becomes a PostingInfo through the explicit conversion defined
                // on PostingInfo.
                return responseV3.result.postings.Select(p => (PostingInfo)p).ToList();
            }

            return new List<PostingInfo>();
        }
        /// <summary>
        /// Identical to GetDeliveringList except that the status filter is delivered.
        /// </summary>
        public List<PostingInfo> GetDeliveredList()
        {
            var dateFromStr = dateFrom.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");
            var dateToStr = dateTo.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");

            var responseV3 = OzonApiFacade.PostingFbsListV3(
                    "asc",
                    new postingv3GetFbsPostingListRequestFilter(
                            null,
                            null,
                            null,
                            dateFromStr,
                            dateToStr,
                            "delivered",
                            null
                        ),
                     1000,
                     0,
                    new Models.Ozon.PostingFbsListV3.postingv3FbsPostingWithParams(
                            true,
                            true,
                            true,
                            false
                        )
                );
            if (responseV3.result != null)
            {
                return responseV3.result.postings.Select(p => (PostingInfo)p).ToList();
            }

            return new List<PostingInfo>();
        }
        /// <summary>
        /// Identical to GetDeliveringList except that the status filter is cancelled.
        /// </summary>
        public List<PostingInfo> GetCancelledList()
        {
            var dateFromStr = dateFrom.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");
            var dateToStr = dateTo.ToString("yyyy-MM-ddTHH:mm:ss.fffZ");

            var responseV3 = OzonApiFacade.PostingFbsListV3(
                    "asc",
                    new postingv3GetFbsPostingListRequestFilter(
                            null,
                            null,
                            null,
                            dateFromStr,
                            dateToStr,
                            "cancelled",
                            null
                        ),
                     1000,
                     0,
                    new Models.Ozon.PostingFbsListV3.postingv3FbsPostingWithParams(
                            true,
                            true,
                            true,
                            false
                        )
                );
            if (responseV3.result != null)
            {
                return responseV3.result.postings.Select(p => (PostingInfo)p).ToList();
            }

            return new List<PostingInfo>();
        }

        public Visibility PostingViewCollectionVisibility
        {
            get
            {
                if (!IsLoading)
                {
                    return Visibility.Visible;
                }

                return Visibility.Visible;
            }
        }
        /// <summary>
        /// Set by the SelectedPosting setter from the lot-planning condition.
        /// </summary>
        public Visibility LotsVisibility 
        { 
            get =>  lotsVisibility;
            set
            {
                lotsVisibility = value;
                OnPropertyChanged("LotsVisibility");
            }
        }

        /// <summary>
        /// Runs on the UI thread through the dispatcher, because the bound ObservableCollection may
        /// only change there. Invoke blocks the calling pool thread until the copy is done. When
        /// called from code already on the UI thread, as in RefreshPostingCollection, Invoke runs
        /// the delegate inline. If cancellation is requested partway, the collection keeps only the
        /// items added so far.
        /// </summary>
        private void FillCollection<T>(ObservableCollection<T> collection, List<T> list)
        {
            dispatcher.Invoke(() =>
            {
                collection.Clear();
                foreach (T item in list)
                {
                    if (token.IsCancellationRequested) { return; }
                    collection.Add(item);
                }
            });
        }

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The callers in this class pass property names as strings, so the CallerMemberName
        /// default is used only when the method is called without an argument.
        /// </summary>
        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
        #endregion

        #region LoadDeliveringPostingsCommand

        private RelayCommand loadDeliveringPostingsCommand;
        public ICommand LoadDeliveringPostingsCommand
        {
            // The command is created on first access and reused afterwards. It has no can-execute
            // check; the IsLoading guard inside the method stands in for one.
            get { if (loadDeliveringPostingsCommand == null) { loadDeliveringPostingsCommand = new RelayCommand(LoadDeliveringPostings); } return loadDeliveringPostingsCommand; }
        }
        /// <summary>
        /// Replaces the collection with the delivering postings of the date range. In lot mode it
        /// also reloads the lot list. AddSale calls it again from a pool thread after a sale, which
        /// is why AddSale clears IsLoading first.
        /// </summary>
        private void LoadDeliveringPostings(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            // The new token is handed both to StartNew and to FillCollection inside the task.
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                // Gives the pool thread the culture returned for bg-BG, so parsing and formatting
                // during the task follow that culture.
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var list = GetDeliveringList();
                    FillCollection(PostingViewCollection, list);
                    if (SessionDataManager.IsLotDb)
                    {
                        // The lot list is read again after each load, so the lots are planned
                        // from the stock as stored now.
                        SessionDataManager.LotList = StoreRow.LoadLotList();
                    }
                       
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }

                // Reached after both success and a caught failure, so the busy flag is cleared in
                // either case.
                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region LoadDeliveredPostingsCommand

        private RelayCommand loadDeliveredPostingsCommand;
        public ICommand LoadDeliveredPostingsCommand
        {
            get { if (loadDeliveredPostingsCommand == null) { loadDeliveredPostingsCommand = new RelayCommand(LoadDeliveredPostings); } return loadDeliveredPostingsCommand; }
        }
        /// <summary>
        /// Same flow as LoadDeliveringPostings, with the delivered status list.
        /// </summary>
        private void LoadDeliveredPostings(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var list = GetDeliveredList();
                    FillCollection(PostingViewCollection, list);
                    if (SessionDataManager.IsLotDb)
                    {
                        SessionDataManager.LotList = StoreRow.LoadLotList();
                    }

                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region LoadCancelledPostingsCommand

        private RelayCommand loadCancelledPostingsCommand;
        public ICommand LoadCancelledPostingsCommand
        {
            get { if (loadCancelledPostingsCommand == null) { loadCancelledPostingsCommand = new RelayCommand(LoadCancelledPostings); } return loadCancelledPostingsCommand; }
        }
        /// <summary>
        /// Same flow as LoadDeliveringPostings, with the cancelled status list.
        /// </summary>
        private void LoadCancelledPostings(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка продаж из Склад Про..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var list = GetCancelledList();
                    FillCollection(PostingViewCollection, list);
                    if (SessionDataManager.IsLotDb)
                    {
                        SessionDataManager.LotList = StoreRow.LoadLotList();
                    }

                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region AddProductCommand

        private RelayCommand addProductCommand;
        public ICommand AddProductCommand
        {
            // Enabled only for a selected product that is not yet linked to a warehouse good.
            get { if (addProductCommand == null) { addProductCommand = new RelayCommand(AddProduct, (obj) => SelectedProduct != null && SelectedProduct.WhGoodRow == null); } return addProductCommand; }
        }
        /// <summary>
        /// Links the selected product to a warehouse good. It reuses a good already known under the
        /// product's name as alias, or creates a new good when none is found.
        /// </summary>
        private void AddProduct(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var findRow = GoodRow.LoadGoodRowByAlias(SelectedProduct.Name);
                    // No alias match adds the product as a new good and uses the id that comes
                    // back. For example, a returned 57 loads good 57 and records the alias. An id
                    // of 0 or less links nothing.
                    var goodId = findRow == null ? DbHelper.AddProductToDB(SelectedProduct) : findRow.Id;

                    if (goodId > 0)
                    {
                        SelectedProduct.WhGoodRow = GoodRow.GetGoodRow(goodId);
                        // Recording the alias lets LoadGoodRowByAlias find this good by the
                        // product name during later refreshes.
                        DbHelper.SetAliasForGoodID(goodId, SelectedProduct.Name);
                    }
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }
                // Runs even after a caught failure, so the products show their links as they are
                // now stored.
                RefreshPostingCollection();

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region SelectProductCommand
        private RelayCommand selectProductCommand;
        public ICommand SelectProductCommand
        {
            get { if (selectProductCommand == null) { selectProductCommand = new RelayCommand(SelectProduct, (obj) => SelectedProduct != null); } return selectProductCommand; }
        }
        /// <summary>
        /// Runs entirely on the UI thread, because it shows a modal dialog, so there is no
        /// background task. IsLoading is still set around it to block other commands.
        /// </summary>
        private void SelectProduct(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            var selectGoodWindow = new SelectGoodWindow();
            // ShowDialog returns a nullable bool; only true goes on to link the chosen good. Any
            // other result skips straight to the refresh.
            var dialogResult = selectGoodWindow.ShowDialog();
            if (dialogResult == true)
            {
                // Reads the chosen good from the dialog's DataContext after it closes.
                var goodId = ((SelectGoodViewModel)(selectGoodWindow.DataContext)).SelectedGood.Id;

                if (goodId > 0)
                {
                    SelectedProduct.WhGoodRow = GoodRow.GetGoodRow(goodId);
                    DbHelper.SetAliasForGoodID(goodId, SelectedProduct.Name);
                }
            }

            RefreshPostingCollection();

            LoadMsg = string.Empty;
            IsLoading = false;
        }

        #endregion

        /// <summary>
        /// Rebuilds the list so bindings pick up changed product links. It keeps the selected
        /// posting by its position.
        /// </summary>
        private void RefreshPostingCollection()
        {
            dispatcher.Invoke(() =>
            {
                // Needs a selected posting that is in the collection: IndexOf gives -1 otherwise,
                // and the indexer below throws.
                var index = PostingViewCollection.IndexOf(SelectedPosting);

                var tempList = new List<PostingInfo>();
                foreach (var item in PostingViewCollection)
                {
                    tempList.Add(item);
                    foreach (var pi in item.ProductInfos)
                    {
                        // Re-resolves each product's good from its name alias. A name with no
                        // alias gets whatever the lookup returns for a miss (AddProduct treats
                        // that as null), which enables AddProduct and disables AddSale and
                        // FinishPosting.
                        pi.WhGoodRow = GoodRow.LoadGoodRowByAlias(pi.Name);
                    }
                }

                PostingViewCollection.Clear();
                // Already running on the UI thread here, so the Invoke inside FillCollection runs
                // inline. The same objects go back in the same order.
                FillCollection(PostingViewCollection, tempList);
                // Reassigning through the setter reruns the lot preparation. For example, a
                // posting at index 3 before the refill is the same object at index 3 afterwards.
                SelectedPosting = PostingViewCollection[index];
            });
        }
        /// <summary>
        /// Removes the selected posting from the bound list on the UI thread.
        /// </summary>
        private void RemoveCurrentPostingFromList()
        {
            dispatcher.Invoke(() =>
            {
                PostingViewCollection.Remove(SelectedPosting);
            });
        }

        #region AddSaleCommand
        private RelayCommand addSaleCommand;
        public ICommand AddSaleCommand
        {
            // Enabled for a delivering posting that has no Acct yet, where every product is linked
            // to a good with a positive id. All returns true for a posting with no products.
            get { if (addSaleCommand == null) { addSaleCommand = new RelayCommand(AddSale, (obj) => SelectedPosting != null && SelectedPosting.Status == "delivering" && string.IsNullOrEmpty(SelectedPosting.Acct) && SelectedPosting.ProductInfos.All(pi => pi.WhGoodRow != null && pi.WhGoodRow.Id > 0) ); } return addSaleCommand; }
        }
        /// <summary>
        /// Turns the selected posting into a sale operation in the warehouse database. The lot
        /// check and the delivery-cost dialog run on the UI thread first; the database writes then
        /// run on a pool task.
        /// </summary>
        private void AddSale(object commandParameter)
        {
            if (IsLoading) { return; }

            // In lot mode the posting must pass CheckGoodsRemnants before the user is asked for
            // anything. A failure only shows a message.
            if (SessionDataManager.IsLotDb && !CheckGoodsRemnants(SelectedPosting))
            {
                UIHelper.ShowMessage("Проверьте распределение остатков");
                return;
            }

            var valueWindow = new AskValueWindow("Введите сумму", "Транспортные расходы:", true);
            var dialogResult = valueWindow.ShowDialog();
            // Only an explicit false cancels the dialog. The busy flag has not been set yet, so
            // nothing needs resetting.
            if(dialogResult == false)
            {
                return;
            }

            // The entered amount is stored on the posting as text before the task starts.
            SelectedPosting.Delivery_price = valueWindow.value;

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка продаж из Склад Про..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    // A posting without a partner row gets a partner created first. The sale is
                    // added only if that returns a positive partner id.
                    if (SelectedPosting.WhPartnerRow == null)
                    {
                        var partnerId = DbHelper.AddPartnerToDB(SelectedPosting);
                        if (partnerId > 0)
                        {
                            if(DbHelper.AddSaleOperationToDB(SelectedPosting))
                            {
                                UIHelper.ShowMessage("Новая продажа добавлена в Склад Про");
                            }
                            else
                            {
                                UIHelper.ShowMessage("Не удалось добавить продажу в Склад Про");
                            }

                            // Cleared before the reload, because LoadDeliveringPostings returns at
                            // once while IsLoading is set. The reload sets its own message and
                            // clears it when done.
                            IsLoading = false;
                            LoadDeliveringPostings(null);
                        }
                        else
                        {
                            // The partner could not be created: the sale is not attempted, and the
                            // customer is written to the log.
                            UIHelper.ShowMessage("Не удалось добавить Партнера в Склад Про");
                            LogHelper.WriteLog($"Не удалось добавить Партнера в Склад Про ({SelectedPosting.Customer})");
                            LoadMsg = string.Empty;
                            IsLoading = false;
                        }
                    }
                    else
                    {
                        if (DbHelper.AddSaleOperationToDB(SelectedPosting))
                        {
                            UIHelper.ShowMessage("Новая продажа добавлена в Склад Про");
                        }
                        else
                        {
                            UIHelper.ShowMessage("Не удалось добавить продажу в Склад Про");
                        }

                        IsLoading = false;
                        LoadDeliveringPostings(null);
                    }
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                    LoadMsg = string.Empty;
                    IsLoading = false;
                }
            }, token);
        }

        /// <summary>
        /// Returns true only if every product's lot plan adds up to its quantity and the free stock
        /// of its good in the current warehouse object covers that quantity. Lots are taken in list
        /// order, and each lot can take part of the need.
        /// </summary>
        private bool CheckGoodsRemnants(PostingInfo selectedPosting)
        {
            var tempLotList = StoreRow.LoadLotList();
            foreach (var product in selectedPosting.ProductInfos)
            {
                // The planned lots must total exactly the product quantity. A plan of 3 for a
                // quantity of 5 fails before any stock is read.
                if (product.Quantity != product.LotPlanList.Sum(lot => lot.CurrentQtty))
                {
                    return false;
                }

                // Free stock of each lot is Qtty minus ReservedQtty. Reservations made for one
                // product stay in the temporary list, so two products of the same good share the
                // same free stock.
                var neededQtty = product.Quantity;
                foreach (var lot in tempLotList)
                {
                    // Requires every product to have a linked good, which the AddSale can-execute
                    // check ensures.
                    if (lot.GoodId == product.WhGoodRow.Id && lot.ObjectId == SessionDataManager.CurrentWhObject.Id)
                    {
                        var actQtty = lot.Qtty - lot.ReservedQtty;
                        if (actQtty != 0 && neededQtty != 0)
                        {
                            // Example: a need of 5 with free lots of 3 then 4. The first lot is
                            // below the need, so it reserves 3 and leaves 2; the second lot covers
                            // the 2 and the need becomes 0.
                            if (actQtty >= neededQtty)
                            {
                                // Reservations are written into the list this check has just
                                // read, so a check run again, after a cancelled sale, starts from
                                // the stock as stored.
                                lot.ReservedQtty += neededQtty;
                                neededQtty = 0;
                            }
                            else
                            {
                                // Reached only when the lot's free stock is below the need. The
                                // whole lot is reserved and the need shrinks by that amount.
                                if (neededQtty > actQtty)
                                {
                                    lot.ReservedQtty += actQtty;
                                    neededQtty -= actQtty;
                                }
                            }
                        }
                    }
                }
                // Any need left after all matching lots means there is not enough stock. For
                // example, free lots of 3 and 1 against a need of 5 leave 1.
                if (neededQtty > 0)
                {
                    return false;
                }
            }

            return true;
        }
        #endregion

        #region EditDeliveringPriceCommand
        private RelayCommand editDeliveringPriceCommand;
        public ICommand EditDeliveringPriceCommand
        {
            // Enabled for a posting that already has a sale (non-empty Acct) whose payment is not
            // yet completed.
            get { if (editDeliveringPriceCommand == null) { editDeliveringPriceCommand = new RelayCommand(EditDeliveringPrice, (obj) => SelectedPosting != null && !SelectedPosting.PaymentCompleted && !string.IsNullOrEmpty(SelectedPosting.Acct)); } return editDeliveringPriceCommand; }
        }
        /// <summary>
        /// Changes the delivery cost of an existing sale and rewrites the payment total of that
        /// sale.
        /// </summary>
        private void EditDeliveringPrice(object commandParameter)
        {
            if (IsLoading) { return; }

            var valueWindow = new AskValueWindow("Введите сумму", "Транспортные расходы:", true);
            var dialogResult = valueWindow.ShowDialog();
            if (dialogResult == false)
            {
                return;
            }

            SelectedPosting.Delivery_price = valueWindow.value;

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var GoodId = DbHelper.transportService.Id;
                    // Acct must parse as an integer. A FormatException lands in the catch below.
                    var acct = int.Parse(SelectedPosting.Acct);

                    var operationRows = OperationRow.LoadOperationRowByAcct(acct, 2);
                    // First throws if the operation has no row for the transport service good, and
                    // the catch reports that.
                    var row = operationRows.Where(r => r.GoodId == GoodId).First();
                    // Stored as a negative price, so entering 150 gives PriceOut -150.
                    // Delivery_price is parsed with the thread culture set above.
                    row.PriceOut = -double.Parse(SelectedPosting.Delivery_price);
                    row.UpdateOperationRow();
                    // Sums PriceOut times Qtty over every row of the operation. For example, goods
                    // at 2 × 500 plus transport at 1 × -150 give 850.
                    var totalDeliveringPrice = operationRows.Aggregate(0.0, (current, next) => current += next.PriceOut * next.Qtty);

                    // InvariantCulture makes the decimal separator a period in the SQL text,
                    // whatever the thread culture is. The total goes into the Mode -1 payment of
                    // this Acct.
                    GlobalData.WHPro.dbApp.ExecuteNonQuery($"Update Payments Set Qtty = {totalDeliveringPrice.ToString(CultureInfo.InvariantCulture)} Where Acct = {acct} And Mode = -1");

                    UIHelper.ShowMessage("Сумма транспортных расходов обновлена");
                    // Recomputes the warehouse amount from the updated posting and formats it with
                    // two decimals in the thread culture.
                    SelectedPosting.Wh_price = PostingInfo.TryToCalcWhAmount(SelectedPosting).ToString("F");

                    RefreshPostingCollection();

                    LoadMsg = string.Empty;
                    IsLoading = false;
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                    LoadMsg = string.Empty;
                    IsLoading = false;
                }
            }, token);
        }
        #endregion

        #region FinishPostingCommand
        private RelayCommand finishPostingCommand;
        /// <summary>
        /// Enabled for an unpaid posting with a sale Acct whose products are all linked. The status
        /// must be delivered with a payout other than "0.00", or cancelled or not_accepted.
        /// </summary>
        public ICommand FinishPostingCommand
        {
            get
            {
                if (finishPostingCommand == null)
                {
                    finishPostingCommand = new RelayCommand(
                        FinishPosting, (obj) =>
                        {
                            if(SelectedPosting != null && !SelectedPosting.PaymentCompleted)
                            {
                                if ((SelectedPosting.Status == "delivered" && SelectedPosting.Payout_price != "0.00") || (SelectedPosting.Status == "cancelled" || SelectedPosting.Status == "not_accepted"))
                                {
                                    if (!string.IsNullOrEmpty(SelectedPosting.Acct))
                                    {
                                        return SelectedPosting.ProductInfos.All(pi => pi.WhGoodRow != null && pi.WhGoodRow.Id > 0);
                                    }
                                }
                            }

                            return false;
                        });
                }
                return finishPostingCommand;
            }
        }
        /// <summary>
        /// Closes the payment for a sale. It first adds the marketplace commission, then either
        /// completes the payment (delivered) or removes the goods and then completes it (cancelled
        /// or not_accepted). Each step runs only if the one before it succeeded.
        /// </summary>
        private void FinishPosting(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка...";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    int instNmb = int.Parse(SelectedPosting.Acct);
                    // Ozon_price is parsed with the thread culture set above. A malformed value
                    // lands in the catch.
                    double payment = double.Parse(SelectedPosting.Ozon_price);

                    if(DbHelper.AddOzonCommissionToSale(instNmb, payment))
                    {
                        switch (SelectedPosting.Status)
                        {
                            case "delivered":
                                if(DbHelper.CompletePayment(instNmb))
                                {
                                    UIHelper.ShowMessage("Данные об оплате внесены успешно");
                                    // Marking the posting paid disables FinishPosting and
                                    // EditDeliveringPrice for it after the refresh.
                                    SelectedPosting.PaymentCompleted = true;
                                    RefreshPostingCollection();
                                }
                                else
                                {
                                    UIHelper.ShowMessage($"Не удалось внести данные об оплате для продажи({instNmb})");
                                    LogHelper.WriteLog($"Не удалось внести данные об оплате для продажи({instNmb})");
                                }
                                break;
                            case "cancelled":
                            case "not_accepted":
                                // A cancelled or not-accepted posting has its goods cleared from
                                // the sale before the payment is completed.
                                if(DbHelper.ClearGoodsFromSale(instNmb))
                                {
                                    if(DbHelper.CompletePayment(instNmb))
                                    {
                                        UIHelper.ShowMessage("Данные об оплате внесены успешно");
                                        SelectedPosting.PaymentCompleted = true;
                                        RefreshPostingCollection();
                                    }
                                    else
                                    {
                                        UIHelper.ShowMessage($"Не удалось внести данные об оплате для продажи({instNmb})");
                                        LogHelper.WriteLog($"Не удалось внести данные об оплате для продажи({instNmb})");
                                    }
                                }
                                else
                                {
                                    UIHelper.ShowMessage($"Не удалось очистить список товаров для продажи({instNmb})");
                                    LogHelper.WriteLog($"Не удалось очистить список товаров для продажи({instNmb})");
                                }
                                break;
                            // The can-execute check admits no other status, so this branch only
                            // ends the switch.
                            default:
                                break;
                        }
                    }
                    else
                    {
                        UIHelper.ShowMessage($"Не удалось добавить комиссию Ozon для продажи({instNmb})");
                        LogHelper.WriteLog($"Не удалось добавить комиссию Ozon для продажи({instNmb})");
                    }

                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }
                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        private bool isContentVisible = true;
        /// <summary>
        /// Gives 0 when the content is shown and 180 when it is hidden. It is raised together with
        /// IsContentVisible, since it is computed from it.
        /// </summary>
        public double TransfAngle 
        { 
            get => IsContentVisible ? 0 : 180;
        }
        public bool IsContentVisible
        {
            get => isContentVisible;
            set
            {
                isContentVisible = value;
                OnPropertyChanged("IsContentVisible");
                OnPropertyChanged("TransfAngle");
            }
        }
        #region ExpandMessageCommand
        private RelayCommand expandMessageCommand;
        public ICommand ExpandMessageCommand
        {
            get { if (expandMessageCommand == null) { expandMessageCommand = new RelayCommand(ExpandMessage); } return expandMessageCommand; }
        }
        /// <summary>
        /// Flips IsContentVisible. It needs no busy check, because it only changes view state.
        /// </summary>
        private void ExpandMessage(object commandParameter)
        {
            IsContentVisible = !IsContentVisible;
        }
        #endregion


        #region LoadWatchingPostingsListCommand
        private RelayCommand loadWatchingPostingsListCommand;
        public ICommand LoadWatchingPostingsListCommand
        {
            get { if (loadWatchingPostingsListCommand == null) { loadWatchingPostingsListCommand = new RelayCommand(LoadWatchingPostingsList); } return loadWatchingPostingsListCommand; }
        }
        /// <summary>
        /// Reloads the postings the database lists as unpaid, fetching each one by its number with
        /// one request after another. The progress message shows, for example, "Loading 3/10...".
        /// </summary>
        private void LoadWatchingPostingsList(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка продаж из Склад Про..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var list = DbHelper.GetUnpaidOzonPostingNumbers();
                    var postingInfos = new List<PostingInfo>();
                    int counter = 0;
                    foreach (var postingNumber in list)
                    {
                        counter++;
                        LoadMsg = $" Loading {counter}/{list.Count}...";

                        var response = OzonApiFacade.PostingFbsGet(
                                postingNumber,
                                new Models.Ozon.PostingFbsGet.postingv3FbsPostingWithParams(
                                        true,
                                        true,
                                        true,
                                        false
                                    )
                            );
                        // A posting with no result is logged and left out, and the loop goes on
                        // with the next number.
                        if (response.result == null)
                        {
                            LogHelper.WriteLog($"Не удалось получить ответ({postingNumber})");
                        }
                        else
                        {
                            postingInfos.Add((PostingInfo)response.result);
                        }
                    }

                    // Any exception in the loop skips this line, so the collection keeps its old
                    // content.
                    FillCollection(PostingViewCollection, postingInfos);
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region LoadPostingByIdCommand
        private RelayCommand loadPostingByIdCommand;
        public ICommand LoadPostingByIdCommand
        {
            get { if (loadPostingByIdCommand == null) { loadPostingByIdCommand = new RelayCommand(LoadPostingById); } return loadPostingByIdCommand; }
        }
        /// <summary>
        /// Replaces the list with the one posting whose number the user enters.
        /// </summary>
        private void LoadPostingById(object commandParameter)
        {
            if (IsLoading) { return; }

            var inputWindow = new AskValueWindow("Введите номер", "Номер отправления:", false);
            var dialogResult = inputWindow.ShowDialog();
            if(dialogResult == false)
            {
                return;
            }
            var postingNumber = inputWindow.value;

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка данных об отправлении..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    var postingInfos = new List<PostingInfo>();

                    var response = OzonApiFacade.PostingFbsGet(
                                postingNumber,
                                new Models.Ozon.PostingFbsGet.postingv3FbsPostingWithParams(
                                        true,
                                        true,
                                        true,
                                        false
                                    )
                            );
                    // When nothing comes back, the empty list still goes to FillCollection, so the
                    // collection ends up cleared.
                    if (response.result == null)
                    {
                        UIHelper.ShowMessage("Не удалось получить ответ");
                        LogHelper.WriteLog($"Не удалось получить ответ");
                    }
                    else
                    {
                        postingInfos.Add((PostingInfo)response.result);
                    }

                    FillCollection(PostingViewCollection, postingInfos);
                }
                catch (Exception e)
                {
                    UIHelper.ShowMessage("Что-то пошло не так(");
                    LogHelper.WriteLog($"{e.Message}\n{e.StackTrace}");
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region PostingLeftDoubleClickCommand
        private RelayCommand postingLeftDoubleClickCommand;
        public ICommand PostingLeftDoubleClickCommand
        {
            get { if (postingLeftDoubleClickCommand == null) { postingLeftDoubleClickCommand = new RelayCommand(PostingLeftDoubleClick, (obj) => selectedPosting != null); } return postingLeftDoubleClickCommand; }
        }
        /// <summary>
        /// Opens a non-modal details window for the selected posting. The window is created through
        /// the dispatcher, because WPF windows belong to the UI thread. Show returns at once, so
        /// the busy flag clears as soon as the window opens.
        /// </summary>
        private void PostingLeftDoubleClick(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    dispatcher.Invoke(() => {
                        var postingFullInfoWindow = new PostingFullInfoWindow(SelectedPosting);
                        postingFullInfoWindow.Show();
                        return 1;
                    });
                }
                catch (Exception)
                {
                    throw;
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion

        #region ProductLeftDoubleClickCommand
        private RelayCommand productLeftDoubleClickCommand;
        public ICommand ProductLeftDoubleClickCommand
        {
            get { if (productLeftDoubleClickCommand == null) { productLeftDoubleClickCommand = new RelayCommand(ProductLeftDoubleClick, (obj) => selectedProduct != null); } return productLeftDoubleClickCommand; }
        }
        /// <summary>
        /// Same as PostingLeftDoubleClick, for the selected product's details window.
        /// </summary>
        private void ProductLeftDoubleClick(object commandParameter)
        {
            if (IsLoading) { return; }

            IsLoading = true;
            cancelTokenSource = new CancellationTokenSource();
            token = cancelTokenSource.Token;
            LoadMsg = "Загрузка..";

            Task.Factory.StartNew(() =>
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfoHelper.SetUICulture($"bg-BG");
                try
                {
                    dispatcher.Invoke(() => {
                        var postingProductInfoWindow = new PostingProductInfoWindow(SelectedProduct);
                        postingProductInfoWindow.Show();
                        return 1;
                    });
                }
                catch (Exception)
                {
                    throw;
                }

                LoadMsg = string.Empty;
                IsLoading = false;
            }, token);
        }
        #endregion
    }
}
