/*
 * Backs a goods-selection window: it reads the goods group tree from GoodsGroups on construction,
 * loads the goods of a chosen group and all its subgroups, narrows them by a search string and
 * shows them page by page. Data flows from Goods to FiltredGoods to ViewedGoods. Setting Goods
 * resets the filter to that list, setting FiltredGoods recomputes LastPage and selects page 1, and
 * setting CurPage copies that page into ViewedGoods on the dispatcher thread. IsLoading is the
 * shared busy flag: guarded commands do nothing while it is true, and edits to shown rows reach
 * ChangedItems only while it is false.
 */
using TelbebexUtilityCenter;
using InvoiceKazakhstan.Facades;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Threading;

namespace InvoiceKazakhstan.Models
{
    public class SelectGoodViewModel2 : INotifyPropertyChanged
    {
        #region Задачи синхронизации
        /// <summary>
        /// Replaced with a new source each time SetSelectedItemCommand starts a load; its token is
        /// only handed to the Task constructor.
        /// </summary>
        private CancellationTokenSource cancelTokenSource;
        private CancellationToken token;
        #endregion

        #region Поля
        /// <summary>
        /// Rows whose PropertyChanged fired while IsLoading was false; a row is appended on each
        /// change with no duplicate check, so a row edited twice appears twice.
        /// </summary>
        List<GoodRow> ChangedItems;
        private bool isLoading;

        /// <summary>
        /// One-based page index into FiltredGoods, kept within 1..LastPage by the CurPage setter.
        /// </summary>
        private int curPage;
        private int lastPage;
        private int perPage;

        public ObservableCollection<GoodGroup> goodGroups;
        public List<GoodRow> goods;
        /// <summary>
        /// Captured from the thread that constructs the view model, so FIllViewProducts and the
        /// load command run their work on that thread.
        /// </summary>
        private Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

        /// <summary>
        /// Either the very same list object as goods (no filter active) or a search result; the
        /// FiltredGoods setter relies on that identity when deciding what to clear.
        /// </summary>
        public List<GoodRow> filtredGoods;
        /// <summary>
        /// Static, so all instances share one lock while refilling ViewedGoods.
        /// </summary>
        private static object locker = new object();

        /// <summary>
        /// Holds only the current page, a slice of FiltredGoods.
        /// </summary>
        public ObservableCollection<GoodRow> viewedGoods;

        public string filtrerString;

        private bool goodIsSelected;

        private bool isSelectButtonVisible;

        private GoodRow selectedGood;

        private GoodGroup selectedGroup;
        #endregion

        #region Конструкторы класса
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public SelectGoodViewModel2()
        {
            IsLoading = true;
            // Page size; with 30000 rows per page, 65000 filtered goods give a LastPage of 3.
            PerPage = 30000;
            goods = new List<GoodRow>();
            viewedGoods = new ObservableCollection<GoodRow>();
            filtredGoods = new List<GoodRow>();
            ChangedItems = new List<GoodRow>();
            DataTable goodGroupsDataTable = GlobalData.WHPro.dbApp.ExecuteDataset(
                "Direct SELECT * From GoodsGroups"
                ).Tables[0];

            // Starting from an empty prefix, the recursion yields the top-level groups
            // (three-character codes) with their subgroups nested in GoodGr.
            GoodGroups = GetInnerGroups(goodGroupsDataTable, string.Empty);

            //Получение и добавление в общий список групп записей "Без группы" с кодом "-1"
            GoodGroups.Insert(0, GetServiceGroup());

            IsLoading = false;
        }

        /// <summary>
        /// A call written new SelectGoodViewModel2() binds to the parameterless constructor, not to
        /// this one with its default argument, so only calls to this one set IsSelectButtonVisible;
        /// the other leaves it false.
        /// </summary>
        public SelectGoodViewModel2(bool selectMode = true)
        {
            IsLoading = true;
            PerPage = 30000;
            goods = new List<GoodRow>();
            viewedGoods = new ObservableCollection<GoodRow>();
            filtredGoods = new List<GoodRow>();
            ChangedItems = new List<GoodRow>();

            DataTable goodGroupsDataTable = GlobalData.WHPro.dbApp.ExecuteDataset(
                "Direct SELECT * From GoodsGroups"
                ).Tables[0];
            GoodGroups = GetInnerGroups(goodGroupsDataTable, string.Empty);

            //Получение и добавление в общий список групп записей "Без группы" с кодом "-1"
            GoodGroups.Insert(0, GetServiceGroup());

            IsSelectButtonVisible = selectMode;
            IsLoading = false;
        }

        /// <summary>
        /// Looks up the group whose Code is '-1'; unless exactly one such row exists, it returns a
        /// GoodGroup with default Id and Name.
        /// </summary>
        private GoodGroup GetServiceGroup()
        {
            GoodGroup sg = new GoodGroup();
            string query = "Direct Select * from GoodsGroups where Code ='-1'";
            DataTable gTable =
            GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
            DataRow[] dataRows = gTable.Select();
            if (dataRows.Length == 1)
            {
                sg.Id = (int)dataRows[0]["ID"];
                sg.Name = dataRows[0]["Name"].ToString();
            }
            return sg;
        }

        /// <summary>
        /// Builds one tree level: each '_' in a LIKE pattern matches exactly one character, so
        /// prefix "" selects codes of length 3 and prefix "001" selects six-character codes
        /// starting with "001"; each match then recurses with its own code as the prefix.
        /// </summary>
        private ObservableCollection<GoodGroup> GetInnerGroups(DataTable partnerGroupsTable, string parametr)
        {
            ObservableCollection<GoodGroup> innerList = new ObservableCollection<GoodGroup>();
            parametr += "___";
            string query = "Direct Select * from GoodsGroups where Code LIKE ?";
            DataTable gTable =
            GlobalData.WHPro.dbApp.ExecuteDataset(query, parametr).Tables[0];
            DataRow[] dataRows = gTable.Select();
            if (dataRows.Length > 0)
            {
                foreach (DataRow dataRow in dataRows)
                {
                    int id = (int)dataRow["ID"];
                    // Reusing parametr here does not affect this level, because the query has
                    // already run; each child recursion gets its own code.
                    parametr = dataRow["Code"].ToString();
                    string name = dataRow["Name"].ToString();

                    GoodGroup newGroup = new GoodGroup(id, name);
                    newGroup.GoodGr = GetInnerGroups(partnerGroupsTable, parametr);
                    innerList.Add(newGroup);
                }
            }

            return innerList;
        }
        #endregion

        #region Свойства
        public bool IsLoading
        {
            get { return isLoading; }
            set
            {
                isLoading = value;
                OnPropertyChanged("IsLoading");
            }
        }

        public int CurPage
        {
            get { return curPage; }
            set
            {
                // Values outside 1..LastPage are ignored and ViewedGoods is not refilled, which is
                // why FiltredGoods sets LastPage first: with lastPage still 0, CurPage = 1 would
                // be rejected.
                if (value > 0 && value <= LastPage)
                {
                    curPage = value;
                    FIllViewProducts();
                    OnPropertyChanged("CurPage");
                }
            }
        }

        /// <summary>
        /// Заполнение пользовательского представления (формирование постраничностного представления)
        /// </summary>
        private void FIllViewProducts()
        {

            // Invoke runs the refill synchronously on the captured dispatcher thread, where the
            // bound ObservableCollection is changed, and blocks the caller until it finishes.
            dispatcher.Invoke(new Action(() =>
            {
                Thread thread = Thread.CurrentThread;
                lock (locker)
                {
                    ViewedGoods.Clear();
                    // For page 3 with PerPage 30000 and 65000 rows, i runs from 60000 to 64999;
                    // the Count check stops the last, partial page.
                    for (int i = PerPage * (curPage - 1); (i < PerPage * CurPage) && (i < FiltredGoods.Count); i++)
                    {
                        ViewedGoods.Add(FiltredGoods[i]);
                        // Because rows subscribe here, only rows that have been shown on a page
                        // report edits to ChangedItems.
                        FiltredGoods[i].PropertyChanged += SelectGoodViewModel_PropertyChanged;
                    }
                }
            }));
        }

        /// <summary>
        /// Обработчик события при изменении одной из записей из представления
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void SelectGoodViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Changes raised while IsLoading is true, such as during a load or while the details
            // dialog is open, are not recorded.
            if (!IsLoading)
            {
                ChangedItems.Add((GoodRow)sender);
            }

        }

        public int LastPage
        {
            get { return lastPage; }
            set
            {
                lastPage = value;
                OnPropertyChanged("lastPage");
            }
        }

        public int PerPage
        {
            get { return perPage; }
            set
            {
                perPage = value;
                OnPropertyChanged("PerPage");
            }
        }

        public ObservableCollection<GoodGroup> GoodGroups
        {
            get { return goodGroups; }
            set
            {
                goodGroups = value;
                OnPropertyChanged("GoodGroups");
            }
        }

        public List<GoodRow> Goods
        {
            get { return goods; }
            set
            {
                //Если ли записи в переменной
                if (goods != null)
                {
                    // Clearing empties the old list object itself, so anyone else holding that
                    // list, such as FiltredGoods when no filter is active, sees it empty.
                    goods.Clear();
                }
                goods = value;

                //Запись представления с учетом фильтра
                FiltredGoods = Goods;

                //Информирование об изменении переменной
                OnPropertyChanged("Goods");
            }
        }
        public List<GoodRow> FiltredGoods
        {
            get { return filtredGoods; }
            set
            {
                //Очистка существующих данных (если есть таковые)
                if (filtredGoods != null && filtredGoods != goods)
                {
                    // The old filtered list is cleared only when it is a search result; when it is
                    // the goods list itself, clearing it would wipe the unfiltered data.
                    filtredGoods.Clear();
                }

                //Запись значения в переменную
                filtredGoods = value;

                //Пересчет последней страницы
                if (filtredGoods.Count > 0)
                {
                    // Ceiling division: 60000 rows give 60000 / 30000 = 2 pages, and 65000 rows
                    // give 2 + 1 = 3.
                    LastPage = (filtredGoods.Count % PerPage) == 0 ?
                                filtredGoods.Count / PerPage : (filtredGoods.Count / PerPage) + 1;
                }
                else
                {
                    // An empty list still counts as one page, so CurPage = 1 is accepted and
                    // ViewedGoods ends up empty.
                    LastPage = 1;
                }

                //Выбор первой страницы
                CurPage = 1;

                //Информирование об изменении переменной
                OnPropertyChanged("FiltredGoods");
            }
        }

        public ObservableCollection<GoodRow> ViewedGoods
        {
            get { return viewedGoods; }
            set
            {
                viewedGoods = value;

                //Информирование об изменении переменной
                OnPropertyChanged("ViewedGoods");
            }
        }

        /// <summary>
        /// Строка для фильтрации
        /// </summary>
        public string FilterString
        {
            get { return filtrerString; }
            set
            {
                filtrerString = value;

                // Only strings of two or more characters run GoodRow.LoadGoodRowsByString, which
                // receives just the string and not the selected group; empty, null or
                // one-character input restores the full Goods list.
                if (!string.IsNullOrEmpty(value) && value.Length > 1)
                {
                    // Clearing the selection first also turns GoodIsSelected off.
                    SelectedGood = null;
                    IsLoading = true;
                    FiltredGoods = GoodRow.LoadGoodRowsByString(FilterString);
                    IsLoading = false;
                }
                else
                {
                    FiltredGoods = Goods;
                }

                OnPropertyChanged("FiltrerString");
            }
        }

        /// <summary>
        /// Значение для доступности кнопок по управлению одной записью
        /// </summary>
        public bool GoodIsSelected
        {
            get { return goodIsSelected; }
            set
            {
                goodIsSelected = value;
                OnPropertyChanged("GoodIsSelected");
            }
        }

        public bool IsSelectButtonVisible
        {
            get
            {
                return isSelectButtonVisible;
            }
            set
            {
                isSelectButtonVisible = value;
                OnPropertyChanged("IsSelectButtonVisible");
            }
        }


        /// <summary>
        /// Выбранная запись
        /// </summary>
        public GoodRow SelectedGood
        {
            get { return selectedGood; }
            set
            {
                selectedGood = value;

                //Установка доступности кнопок
                if (value != null)
                {
                    GoodIsSelected = true;
                }
                else
                {
                    GoodIsSelected = false;
                }

                //Информирование об изменении переменной
                OnPropertyChanged("SelectedGood");
            }
        }

        public GoodGroup SelectedGroup
        {
            get { return selectedGroup; }
            set
            {
                selectedGroup = value;

                OnPropertyChanged("SelectedGroup");
            }
        }
        #endregion

        #region Events
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region Methods
        /// <summary>
        /// Уведомляет интерфейс об изменениии определенного параметра,
        /// если в параметрах не указан ни один, то будут обновлены все параметры
        /// </summary>
        /// <param name="prop">Свойство, которое изменилось</param>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }
        #endregion

        #region Команды

        #region SetSelectedItemCommand

        RelayCommand setSelectedItemCommand;
        public RelayCommand SetSelectedItemCommand
        {
            get
            {
                // Created on first read and cached, so bindings always get the same command
                // instance.
                return setSelectedItemCommand ??
                  (setSelectedItemCommand = new RelayCommand(obj =>
                  {
                      if (IsLoading == false
                        && obj != null)
                      {
                          IsLoading = true;
                          cancelTokenSource = new CancellationTokenSource();
                          token = cancelTokenSource.Token;
                          Task task = new Task(() =>
                          {
                              // The culture is set on the worker thread only; the work inside
                              // Invoke runs on the dispatcher thread with that thread's culture.
                              Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                              // Reading the tree view and all database loading run inside Invoke
                              // on the dispatcher thread, so the task thread only waits for them.
                              dispatcher.Invoke(new Action(() =>
                              {
                                  // obj must be a SelectGoodWindow2; the as cast yields null for
                                  // anything else, and the next line would then throw.
                                  InvoiceKazakhstan.UserControls.SelectGoodWindow2 window =
                                      obj as InvoiceKazakhstan.UserControls.SelectGoodWindow2;
                                  SelectedGroup = window.tvGoods.SelectedItem as GoodGroup;

                                  List<GoodRow> gl = new List<GoodRow>();

                                  // With no group selected in the tree, Goods keeps its previous
                                  // list.
                                  if (SelectedGroup != null)
                                  {
                                      GetInnerGoods(SelectedGroup, ref gl);
                                      // Assigning Goods resets the filter and shows page 1 of the
                                      // new list; IsLoading is still true, so these updates are
                                      // not recorded as edits.
                                      Goods = gl;
                                  }
                              }));

                              // IsLoading is cleared from the task thread after Invoke returns.
                              IsLoading = false;
                          }, token);
                          task.Start();
                      }
                  }
                  ));
            }
        }

        /// <summary>
        /// Collects goods depth-first into one list, so a group's own goods come before those of
        /// its subgroups; LoadInvoiceKZGoodsInfoList is called once for each row as it is added.
        /// </summary>
        void GetInnerGoods(GoodGroup _selectedGroup, ref List<GoodRow> _goods)
        {
            // A group with Id 1 has its goods fetched with group id -1; every other group uses its
            // own Id.
            if (_selectedGroup.Id == 1)
            {
                foreach (GoodRow row in GoodGroupRow.GetGoodsByGroupId(-1))
                {
                    row.LoadInvoiceKZGoodsInfoList(row.Id);
                    _goods.Add(row);
                }
            }
            else
            {
                foreach (GoodRow row in GoodGroupRow.GetGoodsByGroupId(_selectedGroup.Id))
                {
                    row.LoadInvoiceKZGoodsInfoList(row.Id);
                    _goods.Add(row);
                }
            }
            if (_selectedGroup.GoodGr != null
                && _selectedGroup.GoodGr.Count > 0)
            {
                foreach (GoodGroup _group in _selectedGroup.GoodGr)
                {
                    GetInnerGoods(_group, ref _goods);
                }
            }
        }
        #endregion

        #region SetGsvsCodeCommand

        RelayCommand setGsvsCodeCommand;
        public RelayCommand SetGsvsCodeCommand
        {
            get
            {
                return setGsvsCodeCommand ??
                  (setGsvsCodeCommand = new RelayCommand(obj =>
                  {
                      return;
                  }));
            }
        }
        #endregion

        #region SelectedProductDoubleClickCommand

        RelayCommand selectedProductDoubleClickCommand;
        public RelayCommand SelectedProductDoubleClickCommand
        {
            get
            {
                return selectedProductDoubleClickCommand ??
                  (selectedProductDoubleClickCommand = new RelayCommand(obj =>
                  {
                      if (IsLoading == false
                        && SelectedGood != null)
                      {
                          // IsLoading stays true while the modal dialog is open, because
                          // ShowDialog returns only when it closes; until then, other guarded
                          // commands do nothing and row changes are not added to ChangedItems.
                          IsLoading = true;
                          InvoiceKazakhstan.UserControls.GoodRowDetailsWindow win = new InvoiceKazakhstan.UserControls.GoodRowDetailsWindow(SelectedGood);
                          win.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                          win.ShowDialog();
                          IsLoading = false;
                      }
                  }
                  ));
            }
        }
        #endregion

        #region ConfirmCommand

        RelayCommand confirmCommand;
        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                  (confirmCommand = new RelayCommand(obj =>
                  {
                      if (IsLoading == false
                        && obj != null)
                      {
                          InvoiceKazakhstan.UserControls.SelectGoodWindow2 window =
                              obj as InvoiceKazakhstan.UserControls.SelectGoodWindow2;
                          // Setting DialogResult on a window opened with ShowDialog closes it and
                          // makes ShowDialog return true to its caller.
                          window.DialogResult = true;
                      }
                      return;
                  }
                  ));
            }
        }

        #endregion

        #endregion
    }
}
