/*
 * Backs a window that lists sales (operation type 2) within a date-and-time range, with one tab
 * per operator, and lets the user drop sales from a tab and merge the rest per partner.
 * SearchSales loads the sales and replaces every sale already linked to a merged account with a
 * single entry built from that account's source accounts. It then groups the sales by operator
 * into ContentModel tabs. Each ContentModel keeps its own working copy of its sales and a running
 * total. MergeCommand writes the account links to the database and raises MergeComplete; the
 * parent hears this only for the selected tab and answers by running SearchSales again.
 */
namespace InvoiceKazakhstan.Models.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.ComponentModel;
    using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
    using System.Collections.ObjectModel;
    using InvoiceKazakhstan.Facades;
    using TelbebexUtilityCenter;
    using System.Windows;

    public class SelectSalesByDateTimeRangeViewModel : INotifyPropertyChanged
    {
        private DateTime? dateFrom;
        public DateTime? DateFrom
        {
            get { return dateFrom; }
            set
            {
                dateFrom = value;
                OnPropertyChanged("DateFrom");
            }
        }
        private DateTime? dateTo;
        public DateTime? DateTo
        {
            get { return dateTo; }
            set
            {
                dateTo = value;
                OnPropertyChanged("DateTo");
            }
        }
        
        private int hoursFrom;
        public int HoursFrom
        {
            get { return hoursFrom; }
            set
            {
                // Wraps values past the day, so 25 becomes 1. The C# remainder keeps the sign, so
                // -1 stays -1, and SearchSales then throws ArgumentOutOfRangeException when it
                // builds the DateTime.
                hoursFrom = value % 24;
                OnPropertyChanged("HoursFrom");
            }
        }
        private int minutesFrom;
        public int MinutesFrom
        {
            get { return minutesFrom; }
            set
            {
                // The same wrap applies to minutes: 75 becomes 15, and negative values pass
                // through unchanged.
                minutesFrom = value % 60;
                OnPropertyChanged("MinutesFrom");
            }
        }
        private int hoursTo;
        public int HoursTo
        {
            get { return hoursTo; }
            set
            {
                hoursTo = value % 24;
                OnPropertyChanged("HoursTo");
            }
        }
        private int minutesTo;
        public int MinutesTo
        {
            get { return minutesTo; }
            set
            {
                minutesTo = value % 60;
                OnPropertyChanged("MinutesTo");
            }
        }

        /// <summary>
        /// Cleared and rebuilt by each SearchSales; only the tab held in SelectedTab has
        /// Content_PropertyChanged attached.
        /// </summary>
        public ObservableCollection<MyTabItem<string, ContentModel>> Tabs { get; set; }
        private MyTabItem<string, ContentModel> selectedTab;
        public MyTabItem<string, ContentModel> SelectedTab
        {
            get
            {
                return selectedTab;
            }
            set
            {
                // Moves the MergeComplete listener from the old tab's content to the new one, so
                // only the selected tab can trigger a new search; any tab assigned here must have
                // a non-null Content.
                if (selectedTab != null)
                    selectedTab.Content.PropertyChanged -= Content_PropertyChanged;
                selectedTab = value;
                if (selectedTab != null)
                    selectedTab.Content.PropertyChanged += Content_PropertyChanged;
                OnPropertyChanged("SelectedTab");
            }
        }

        private void Content_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only MergeComplete matters here; changes such as totalSum or selectedItems are
            // ignored.
            if (e.PropertyName == "MergeComplete")
            {
                SearchSales();
            }
        }
        
        public SelectSalesByDateTimeRangeViewModel()
        {
            // The default range runs from yesterday 09:00 to today 09:00, because SearchSales uses
            // only the date part of DateFrom and DateTo and takes the time from the hour and
            // minute fields.
            DateFrom = DateTime.Now.AddDays(-1);
            DateTo = DateTime.Now;
            HoursFrom = 9;
            MinutesFrom = 0;
            HoursTo = 9;
            MinutesTo = 0;
            Tabs = new ObservableCollection<MyTabItem<string, ContentModel>>();
        }

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        private RelayCommand searchCommand;
        public RelayCommand SearchCommand
        {
            get
            {
                return searchCommand ??
                      (searchCommand = new RelayCommand(obj =>
                      {
                          SearchSales();
                      },
                      (obj) => true));
            }
        }

        private void SearchSales()
        {
            // Unless both dates are set, the only effect is a message asking for the period.
            if (dateFrom.HasValue && dateTo.HasValue)
            {
                // Seconds are fixed at 0, and the time of day in DateFrom and DateTo is replaced
                // by the hour and minute fields.
                DateTime from = new DateTime(dateFrom.Value.Year, dateFrom.Value.Month, dateFrom.Value.Day, HoursFrom, MinutesFrom, 0);
                DateTime to = new DateTime(dateTo.Value.Year, dateTo.Value.Month, dateTo.Value.Day, HoursTo, MinutesTo, 0);
                var menagerList = LoadOperationList(from, to, 2);
                List<int> mergedAccts = new List<int>();
                int index = 0;
                // index advances only when nothing is removed, since a removal shifts the
                // following entries down by one. Example: for accounts 10, 11 and 12, where 10 and
                // 11 map to merged account 50 and 12 maps to 0, the list becomes [12] and
                // mergedAccts becomes [50].
                while (index < menagerList.Count)
                {
                    int mergedId = InvoiceKZOperationInfoRow.GetMergedAcct(menagerList[index].Acct);
                    if (mergedId != 0)
                    {
                        // Several sales that share one merged account add it only once.
                        if (!mergedAccts.Contains(mergedId))
                            mergedAccts.Add(mergedId);
                        menagerList.Remove(menagerList[index]);
                    }
                    else
                    {
                        index++;
                    }
                }

                foreach (int accnt in mergedAccts)
                {
                    // Each merged account comes back as one entry built from the list of its
                    // source accounts; in the example, the list ends as 12 followed by one entry
                    // for the sources of 50.
                    menagerList.Add(new MyOperationInfo(InvoiceKZOperationInfoRow.GetSrcAccts(accnt), 2));
                }

                // Old tabs are removed before new ones are added; if no sales are found the list
                // stays empty and SelectedTab keeps its previous value.
                Tabs.Clear();
                
                // GroupBy yields groups in the order each operator id first appears, so tab order
                // follows the order of menagerList.
                foreach (List<MyOperationInfo> grlist in menagerList.GroupBy(i => i.OperatorRow.Id).Select(gr => {
                    List <MyOperationInfo> grlist = new List<MyOperationInfo>();
                    gr.ToList().ForEach(item => { grlist.Add(item); });
                    return grlist;
                }).ToList())
                {
                    ObservableCollection<MyOperationInfo> myOperationsInfo = new ObservableCollection<MyOperationInfo>();
                    foreach(MyOperationInfo item in grlist)
                    {
                        myOperationsInfo.Add(item);
                    }
                    // The header comes from the first sale of the group; every group has at least
                    // one sale, so grlist[0] exists.
                    Tabs.Add(new MyTabItem<string, ContentModel>() { Header = grlist[0].OperatorRow.Name2, Content = new ContentModel(myOperationsInfo) });
                    // Runs on every pass of the loop and reselects the first tab each time;
                    // assigning the same tab again only detaches and reattaches the same handler.
                    if(Tabs.Count > 0)
                    {
                        SelectedTab = Tabs[0];
                    }
                }
            }
            else
            {
                SessionDataManagerFacade.ShowMessage("Укажите период");
            }
        }

        /// <summary>
        /// Builds one entry per account id, in the order the ids are returned, each tagged with
        /// operType.
        /// </summary>
        private List<MyOperationInfo> LoadOperationList(DateTime from, DateTime to, int operType)
        {
            List<MyOperationInfo> operations = new List<MyOperationInfo>();
            foreach (int acct in OperationRow.GetAcctsByDates(from, to, operType))
            {
                operations.Add(new MyOperationInfo(acct, operType));
            }
            return operations;
        }

        
        /// <summary>
        /// Content of one operator tab: source holds the sales handed in, filtredItems is a
        /// separate copy the user can shrink, and totalSum is the sum of TotalAmount over
        /// filtredItems.
        /// </summary>
        public class ContentModel : INotifyPropertyChanged
        {
            private ObservableCollection<MyOperationInfo> FiltredItems;
            private ObservableCollection<MyOperationInfo> SelectedItems;
            private double TotalSum;

            public ObservableCollection<MyOperationInfo> source { get; set; }
            public ObservableCollection<MyOperationInfo> filtredItems
            {
                get
                {
                    return FiltredItems;
                }
                set
                {
                    // Moves the CollectionChanged handler to the new collection so that totalSum
                    // follows adds and removes; the setter raises no PropertyChanged itself.
                    if (FiltredItems != null)
                        FiltredItems.CollectionChanged -= FiltredItems_CollectionChanged;
                    FiltredItems = value;
                    if (FiltredItems != null)
                        FiltredItems.CollectionChanged += FiltredItems_CollectionChanged;
                }
            }
            private void FiltredItems_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
            {
                // Recomputes the whole sum on every change instead of adjusting it, so any kind of
                // change, Clear included, leaves the total correct.
                totalSum = filtredItems.Sum(x => x.TotalAmount);
            }
            public ObservableCollection<MyOperationInfo> selectedItems
            {
                get
                {
                    return SelectedItems;
                }
                set
                {
                    SelectedItems = value;
                    OnPropertyChanged("selectedItems");
                }
            }
            public double totalSum
            {
                get
                {
                    return TotalSum;
                }
                set
                {
                    TotalSum = value;
                    OnPropertyChanged("totalSum");
                }
            }

            public ContentModel()
            {
                // totalSum stays 0 here because source starts empty.
                source = new ObservableCollection<MyOperationInfo>();
                filtredItems = this.getFiltredItems();
                selectedItems = new ObservableCollection<MyOperationInfo>();
            }
            public ContentModel(ObservableCollection<MyOperationInfo> _source)
            {
                source = _source;
                filtredItems = this.getFiltredItems();
                // Assigning a new collection raises no CollectionChanged, so the initial total is
                // computed explicitly.
                totalSum = filtredItems.Sum(x => x.TotalAmount);
                selectedItems = new ObservableCollection<MyOperationInfo>();
            }

            /// <summary>
            /// Returns a new collection, so removing from filtredItems never touches source.
            /// </summary>
            private ObservableCollection<MyOperationInfo> getFiltredItems()
            {
                ObservableCollection<MyOperationInfo> items = new ObservableCollection<MyOperationInfo>();
                foreach (MyOperationInfo item in source)
                {
                    items.Add(item);
                }

                return items;
            }

            public event PropertyChangedEventHandler PropertyChanged;
            public void OnPropertyChanged(string prop = "")
            {
                if (PropertyChanged != null)
                    PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }

            private RelayCommand removeSaleCommand;
            public RelayCommand RemoveSaleCommand
            {
                get
                {
                    return removeSaleCommand ??
                          (removeSaleCommand = new RelayCommand(obj =>
                          {
                              // count is read once before the loop, so the loop runs that many
                              // times, and each pass removes whatever sits at index 0 of
                              // selectedItems from filtredItems; each removal updates totalSum
                              // through CollectionChanged.
                              int i = 0;
                              int count = selectedItems.Count;
                              while (i < count)
                              {
                                  filtredItems.Remove(selectedItems[0]);
                                  i++;
                              }
                          },
                          (obj) => true));
                }
            }

            private RelayCommand mergeCommand;
            public RelayCommand MergeCommand
            {
                get
                {
                    return mergeCommand ??
                          (mergeCommand = new RelayCommand(obj =>
                          {
                              // Nothing is written when the tab holds one sale or none; the check
                              // counts the whole tab, so a partner group of one sale is still
                              // processed when other partners are present.
                              if (filtredItems.Count > 1)
                              {
                                  foreach (List<MyOperationInfo> grlist in filtredItems.GroupBy(i => i.PartnerRow.Id).Select(gr => {
                                      List<MyOperationInfo> list = new List<MyOperationInfo>();
                                      gr.ToList().ForEach(item => { list.Add(item); });
                                      return list;
                                  }).ToList())
                                  {
                                      // For each partner, the highest account id becomes the
                                      // target and the latest date becomes the merge date; for
                                      // accounts 101 and 105 the target is "105".
                                      string mainSellId = grlist.Select(i => i.Acct).Max().ToString();
                                      DateTime maxDate = grlist.Select(i => i.Date).Max();
                                      foreach (MyOperationInfo item in grlist)
                                      {
                                          // Sales that already have a type-2 document for the
                                          // session TIN are left out of the merge.
                                          if(!InvoiceKZDocumentsInfoRow.HasDocument(item.Acct,2, SessionDataManagerFacade.getSessionTin()))
                                          {
                                              List<int> srcAccts = InvoiceKZOperationInfoRow.GetSrcAccts(item.Acct);
                                              // A non-empty srcAccts means this account already
                                              // stands for sales merged earlier.
                                              if (srcAccts.Count > 0)
                                              {
                                                  // Adds a link from the account to the target only
                                                  // when the account is not among its own sources.
                                                  if (!srcAccts.Contains(item.Acct))
                                                  {
                                                      string elogSql = "Direct Insert Into InvoiceKZOperationsInfo (AcctID, SrcAcctID, OperType, Date) Values  (?,?,?,?)";
                                                      GlobalData.WHPro.dbApp.ExecuteNonQuery(elogSql, mainSellId,  item.Acct, 2,maxDate);
                                                  }
                                                  // Repoints every source account that still lacks a
                                                  // document to the new target and date, which folds
                                                  // the earlier merge into this one.
                                                  foreach (int val in srcAccts)
                                                  {
                                                      if (!InvoiceKZDocumentsInfoRow.HasDocument(val, 2, SessionDataManagerFacade.getSessionTin()))
                                                      {
                                                          GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Update InvoiceKZOperationsInfo Set AcctID = ? , Date = ? Where SrcAcctID = ? and OperType = ?", mainSellId, maxDate, val, 2);
                                                      }
                                                  }
                                              }
                                              else
                                              {
                                                  // A sale never merged before gets one row linking it
                                                  // to the target; the target sale gets such a row
                                                  // too, pointing to itself, for example (105, 105).
                                                  string elogSql = "Direct Insert Into InvoiceKZOperationsInfo (AcctID, SrcAcctID, OperType, Date) Values  (?,?,?,?)";
                                                  GlobalData.WHPro.dbApp.ExecuteNonQuery(elogSql, mainSellId, item.Acct, 2, maxDate);
                                              }
                                          }
                                      }
                                  }
                                  // Raised after all partner groups are written; if this is the
                                  // selected tab, the parent view model reruns SearchSales, so the
                                  // merged sales reappear as combined entries.
                                  OnPropertyChanged("MergeComplete");
                                  SessionDataManagerFacade.ShowMessage("Продажи объединены");
                              }
                          },
                          (obj) => true));
                }
            }
                      
        }
    }
}
