/*
 * Runs a Warehouse Pro device server that exchanges data with a CloudCart shop on timers. It
 * exports goods and store quantities from Warehouse Pro, and imports products and orders from
 * CloudCart. The constructor builds the managers from a service collection and registers
 * translations, and Initialize then orders and shows the configuration properties according to the
 * chosen start types. StartWorking loads Warehouse Pro data and starts three WinForms timers: one
 * for import, one for export and a one-second watcher. The import and export ticks share the
 * deviceBusy flag and each marks its timer finished through the timer's Tag; the watcher stops the
 * server once both are finished.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using ImportExportCloudCart.Application.Infrastructure;
using ImportExportCloudCart.Application.Managers;
using ImportExportCloudCart.Models.ApplicationModels;
using ImportExportCloudCart.Models.CloudCartModels;
using Microsoft.Extensions.DependencyInjection;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;

namespace ImportExportCloudCart
{
    /// <summary>
    /// Every decision here is driven by DeviceServer settings (start types, intervals, credentials,
    /// BoolOptionN and list properties); the generic BoolOptionN and OptionList1 properties get
    /// their meaning only from the labels registered in SetPropertiesPositions.
    /// </summary>
    public class ImportExportCloudCart : DeviceServer
    {
        /// <summary>
        /// Server type name
        /// </summary>
        public new const string SERVER_TYPE_NAME = "Warehouse Pro Import Export CloudCart";
        /// <summary>
        /// This timer start GetData
        /// </summary>
        private Timer getDataTimer;

        /// <summary>
        /// This timer start SendData
        /// </summary>
        private Timer sendDataTimer;

        /// <summary>
        /// This timer checks if sending or getting data is complete
        /// </summary>
        private Timer threadTimer;

        /// <summary>
        /// This variable checks if server is busy
        /// </summary>
        private bool deviceBusy;

        /// <summary>
        /// Resolved once in the constructor and passed on to each new export or import manager on
        /// every run.
        /// </summary>
        private readonly ITranslateManager _translateManager;
        private readonly IServerLogManager _serverLogManager;
        private readonly IActiveStateManager _activeStateManager;

        #region Constructor

        public override string ToString() => SERVER_TYPE_NAME;

        public ImportExportCloudCart()
        {
            ServerTypeID = 304;
            WarehouseRequired = true;
            LicenseRequired = true;
            ExtendedLicenseRequired = true;

            // Full assembly name as given by AssemblyName.ToString, which includes the version and
            // culture parts, not only the simple name.
            AssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().ToString();

            // Registers the wrapper services for this server instance; the factory only stores the
            // collection, and each GetService call below builds a provider from it.
            var services = new ServiceCollection().AddWrapperServices(this);

            ServiceProviderFactory.CreateServiceProvider(services);

            // These three managers must be resolved after CreateServiceProvider, since the factory
            // has no collection to build from before it.
            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();
            _activeStateManager = ServiceProviderFactory.GetService<IActiveStateManager>();

            // Translations must be registered before LoadOrderStatusList, which looks up each
            // order status text by its key.
            TranslateResources();
            LoadOrderStatusList();
        }

        #endregion

        #region Public methods

        [DebuggerStepThrough]
        public override void Initialize()
        {
            // The base setup runs first; the layout below reads StartTypeSendData,
            // StartTypeGetData and BoolOption2, so it reflects their values at this point.
            base.Initialize();

            SetPropertiesPositions();

            // Advanced mode is switched on here and is not switched off anywhere in this class.
            _serverLogManager.AdvancedMode = true;
        }

        /// <summary>
        /// Lays out the configuration grid: each SetPropertyAttribute call takes the next position
        /// from counter i and a visibility flag, and the translate calls relabel generic properties
        /// with one text per language slot. Positions come purely from call order, so inserting or
        /// removing a call shifts every later position; for example ServerName gets 1, ServerType 2
        /// and HTTPAddress 6.
        /// </summary>
        private void SetPropertiesPositions()
        {
            // A direction counts as started for any start type other than Disabled; these two
            // flags decide which option groups are shown.
            var sendStarted   = StartTypeSendData != StartTypes.Disabled;
            var receiveStarted= StartTypeGetData  != StartTypes.Disabled;
            int i = 1;
            // Only the combined COM port and IP interface, and only output documents, are offered
            // for this server.
            SupportedInterfaces = new List<Interfaces>() { Interfaces.ComPortAndIP };
            DocumentTypes = new List<MIOperation>() { MIOperation.mioOutput };
            SetPropertyAttribute("ServerName", i++, true);
            SetPropertyAttribute("ServerType", i++, true);
            SetPropertyAttribute("Interface", i++, true);
            SetPropertyAttribute("AutoStart", i++, true);
            SetPropertyAttribute("Enabled", i++, true);
            SetPropertyAttribute("HTTPAddress", i++, true);
            SetPropertyAttribute("UserLogin", i++, true);
            _translateManager.AddDataToGlobalTranslateManager("UserLogin",
                                                              "API Identification",
                                                              "API Идентификатор",
                                                              "API Идентификатор",
                                                              "API Identification",
                                                              "API Identification");
            SetPropertyAttribute("UserPassword", i++, true);
            _translateManager.AddDataToGlobalTranslateManager("UserPassword",
                                                              "Key",
                                                              "Ключ",
                                                              "Ключ",
                                                              "Key",
                                                              "Key");
            SetPropertyAttribute("StartTypeSendData", i++, true);
            _translateManager.AddDataToGlobalTranslateManager("StartTypeSendData",
                                                              "Export from Warehouse Pro",
                                                              "Експорт от Склад Про",
                                                              "Экспорт из Склад Про",
                                                              "Export from Warehouse Pro",
                                                              "Export from Warehouse Pro");
            // Only the timing field that matches the chosen export start type is shown: minutes
            // for Interval, a time of day for Hourly, a full date and time for Scheduled.
            SetPropertyAttribute("SendDataInterval", i++, StartTypeSendData == StartTypes.Interval);
            SetPropertyAttribute("OnlyTimeToSendData", i++, StartTypeSendData == StartTypes.Hourly);
            SetPropertyAttribute("TimeToSendData", i++, StartTypeSendData == StartTypes.Scheduled);
            SetPropertyAttribute("StartTypeGetData", i++, true);
            _translateManager.AddDataToGlobalTranslateManager("StartTypeGetData",
                                                              "Import from CloudCart",
                                                              "Импоpт от CloudCart",
                                                              "Импорт из CloudCart",
                                                              "Import from CloudCart",
                                                              "Import from CloudCart");
            SetPropertyAttribute("GetDataInterval", i++, StartTypeGetData == StartTypes.Interval);
            SetPropertyAttribute("OnlyTimeToGetData", i++, StartTypeGetData == StartTypes.Hourly);
            SetPropertyAttribute("TimeToGetData", i++, StartTypeGetData == StartTypes.Scheduled);
            // Export options follow; every one of them is hidden when export is Disabled.
            SetPropertyAttribute("BoolOption1", i++, sendStarted);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1",
                                                              "Export goods from Warehouse Pro",
                                                              "Експорт стоки от Склад Про",
                                                              "Экспорт товаров из Склад Pro",
                                                              "Export goods from Warehouse Pro",
                                                              "Export goods from Warehouse Pro");
            SetPropertyAttribute("BoolOption2", i++, sendStarted);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption2",
                                                              "Export quantities from Warehouse Pro",
                                                              "Експорт количества от Склад Про",
                                                              "Экспорт количеств из Склад Pro",
                                                              "Export quantities from Warehouse Pro",
                                                              "Export quantities from Warehouse Pro");
            // Location groups and the zero-quantity option only apply to store quantities, so they
            // need both export enabled and BoolOption2 set.
            SetPropertyAttribute("ObjectsGroupsList", i++, sendStarted && BoolOption2);
            _translateManager.AddDataToGlobalTranslateManager("ObjectsGroupsList",
                                                              "Locations groups for store",
                                                              "Групи обекти за количества",
                                                              "Группы объектов для остатков",
                                                              "Locations groups for store",
                                                              "Locations groups for store");
            SetPropertyAttribute("BoolOption3", i++, sendStarted && BoolOption2);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption3",
                                                              "Ignore items with zero quantities",
                                                              "Игнориране на нулеви количества",
                                                              "Игнорировать нулевые количества",
                                                              "Ignore items with zero quantities",
                                                              "Ignore items with zero quantities");
            SetPropertyAttribute("GoodsGroupList", i++, sendStarted);
            // The location is shown when either direction is enabled, since both the export and
            // import parameters use ServerObject.
            SetPropertyAttribute("ServerObject", i++, receiveStarted || sendStarted);
            _translateManager.AddDataToGlobalTranslateManager("ServerObject", "Location for operations", "Обект за операции", "Обект для операций", "Location for operations", "Location for operations");
            // MIPrice1 becomes ExportParameters.Price and MIPrice becomes PriceWithDiscount in
            // ExportFromWarehousePro.
            SetPropertyAttribute("MIPrice1", i++, sendStarted);
            _translateManager.AddDataToGlobalTranslateManager("MIPrice1", "Sale price", "Продажна цена", "Продажная цена", "Sale price", "Sale price");
            SetPropertyAttribute("MIPrice", i++, sendStarted);
            _translateManager.AddDataToGlobalTranslateManager("MIPrice",
                                                              "Price group for discount price",
                                                              "Намалена ценова група",
                                                              "Ценовая группа для промо-цены",
                                                              "Price group for discount price",
                                                              "Price group for discount price");
            // Import options follow: product download, operations import with its quantities
            // option, document type and order statuses, all hidden when import is Disabled.
            SetPropertyAttribute("BoolOption0", i++, receiveStarted);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption0",
                                                              "Download goods from CloudCart",
                                                              "Изтегляне на стоки от CloudCart",
                                                              "Загрузить товары из CloudCart",
                                                              "Download goods from CloudCart",
                                                              "Download goods from CloudCart");
            SetPropertyAttribute("BoolOption5", i++, receiveStarted);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption5",
                                                              "Import operations from CloudCart",
                                                              "Импорт на операции от CloudCart",
                                                              "Импорт операций из CloudCart",
                                                              "Import operations from CloudCart",
                                                              "Import operations from CloudCart");
            // Importing quantities is a sub-option of the operations import, so it is shown only
            // when BoolOption5 is also set.
            SetPropertyAttribute("BoolOption6", i++, receiveStarted && BoolOption5);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption6",
                                                              "Import quantities",
                                                              "Импорт на количества",
                                                              "Импорт количеств",
                                                              "Import quantities",
                                                              "Import quantities");
            SetPropertyAttribute("DocumentType", i++, receiveStarted);
            // OptionList1 holds the order statuses to import; ImportToWarehousePro splits it on
            // semicolons.
            SetPropertyAttribute("OptionList1", i++, receiveStarted);
            _translateManager.AddDataToGlobalTranslateManager("OptionList1", 
                "Order status", 
                "Статус на поръчка", 
                "Статус заказа", 
                "Order status", 
                "Order status");
        }

        /// <summary>
        /// Registers notification texts by key, with one text per language slot. Order status
        /// entries are keyed by the Status enum name; for example, Status.Paid.ToString() gives
        /// "Paid". This lets LoadOrderStatusList find them, so a new Status value needs its own
        /// entry here as well.
        /// </summary>
        private void TranslateResources()
        {
            _translateManager.AddTranslate("strGoodExported",
                                           "Goods exported successfully!",
                                           "Успешен експорт на стоки!",
                                           "Товары успешно экспортированы!",
                                           "Goods exported successfully!",
                                           "Goods exported successfully!");
            _translateManager.AddTranslate("strErrorExportGoods",
                                           "Error exporting goods!",
                                           "Грешка, стоки не бяха експортирани!",
                                           "Ошибка при экспорте товаров!",
                                           "Error exporting goods!",
                                           "Error exporting goods!");
            _translateManager.AddTranslate("strErrorExportParnters",
                                           "Error exporting partners!",
                                           "Грешка, партньори не бяха експортирани!",
                                           "Ошибка при экспорте партнеров!",
                                           "Error exporting partners!",
                                           "Error exporting partners!");
            _translateManager.AddTranslate("strErrorExportStore",
                                           "Error exporting store!",
                                           "Грешка, количествата не бяха експортирани!",
                                           "Ошибка, количества не были экспортированы!",
                                           "Error exporting store!",
                                           "Error exporting store!");
            _translateManager.AddTranslate("strErrorImportOperations",
                                           "Error importing operations!",
                                           "Грешка, операциите не бяха импортирани!",
                                           "Ошибка при импорте операций!",
                                           "Error importing operations!",
                                           "Error importing operations!");
            _translateManager.AddTranslate("strGoodImportCount",
                                           "Goods to import",
                                           "Стоки за импорт",
                                           "Товары для импорта",
                                           "Goods to import",
                                           "Goods to import");
            _translateManager.AddTranslate("strGoodImported",
                                           "Imported goods",
                                           "Импортирани стоки",
                                           "Импортированные товары",
                                           "Imported goods",
                                           "Imported goods");
            _translateManager.AddTranslate("strNewItems",
                                           "New added partners/goods synced with online shop",
                                           "Нови стоки/партньори бяха синхронизирани с онлайн магазин",
                                           "Новые партнеры/товары, синхронизированные с онлайн магазином",
                                           "New added partners/goods synced with online shop",
                                           "New added partners/goods synced with online shop");
            _translateManager.AddTranslate("strNoDataImport",
                                           "No data to import!",
                                           "Няма данни за импорт",
                                           "Нет данных для импорта!",
                                           "No data to import!",
                                           "No data to import!");
            _translateManager.AddTranslate("strPartnerImportCount",
                                           "Partners to import",
                                           "Партньори за импорт",
                                           "Партнеры для импорта",
                                           "Partners to import",
                                           "Partners to import");
            _translateManager.AddTranslate("strPartnerImported",
                                           "Imported partners",
                                           "Импортирани партньори",
                                           "Импортированные партнеры",
                                           "Imported partners",
                                           "Imported partners");
            _translateManager.AddTranslate("strSaveTransaction",
                                           "Saved operations",
                                           "Операциите бяха записани",
                                           "Операции записаны",
                                           "Saved operations",
                                           "Saved operations");
            _translateManager.AddTranslate("strPartnersExported",
                                           "Partners exported successfully!",
                                           "Успешен експорт на партньори!",
                                           "Партнеры успешно экспортированы!",
                                           "Partners exported successfully!",
                                           "Partners exported successfully!");
            _translateManager.AddTranslate("strStoreExported",
                                           "Store exported successfully!",
                                           "Успешен експорт на количества!",
                                           "Успешный экспорт количеств!",
                                           "Store exported successfully!",
                                           "Store exported successfully!");
            _translateManager.AddTranslate("strNoStoreData",
                                           "No store data for object",
                                           "Няма данни количества за обект! Проверете настройките!",
                                           "Нет данных об остатках по объекту!",
                                           "No store data for object",
                                           "No store data for object");
            // The status entries use the same text in every language slot.
            _translateManager.AddTranslate(Status.Paid.ToString(),
                                           "Платена",
                                           "Платена",
                                           "Платена",
                                           "Платена",
                                           "Платена");
            _translateManager.AddTranslate(Status.Completed.ToString(),
                                           "Изпълнена",
                                           "Изпълнена",
                                           "Изпълнена",
                                           "Изпълнена",
                                           "Изпълнена");
            _translateManager.AddTranslate(Status.Cancelled.ToString(),
                                           "Отказана",
                                           "Отказана",
                                           "Отказана",
                                           "Отказана",
                                           "Отказана");
            _translateManager.AddTranslate(Status.NotSent.ToString(),
                                           "Не е изпратена",
                                           "Не е изпратена",
                                           "Не е изпратена",
                                           "Не е изпратена",
                                           "Не е изпратена");
            _translateManager.AddTranslate(Status.Refunded.ToString(),
                                           "Възстановена",
                                           "Възстановена",
                                           "Възстановена",
                                           "Възстановена",
                                           "Възстановена");
            _translateManager.AddTranslate(Status.Pending.ToString(),
                                           "Изчакваща",
                                           "Изчакваща",
                                           "Изчакваща",
                                           "Изчакваща",
                                           "Изчакваща");
            _translateManager.AddTranslate(Status.Sent.ToString(),
                                           "Изпратена",
                                           "Изпратена",
                                           "Изпратена",
                                           "Изпратена",
                                           "Изпратена");
            
        }

        /// <summary>
        /// Builds a checkbox list with one entry per Status value, in enum order and all checked,
        /// and publishes it as GlobalData.ListViewOption1. Any exception while building it is
        /// swallowed, which leaves ListViewOption1 unchanged.
        /// </summary>
        private void LoadOrderStatusList()
        {
            try
            {
                // i follows the index of the item just added, so Items[i++] checks that item and
                // then moves on to the next index.
                int i = 0;
                ListView listView1 = new System.Windows.Forms.ListView()
                {
                    CheckBoxes = true,
                    MultiSelect = true,
                    Scrollable = true,
                    Height = 120,
                    View = View.List
                };

                foreach (Status status in Enum.GetValues(typeof(Status)))
                {
                    listView1.Items.Add(_translateManager.GetTranslate(status.ToString()));
                    listView1.Items[i++].Checked = true;
                }

                GlobalData.ListViewOption1 = listView1;
            }
            catch { }
        }


        /// <summary>
        /// Method starts setting trueon Started property and creates new timer
        /// </summary>
        public override void StartWorking()
        {
            // The base call runs before the Started check, so it runs even when the server is
            // already started.
            base.StartWorking();
            try
            {
                if (!Started)
                {
                    // Warehouse Pro is initialized and its nomenclatures loaded before anything is
                    // scheduled; Init must return 0 and LoadNomenclatures must return true,
                    // otherwise the method returns with Started still false and no timers created.
                    GlobalData.WHProInit(false);
                    if ((int)GlobalData.WHPro.Init() != 0)
                        return;
                    if (!GlobalData.WHPro.LoadNomenclatures(true))
                        return;
                    if (GlobalData.WHPro == null)
                        return;

                    // Started is set only after every loading step has succeeded.
                    Started = true;
                    // The watcher ticks every second and stops the server once both work timers
                    // are marked finished.
                    threadTimer = new Timer
                    {
                        Interval = 1000
                    };
                    threadTimer.Tick += ThreadTimerTick;
                    threadTimer.Start();

                    // The import timer is created before the export timer, with a 100 ms pause
                    // between the two.
                    InitializeGetTimer();
                    System.Threading.Thread.Sleep(100);
                    InitializeSendTimer();

                    Logger.RegisterMessage(this, "Started");
                }
            }
            catch (Exception e)
            {
                // A failure is logged and the server is stopped; StopWorking acts only if Started
                // had already been set.
                Logger.RegisterMessage(this, e);
                StopWorking();
            }
            GC.Collect();
        }

        /// <summary>
        /// Method starts setting false on Started property and destroys timers
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (Started)
                {
                    // Resetting deviceBusy here means the next start is not blocked by a run that
                    // ended in an exception.
                    Started = false;
                    deviceBusy = false;
                    base.StopWorking();
                    // All three timers are stopped and released; StartWorking creates new ones on
                    // the next start.
                    threadTimer.Stop();
                    getDataTimer.Stop();
                    sendDataTimer.Stop();
                    threadTimer = null;
                    getDataTimer = null;
                    sendDataTimer = null;
                    Started = false;

                    Logger.RegisterMessage(this, "Stopped");
                }

            }
            catch (Exception exception)
            {
                Logger.RegisterMessage(this, exception);
            }
            GC.Collect();
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Method Initializes getData Timer
        /// </summary>
        private void InitializeGetTimer()
        {
            // Tag records whether this timer is finished for good. It starts false and becomes
            // true when the start type is Disabled or when a one-shot run (OnStart or Scheduled)
            // has completed; the watcher stops the server once both Tags are true.
            getDataTimer = new Timer
            {
                Interval = 1000,
                Tag = false
            };
            // The interval setting is in minutes and is converted to milliseconds, so 15 gives 15
            // * 60000 = 900000 ms. Hourly and Scheduled keep the 1000 ms default so they can poll
            // the clock each second.
            if (StartTypeGetData == StartTypes.Interval)
            {
                getDataTimer.Interval = GetDataInterval * 60000;
            }
            if (StartTypeGetData == StartTypes.OnStart)
            {
                getDataTimer.Interval = 1000;
            }
            getDataTimer.Tick += GetDataTimerTick;
            // A disabled direction is never started and is marked finished at once, so only the
            // other direction keeps the server running.
            if (StartTypeGetData != StartTypes.Disabled)
            {
                getDataTimer.Start();
            }
            else
            {
                getDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Method Initializes sendData Timer
        /// </summary>
        private void InitializeSendTimer()
        {
            // Mirrors InitializeGetTimer for the export direction, with the same Tag meaning and
            // the same minute-to-millisecond conversion, so 30 minutes gives 1800000 ms.
            sendDataTimer = new Timer
            {
                Interval = 1000,
                Tag = false
            };
            if (StartTypeSendData == StartTypes.Interval)
            {
                sendDataTimer.Interval = SendDataInterval * 60000;
            }
            if (StartTypeSendData == StartTypes.OnStart)
            {
                sendDataTimer.Interval = 1000;
            }
            sendDataTimer.Tick += SendDataTimerTick;
            if (StartTypeSendData != StartTypes.Disabled)
            {
                sendDataTimer.Start();
            }
            else
            {
                sendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// When Tick, search for data to import to warehouse pro via selected interface
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                // deviceBusy is shared with the export tick; when it is set, this tick returns
                // without stopping the timer and tries again on its next interval.
                if (deviceBusy)
                    return;
                deviceBusy = true;
                // The timer is stopped for the length of the run, and each branch then decides
                // whether to start it again.
                getDataTimer.Stop();

                switch (StartTypeGetData)
                {
                    // OnStart runs once, about one second after start, then marks the timer
                    // finished without restarting it.
                    case StartTypes.OnStart:
                        {
                            ImportToWarehousePro();
                            getDataTimer.Tag = true;
                            break;
                        }
                    // Interval restarts the timer after the run, so the next run begins a full
                    // interval after this one ends, not after it began.
                    case StartTypes.Interval:
                        {
                            ImportToWarehousePro();
                            getDataTimer.Start();
                            break;
                        }
                    case StartTypes.Hourly:
                        {
                            // Hourly compares only hour and minute with OnlyTimeToGetData, so in
                            // practice it runs once a day at that minute. Polling each second
                            // restarts the timer after the run. A run that ends within the same
                            // minute can fire again; a run that ends after the minute has passed
                            // cannot.
                            if (DateTime.Now.ToString("HH:mm") == OnlyTimeToGetData.ToString("HH:mm"))
                            {
                                ImportToWarehousePro();
                            }
                            // Restarted whether or not the time matched, so Hourly never marks the
                            // timer finished and keeps the server running.
                            getDataTimer.Start();
                            break;
                        }
                    case StartTypes.Scheduled:
                        {
                            // Scheduled matches day, month, year, hour and minute against
                            // TimeToGetData, runs once and marks the timer finished. Both sides
                            // are formatted with the same culture, so the date separator does not
                            // affect the match. A server started after that minute keeps polling
                            // without ever running.
                            if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                            {
                                ImportToWarehousePro();
                                getDataTimer.Tag = true;
                            }
                            else
                                getDataTimer.Start();
                            break;
                        }
                }

                deviceBusy = false;

            }
            catch (Exception exception)
            {
                // If the timer was still active, a failure stops the whole server; a timer already
                // marked finished is started again instead.
                Logger.RegisterMessage(this, exception);
                if (!(bool)getDataTimer.Tag)
                {
                    StopWorking();
                }
                else
                {
                    getDataTimer.Start();
                }
            }
        }

        /// <summary>
        /// When Tick, search for data to export from warehouse pro 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                // Same busy check as the import tick; because the flag is shared, an export cannot
                // start while an import runs, and the reverse.
                if (deviceBusy)
                    return;
                deviceBusy = true;
                sendDataTimer.Stop();

                switch (StartTypeSendData)
                {
                    // Each start type behaves as in GetDataTimerTick but uses the export settings:
                    // OnStart runs once, Interval repeats, Hourly polls for the hour and minute of
                    // OnlyTimeToSendData, and Scheduled runs once at TimeToSendData.
                    case StartTypes.OnStart:
                        {
                            ExportFromWarehousePro();
                            sendDataTimer.Tag = true;
                            break;
                        }
                    case StartTypes.Interval:
                        {
                            ExportFromWarehousePro();
                            sendDataTimer.Start();
                            break;
                        }
                    case StartTypes.Hourly:
                        {
                            // Only hour and minute are compared, so this runs at that minute each
                            // day and never marks the timer finished.
                            if (DateTime.Now.ToString("HH:mm") == OnlyTimeToSendData.ToString("HH:mm"))
                            {
                                ExportFromWarehousePro();
                            }
                            sendDataTimer.Start();
                            break;
                        }
                    case StartTypes.Scheduled:
                        {
                            if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToSendData.ToString("dd/MM/yyyy HH:mm"))
                            {
                                ExportFromWarehousePro();
                                sendDataTimer.Tag = true;
                            }
                            else
                                sendDataTimer.Start();
                            break;
                        }
                }
                deviceBusy = false;
            }
            catch (Exception exception)
            {
                // Same failure handling as the import tick: stop the server if this timer was
                // still active, otherwise start it again.
                Logger.RegisterMessage(this, exception);
                if (!(bool)sendDataTimer.Tag)
                {
                    StopWorking();
                }
                else
                {
                    sendDataTimer.Start();
                }
            }
        }

        /// <summary>
        /// TimerTick, Checks if other timers are not running anymore and if so, it stops thread
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ThreadTimerTick(object sender, EventArgs e)
        {
            // Stops itself while checking and restarts only if the server keeps running. For
            // example, once an OnStart export has finished and import is Disabled, both Tags are
            // true and the server stops.
            threadTimer.Stop();
            if ((bool)getDataTimer.Tag && (bool)sendDataTimer.Tag)
            {
                StopWorking();
            }
            else
            {
                threadTimer.Start();
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Export data from warehouse pro
        /// </summary>
        private void ExportFromWarehousePro()
        {
            // The active state is DataTransfer for the whole run and is set back to Idle in
            // finally, even when the export throws.
            _activeStateManager.ChangeActiveState(ServerActiveState.DataTransfer);

            try
            {
                // A new manager and database repository are built on every run from the current
                // settings.
                var exportManager =
                    new ExportManager(_serverLogManager, _translateManager, _activeStateManager, 
                                      new DatabaseRepository(HTTPAddress));
                ExportParameters parameters = new ExportParameters
                {
                    GoodsGroupList = GoodsGroupList.Replace("'", "''").TrimEnd(';').Replace(";", "'" + ",'"),
                    ObjectsGroupsList = ObjectsGroupsList.Replace("'", "''").TrimEnd(';').Replace(";", "'" + ",'"),
                    Object = ServerObject,
                    Price = MIPrice1,
                    PriceWithDiscount = MIPrice,
                    IgnoreZeroStoreQuantity = BoolOption3
                };

                // The CloudCartRepository settings are static and are set again before every run
                // from the address and credential properties.
                CloudCartRepository.WebAddress = HTTPAddress;
                CloudCartRepository.APIIdentifier = UserLogin;
                CloudCartRepository.Password = UserPassword;

                // When both options are set, goods are exported before store quantities; if the
                // goods export throws, the store export does not run.
                if (BoolOption1)
                    exportManager.ExportGoods(parameters);
                if (BoolOption2)
                    exportManager.ExportStore(parameters);

                // The goods success message is shown whenever no exception occurred, whichever of
                // the two exports ran.
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Success,
                                                            _translateManager.GetTranslate("strGoodExported"),
                                                            false);
            }
            catch (Exception e)
            {
                // Any exception from either export ends the run with one error notification and a
                // written exception.
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error,
                                                            _translateManager.GetTranslate("strErrorExportGoods"),
                                                            false);
                _serverLogManager.WriteException(e, true);
            }
            finally
            {
                _activeStateManager.ChangeActiveState(ServerActiveState.Idle);
            }
        }

        /// <summary>
        /// Import data from CloudCart
        /// </summary>
        internal void ImportToWarehousePro()
        {
            // As with the export, the state is DataTransfer during the run and goes back to Idle
            // through finally.
            _activeStateManager.ChangeActiveState(ServerActiveState.DataTransfer);

            try
            {
                var importManager =
                    new ImportManager(_serverLogManager, _translateManager, _activeStateManager, 
                                      new DatabaseRepository(HTTPAddress));
                ImportParameters parameters = new ImportParameters
                {
                    ObjectName = ServerObject,
                    StatusesToProcess = OptionList1.Split(';').ToList(),
                    DocumentType = DocumentType,
                    ImportQuantities = BoolOption6
                };
                CloudCartRepository.WebAddress = HTTPAddress;
                CloudCartRepository.APIIdentifier = UserLogin;
                CloudCartRepository.Password = UserPassword;

                // Products are fetched first and SynchronizeIds runs right after them, only when
                // product download is enabled.
                if (BoolOption0)
                {
                    importManager.GetAllProducts(parameters);
                    importManager.SynchronizeIds();
                }
                // When both options are set, operations are imported after the product step.
                if (BoolOption5)
                    importManager.ImportOperations(parameters);
            }
            catch (Exception e)
            {
                // Import failures are only written to the log; unlike the export, no notification
                // is shown.
                _serverLogManager.WriteException(e, true);
            }
            finally
            {
                _activeStateManager.ChangeActiveState(ServerActiveState.Idle);
            }
        }
        #endregion
    }
}
