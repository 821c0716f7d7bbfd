using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers.Wrappers;
using static Telbebex.Common.CommonModule;
using static Telbebex.Data.Database;
using Telbebex.Nomenclatures;
using Telbebex.Operations;
using Telbebex.Setup;
using Microsoft.Extensions.DependencyInjection;
using WooCommerceDataExchange.Client;
using WooCommerceDataExchange.Helpers;
using WooCommerceDataExchange.Models;
using Timer = System.Windows.Forms.Timer;

namespace WooCommerceDataExchange.Startup
{
    /// <summary>
    /// A DeviceServer whose work runs only on Windows Forms timer ticks, so it runs on the UI
    /// thread. Long loops call Application.DoEvents to keep messages flowing, and each run stops
    /// its own timer so a tick cannot start a second run over it.
    /// </summary>
    public class WooCommerceDataExchange : DeviceServer
    {
        /// <summary>
        /// Holds the last REST response. Each call site overwrites it, and LogRes and the retry
        /// branches read whatever the latest request left here.
        /// </summary>
        private Response m_ClientResponse = new Response();
        private readonly ITranslateManager _translateManager;
        private readonly IServerLogManager _serverLogManager;

        /// <summary>
        /// Sets the server identity and license flags, resolves the log and translation managers
        /// through ServiceProviderFactory after registering the wrapper services for this instance,
        /// creates both timers and registers the translated strings.
        /// </summary>
        public WooCommerceDataExchange()
        {
            ServerTypeID = 218;
            LicenseRequired = true;
            ExtendedLicenseRequired = true;
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();

            // Получаване на услугите
            IServiceProvider serviceProvider = ServiceProviderFactory.CreateServiceProvider(new ServiceCollection().AddWrapperServices(this));

            // Both managers must exist before TranslateResources runs at the end of the
            // constructor, and every log call later goes through _serverLogManager.
            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();

            // The timers are created idle here; StartWorking attaches their Tick handlers and sets
            // their intervals.
            GetTimer = new Timer();
            SendTimer = new Timer();
            // ObjectID stays 0 and is only reported as the detail of a LocationNotFound result in
            // SaveOperation.
            ObjectID = 0;
            // SiteID gets its real value in StartTask after a successful authorization; every
            // mapping query and insert filters on it.
            SiteID = string.Empty;
            m_UniqueSaleNumber = string.Empty;

            TranslateResources();
        }

        /// <summary>
        /// The same text is the key into GlobalData.GlobalTranslateManager in ExportGroups and
        /// ExportItems, so changing SERVER_TYPE_NAME changes which localized labels those lookups
        /// find.
        /// </summary>
        public override string ToString() => SERVER_TYPE_NAME;

        /// <summary>
        /// Calls the base first, then SetPropertiesPositions, which reads StartTypeSendData,
        /// StartTypeGetData and OptionList2 to decide which settings apply. Advanced log mode is
        /// switched on for every instance.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            SetPropertiesPositions();

            // Включи разширения лог
            _serverLogManager.AdvancedMode = true;
        }

        /// <summary>
        /// Lays out the settings: each call gets the next position through nextPosition++, and its
        /// third argument is tied to the mode that uses the setting. The order of the calls is the
        /// display order, so inserting a call shifts every later position by one.
        /// </summary>
        private void SetPropertiesPositions()
        {
            // A start type other than Disabled turns on the setting groups of that direction
            // further down.
            bool exchangeIsEnabled = StartTypeSendData != TelbebexUtilityCenter.StartTypes.Disabled;
            bool getDataIsEnabled = StartTypeGetData != TelbebexUtilityCenter.StartTypes.Disabled;

            //Default
            exchangeWay = Models.EExchangeWay.Mi2Site;
            // OptionList2 starting with the outgoing direction's text selects Mi2Site; anything
            // else, including a null OptionList2, selects Site2Mi. This value only shapes the
            // layout, because Prepare reads OptionList2 again before each export.
            exchangeWay = base.OptionList2?.TrimEnd(';').ToLower().StartsWith("telbebex") == true ? EExchangeWay.Mi2Site : EExchangeWay.Site2Mi;

            // Positions start at 1 and grow by one per SetPropertyAttribute call below.
            int nextPosition = 1;
            SupportedInterfaces.Clear();
            SupportedInterfaces.Add(TelbebexUtilityCenter.Interfaces.TCPIP);
            SetPropertyAttribute("ServerName", nextPosition++, true, true);
            SetPropertyAttribute("ServerType", nextPosition++, true, false);
            SetPropertyAttribute("Interface", nextPosition++, true, false);
            SetPropertyAttribute("AutoStart", nextPosition++, true, false);
            SetPropertyAttribute("Enabled", nextPosition++, true, false);
            SetPropertyAttribute("HTTPAddress", nextPosition++, true, false);
            SetPropertyAttribute("UserLogin", nextPosition++, true, false);
            SetPropertyAttribute("UserPassword", nextPosition++, true, false);
            SetPropertyAttribute("BoolOption0", nextPosition++, true, false);
            // BoolOption0 gates LogReq and LogRes(Response): with it off, request and response
            // bodies are not written to the log.
            _translateManager.AddDataToGlobalTranslateManager("BoolOption0", "Advanced log", "Разширен лог", "Расширенный лог");
            SetPropertyAttribute("StartTypeSendData", nextPosition++, true, false);
            // SendDataInterval gets true only in Interval mode, OnlyTimeToSendData only in Time
            // mode and TimeToSendData only in Date or DateAndTime mode, matching what
            // SendTimer_Tick reads in each mode.
            SetPropertyAttribute("SendDataInterval", nextPosition++, (StartTypeSendData == TelbebexUtilityCenter.StartTypes.Interval), false);
            SetPropertyAttribute("OnlyTimeToSendData", nextPosition++, (StartTypeSendData == TelbebexUtilityCenter.StartTypes.Time), false);
            SetPropertyAttribute("TimeToSendData", nextPosition++, (StartTypeSendData == TelbebexUtilityCenter.StartTypes.DateAndTime || StartTypeSendData == TelbebexUtilityCenter.StartTypes.Date), false);
            SetPropertyAttribute("StartTypeGetData", nextPosition++, true, false);
            // The import schedule follows the same pattern for the values GetTimer_Tick reads.
            SetPropertyAttribute("GetDataInterval", nextPosition++, (StartTypeGetData == TelbebexUtilityCenter.StartTypes.Interval), false);
            SetPropertyAttribute("OnlyTimeToGetData", nextPosition++, (StartTypeGetData == TelbebexUtilityCenter.StartTypes.Time), false);
            SetPropertyAttribute("TimeToGetData", nextPosition++, (StartTypeGetData == TelbebexUtilityCenter.StartTypes.DateAndTime || StartTypeGetData == TelbebexUtilityCenter.StartTypes.Date), false);

            // OptionList2 chooses the direction and OptionList3 the status of newly created site
            // products; both only matter for exports.
            SetPropertyAttribute("OptionList2", nextPosition++, exchangeIsEnabled, false);
            _translateManager.AddDataToGlobalTranslateManager("OptionList2","Exchange priority","Посока на обмена","Направление обмена", "Exchange priority", "Exchange priority");
            SetPropertyAttribute("OptionList3", nextPosition++, exchangeIsEnabled, false);
            _translateManager.AddDataToGlobalTranslateManager("OptionList3","New items state","Статус на нови стоки","Статус новых товаров", "New items state", "New items state");
            SetPropertyAttribute("GoodsIDField", nextPosition++, true, false);
            // These settings feed the queries and product building of the Mi2Site export, so they
            // apply only when export is on and that direction is chosen.
            SetPropertyAttribute("ObjectsGroupsList", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            SetPropertyAttribute("GoodsGroupsIDList", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            SetPropertyAttribute("DocumentTypesList", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("DocumentTypesList", "Data for updating","Данни за актуализиране", "Данные для обновления", "Data for updating", "Datele pentru actualizarea");
            // Prepare parses StringOption0 into batchSize and keeps it between 1 and 200.
            SetPropertyAttribute("StringOption0", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption0","Batch size","Брой стоки за групова актуализация","Размер запроса для обновления", "Batch size", "Batch size");
            // MIPrice1 and MIPrice name goods columns: ExportItems reads the regular price from
            // the MIPrice1 column and the sale price from the MIPrice column, indexing DataRow
            // columns by their ToString text.
            SetPropertyAttribute("MIPrice1", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("MIPrice1","Sale price","Продажна цена","Продажная цена", "Sale price", "Sale price");
            SetPropertyAttribute("MIPrice", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("MIPrice","Price group for discount price","Ценова група за промо-цена","Ценовая группа для промо-цены", "Price group for discount price", "Price group for discount price");
            // With BoolOption5, ExportItems allows backorders for products with zero stock.
            SetPropertyAttribute("BoolOption5", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption5","Possibility for pre-order for out-of-stock items","Възможност за предварителна поръчка при липса на остатъци","Возможность предзаказа при отсутствии остатков", "Possibility for pre-order for out-of-stock items", "Possibility for pre-order for out-of-stock items");
            // BoolOption1 makes StartTask run HideUnsynchronized after the batch updates and makes
            // ExportItems re-send newitemStatus for mapped products.
            SetPropertyAttribute("BoolOption1", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1","Hide non-synchronized","Скриване на несинхронизирани стоки","Скрывать несинхронизированные", "Hide non-synchronized", "Ascunde non-sincronizate");
            // Usability becomes the gStatus filter in StartTask, which limits the goods
            // ExportItems selects.
            SetPropertyAttribute("Usability", nextPosition++, exchangeIsEnabled && exchangeWay == Models.EExchangeWay.Mi2Site, false);
            // ServerObject and the settings up to OptionList1 govern order import in StartTask and
            // SaveOperation, so they depend only on import being on.
            SetPropertyAttribute("ServerObject", nextPosition++, getDataIsEnabled, false);
            SetPropertyAttribute("BoolOption3", nextPosition++, getDataIsEnabled, false);
            // With BoolOption3 on, SaveOperation rejects an order whose good, or whose shipping
            // good, cannot be found; with it off, a substitute good is used.
            _translateManager.AddDataToGlobalTranslateManager("BoolOption3","Ignore invalid items","Игнориране невалидни стоки","Пропускать отсутствующие в базе", "Ignore invalid items", "Ignore invalid items");
            SetPropertyAttribute("BoolOption4", nextPosition++, getDataIsEnabled, false);
            // BoolOption4 adds a shipping row when an order has a positive shipping_total.
            _translateManager.AddDataToGlobalTranslateManager("BoolOption4","Delivery registartion","Фактуриране на доставка","Добавлять доставку", "Delivery registartion", "Delivery registartion");
            SetPropertyAttribute("DocumentType", nextPosition++, getDataIsEnabled, false);
            SetPropertyAttribute("OptionList", nextPosition++, getDataIsEnabled, false);
            _translateManager.AddDataToGlobalTranslateManager("OptionList","Status for processing","Статус за обработка","Статус для обработки", "Status for processing", "Status for processing");
            SetPropertyAttribute("OptionList1", nextPosition++, getDataIsEnabled, false);
            _translateManager.AddDataToGlobalTranslateManager("OptionList1","Status after processing","Статус след обработка","Статус после обработки", "Status after processing", "Status after processing");
            // Списък с типове документи
            DocumentTypes.Add(MIOperation.Order);
            // These are the operation kinds DocumentType can take; SaveOperation turns Sale into a
            // Sale document and anything else into an Order.
            DocumentTypes.Add(MIOperation.Sale);
            // Използване на ListView
            GlobalData.ListViewOption = new ListView
            {
                Items = { "Pending", "Processing", "On-hold", "Completed", "Cancelled", "Refunded", "Failed", "Trash" },
                CheckBoxes = false,
                MultiSelect = false,
                View = View.List
            };
            // ListViewOption above and ListViewOption1 here offer the same order statuses for
            // OptionList and OptionList1. StartTask strips semicolons and lowercases the choice
            // for the request, so On-hold becomes on-hold.
            GlobalData.ListViewOption1 = new ListView
            {
                Items = { "Pending", "Processing", "On-hold", "Completed", "Cancelled", "Refunded", "Failed", "Trash" },
                CheckBoxes = false,
                MultiSelect = false,
                View = View.List
            };
            // Direction choices. Prepare matches the chosen text by its lowercase leading word, so
            // the item texts must keep their leading words.
            GlobalData.ListViewOption2 = new ListView
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = View.List,
                Items =
                {
                    {"1", "Telbebex => WooCommerce", 0},
                    {"2", "WooCommerce => Telbebex", 0},
                }
            };
            // New-product statuses. Prepare maps the chosen text to newitemStatus by prefix and
            // falls back to draft when nothing matches.
            GlobalData.ListViewOption3 = new ListView
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = View.List,
                Items =
                {
                    {"1", "draft", 0},
                    {"2", "pending", 0},
                    {"3", "private", 0},
                    {"4", "publish", 0},
                }
            };
            // The SUPTO settings appear only when IsSUPTOAvailable, and StringOption01 applies
            // only while BoolOption01 is on.
            if(IsSUPTOAvailable)
            {
                SetPropertyAttribute("BoolOption01", nextPosition++, getDataIsEnabled, false);
                _translateManager.AddDataToGlobalTranslateManager("BoolOption01", "SUPTO Mode", "Режим СУПТО");
                SetPropertyAttribute("StringOption01", nextPosition++, BoolOption01, false);
                _translateManager.AddDataToGlobalTranslateManager("StringOption01", "Printer module name", "Име на модула за принтиране");
                // Copied here only, so a change of BoolOption01 or StringOption01 reaches
                // IsSUPTOModeEnabled and SUPTOPrinterModule when SetPropertiesPositions runs
                // again. SaveOperation reads IsSUPTOModeEnabled to choose between a direct save
                // and SUPTOReceiptPrinted.
                IsSUPTOModeEnabled = BoolOption01;
                SUPTOPrinterModule = StringOption01;
            }
        }

        /// <summary>
        /// Registers the keyed texts that GetTranslate returns later. Each key gets five texts, the
        /// first three being English, Bulgarian and Russian.
        /// </summary>
        private void TranslateResources()
        {
            _translateManager.AddTranslate("strUnknownError", "Unknown error!", "Неопределена грешка!", "Неопределенная ошибка!", "Unknown error!", "Unknown error!");
            _translateManager.AddTranslate("strLocationNotFound", "Location not found", "Обект не е намерен", "Объект не найден", "Location not found", "Location not found");
            _translateManager.AddTranslate("strPartnerNotFound", "Partner not found", "Партньор не е намерен", "Партнер не найден", "Partner not found", "Partner not found");
            _translateManager.AddTranslate("strUserNotFound", "User not found", "Потребител не е намерен", "Пользователь не найден", "User not found", "User not found");
            _translateManager.AddTranslate("strItemNotFound", "Item not found", "Стока не е намерена", "Товар не найден", "Item not found", "Item not found");
            _translateManager.AddTranslate("strErrorDuringSavingOperation", "Error during saving of operation!", "Грешка по време на записа на операция!", "Ошибка во время сохранения операциии!", "Error during saving of operation!", "Error during saving of operation!");
            _translateManager.AddTranslate("strSuccessfulImport", "Successful import", "Успешен импорт", "Успешный импорт", "Successful import", "Successful import");
            _translateManager.AddTranslate("strAuthorizationHasNotPassed", "Authorization has not passed", "Оторизация не е минала", "Авторизация не пройдена", "Authorization has not passed", "Authorization has not passed");
            _translateManager.AddTranslate("strSynchronizationOfCategories", "Synchronization of categories", "Синхронизация на групи стоки", "Синхронизация категорий", "Synchronization of categories", "Synchronization of categories");
            _translateManager.AddTranslate("strSynchronizationOfItems", "Synchronization of products", "Синхронизация на стоки", "Синхронизация товаров", "Synchronization of products", "Synchronization of products");
            _translateManager.AddTranslate("strSynchronizationFinished", "Synchronization was finished!", "Синхронизацията беше завършена!", "Синхронизация завершена!", "Synchronization was finished!", "Synchronization was finished!");
            _translateManager.AddTranslate("strCreatedServiceTables", "Created service tables", "Бяха създадени сервизни таблици", "Созданы служебные таблицы", "Created service tables", "Created service tables");
            // strMeasure becomes both measure units of every good GetGoodID creates.
            _translateManager.AddTranslate("strMeasure", "pcs", "бр.", "шт.", "pcs", "pcs");
            _translateManager.AddTranslate("strItemCreated", "Item was created", "Стоката беше създадена", "Товар создан", "Item was created", "Item was created");

        }

        /// <summary>
        /// Keeps at most one item checked. When an item is checked, every other checked item in the
        /// same ListView is unchecked; comparing by Index leaves the item that raised the event as
        /// it is.
        /// </summary>
        private void lw_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            foreach (ListViewItem item in ((ListView)sender).CheckedItems)
            {
                // Unchecking another item raises this event again for that item, which finds
                // nothing left to uncheck.
                if (item.Index != e.Item.Index)
                {
                    item.Checked = false;
                }
            }
        }

        /// <summary>
        /// Starts at most one run at a time: the static exchangeStarted flag, shared by all
        /// instances, blocks a second start until StopWorking clears it. After GlobalData.WHPro is
        /// loaded, the timers are set up from StartTypeGetData and StartTypeSendData, and the Once
        /// modes run at once and then stop the server.
        /// </summary>
        public override void StartWorking()
        {
            try
            {
                base.StartWorking();

                // An already started server does nothing here.
                if (!Started)
                {
                    #region проверка за съществуващ процес
                    if (!exchangeStarted)
                    {
                        // Both flags are set before any work, and StopWorking clears
                        // exchangeStarted in its finally block on every path.
                        exchangeStarted = true;
                        Started = true;

                        // Loads the shared database object that every query and document goes
                        // through; without it nothing can run, so the start ends at the check
                        // below.
                        GlobalData.WHProInit(true);

                        if (ReferenceEquals(GlobalData.WHPro, null))
                            return;

                        // Detaching before attaching leaves exactly one handler on each timer when
                        // StartWorking runs again after a stop, so a tick never runs an import or
                        // export twice.
                        GetTimer.Tick -= GetTimer_Tick;
                        SendTimer.Tick -= SendTimer_Tick;

                        GetTimer.Tick += GetTimer_Tick;
                        SendTimer.Tick += SendTimer_Tick;

                        try
                        {
                            // Time, Date and DateAndTime poll every second and leave the clock
                            // comparison to GetTimer_Tick, while Interval fires every
                            // GetDataInterval minutes.
                            switch (StartTypeGetData)
                            {
                                case TelbebexUtilityCenter.StartTypes.Disabled:
                                    GetTimer.Stop();
                                    break;
                                // Once imports at once and stops the server. The case breaks
                                // rather than returns, so the export switch below still runs.
                                case TelbebexUtilityCenter.StartTypes.Once:
                                    GetTimer.Stop();
                                    ProcessImport();
                                    base.StopWorking();
                                    this.StopWorking();
                                    ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Inactive;
                                    break;
                                case TelbebexUtilityCenter.StartTypes.Time:
                                    GetTimer.Interval = 1000;
                                    GetTimer.Enabled = true;
                                    GetTimer.Start();
                                    break;
                                case TelbebexUtilityCenter.StartTypes.Interval:
                                    // Minutes become milliseconds, for example a GetDataInterval
                                    // of 15 gives 900000 ms between imports.
                                    GetTimer.Interval = (StartTypeGetData == TelbebexUtilityCenter.StartTypes.Interval)
                                        ? GetDataInterval * 60000
                                        : 60000;
                                    GetTimer.Enabled = true;
                                    GetTimer.Start();
                                    break;
                                case TelbebexUtilityCenter.StartTypes.Date:
                                case TelbebexUtilityCenter.StartTypes.DateAndTime:
                                    GetTimer.Interval = 1000;
                                    GetTimer.Enabled = true;
                                    GetTimer.Start();
                                    break;
                                default:
                                    GetTimer.Stop();
                                    break;
                            }

                            switch (StartTypeSendData)
                            {
                                case TelbebexUtilityCenter.StartTypes.Disabled:
                                    SendTimer.Stop();
                                    break;
                                // Once exports at once, stops the server and returns before the
                                // Started message.
                                case TelbebexUtilityCenter.StartTypes.Once:
                                    SendTimer.Stop();
                                    ProcessExport();
                                    base.StopWorking();
                                    this.StopWorking();
                                    ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Inactive;
                                    return;
                                case TelbebexUtilityCenter.StartTypes.Interval:
                                    // A SendDataInterval of 30 gives 1800000 ms between exports.
                                    SendTimer.Interval = (StartTypeSendData == TelbebexUtilityCenter.StartTypes.Interval)
                                        ? SendDataInterval * 60000
                                        : 60000;
                                    SendTimer.Enabled = true;
                                    SendTimer.Start();
                                    break;
                                case TelbebexUtilityCenter.StartTypes.Time:
                                    SendTimer.Interval = 1000;
                                    SendTimer.Enabled = true;
                                    SendTimer.Start();
                                    break;
                                case TelbebexUtilityCenter.StartTypes.Date:
                                case TelbebexUtilityCenter.StartTypes.DateAndTime:
                                    SendTimer.Interval = 1000;
                                    SendTimer.Enabled = true;
                                    SendTimer.Start();
                                    break;
                                default:
                                    SendTimer.Stop();
                                    break;
                            }
                            // Written only when both switches finish without an exception.
                            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Good, "Started", false);
                        }
                        catch (Exception exception)
                        {
                            // A failure while setting up the timers stops both, shows the error in
                            // a message box and in the log, and resets the state through
                            // StopWorking so a later start can try again.
                            GetTimer.Stop();
                            SendTimer.Stop();
                            MessageBox.Show(exception.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Error, $"{_translateManager.GetTranslate("strUnknownError")}\r\n" + exception, false);
                            StopWorking();
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Inactive;
                            Started = false;
                            return;
                        }
                    }
                    else
                    {
                        // Another run holds exchangeStarted, so this start is refused and Started
                        // stays false.
                        Started = false;
                        return;
                    }

                    #endregion
                }
            }

            #region съобщения за грешки и логове
            catch (Exception exception)
            {
                // A failure in base.StartWorking or before the guard is logged, and StopWorking
                // releases the guard.
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, $"{exception.Message}", false);
                StopWorking();
            }
            #endregion
            GC.Collect();
        }

        /// <summary>
        /// Stops the timers and logs only when the server had started. The finally block clears
        /// exchangeStarted on every path, which is what lets StartWorking accept a new start.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                base.StopWorking();

                // A second StopWorking call, such as the one after a Once run, skips this block
                // and writes no second Stopped message.
                if (Started)
                {
                    Started = false;
                    GetTimer.Stop();
                    SendTimer.Stop();

                    GC.Collect();
                    _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Good, "Stopped", false);
                    ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Inactive;
                }
            }
            catch (Exception exception)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, exception.ToString(), false);
            }
            finally
            {
                GC.Collect();
                // Clearing here also releases the guard after a failed start, where Started may
                // already be false.
                exchangeStarted = false;
            }
        }

        /// <summary>
        /// Runs on each GetTimer tick and decides whether an import is due. In Time mode the clock
        /// must equal OnlyTimeToGetData to the second, for example 14:30:00 matches only during
        /// that second of each day; the one-second interval set in StartWorking gives each second a
        /// chance to match.
        /// </summary>
        private void GetTimer_Tick(object sender, EventArgs e)
        {
            switch (StartTypeGetData)
            {
                case TelbebexUtilityCenter.StartTypes.Time when DateTime.Now.ToString("HH:mm:ss") == OnlyTimeToGetData.ToString("HH:mm:ss"):
                    ProcessImport();
                    break;
                case TelbebexUtilityCenter.StartTypes.Interval:
                    ProcessImport();
                    break;
                // DateAndTime needs the full date and time to match to the second, so it fires in
                // only one second ever.
                case TelbebexUtilityCenter.StartTypes.DateAndTime when DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") == TimeToGetData.ToString("dd.MM.yyyy HH:mm:ss"):
                    ProcessImport();
                    break;
                case TelbebexUtilityCenter.StartTypes.Once:
                    break;
                // In Date mode every tick on the matching day runs ProcessImport, which stops and
                // restarts the timer, so imports follow one another for as long as the date
                // matches.
                case TelbebexUtilityCenter.StartTypes.Date:
                    if (DateTime.Now.ToString("dd.MM.yyyy") == TimeToGetData.ToString("dd.MM.yyyy")) ProcessImport();
                    break;
                default:
                    return;
            }
        }

        /// <summary>
        /// Does the same for the export schedule, comparing with OnlyTimeToSendData and
        /// TimeToSendData and calling ProcessExport.
        /// </summary>
        private void SendTimer_Tick(object sender, EventArgs e)
        {
            switch (StartTypeSendData)
            {
                case TelbebexUtilityCenter.StartTypes.Time when DateTime.Now.ToString("HH:mm:ss") == OnlyTimeToSendData.ToString("HH:mm:ss"):
                    ProcessExport();
                    break;
                case TelbebexUtilityCenter.StartTypes.Interval:
                    ProcessExport();
                    break;
                case TelbebexUtilityCenter.StartTypes.DateAndTime when DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") == TimeToSendData.ToString("dd.MM.yyyy HH:mm:ss"):
                    ProcessExport();
                    break;
                case TelbebexUtilityCenter.StartTypes.Once:
                    break;
                case TelbebexUtilityCenter.StartTypes.Date:
                    if (DateTime.Now.ToString("dd.MM.yyyy") == TimeToSendData.ToString("dd.MM.yyyy")) ProcessExport();
                    break;
                default:
                    return;
            }
        }

        /// <summary>
        /// Runs one export: it stops SendTimer for the whole run so no tick can start another
        /// export over it, creates the mapping tables if needed, reads the export options through
        /// Prepare and runs the export task.
        /// </summary>
        private void ProcessExport()
        {
            SendTimer.Stop();
            // The one-second pause means that, by the time the timer restarts, the clock has left
            // the second that matched in Time mode.
            Thread.Sleep(1000);
            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.ActiveImport;
            InitTables();
            // Prepare must run before StartTask, because the export steps read newitemStatus,
            // batchSize and exchangeWay.
            Prepare();
            // A failed export is logged, and the timer starts again for the next one.
            try
            {
                StartTask(Models.ETaskType.Export);
            }
            catch (Exception exception)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, exception.ToString(), false);
            }

            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Active;
            // The timer restarts whether the export succeeded or not, so the schedule goes on.
            SendTimer.Start();
            GC.Collect();
        }

        /// <summary>
        /// Reads the export options into fields used by StartTask and the export steps:
        /// newitemStatus from OptionList3, batchSize from StringOption0 and exchangeWay from
        /// OptionList2.
        /// </summary>
        private void Prepare()
        {
            // OptionList3 is matched by lowercase prefix after trailing semicolons are dropped, so
            // Publish; gives publish, and text that matches none of the four keeps draft.
            newitemStatus = "draft";
            if (OptionList3.TrimEnd(';').ToLower().StartsWith("draft"))
                newitemStatus = "draft";
            if (OptionList3.TrimEnd(';').ToLower().StartsWith("pending"))
                newitemStatus = "pending";
            if (OptionList3.TrimEnd(';').ToLower().StartsWith("private"))
                newitemStatus = "private";
            if (OptionList3.TrimEnd(';').ToLower().StartsWith("publish"))
                newitemStatus = "publish";
            // The batch steps divide item counts by batchSize, so it must be at least 1.
            int.TryParse(StringOption0, out batchSize);
            // A batchSize outside 1..200 becomes 50: 500 gives 50, a non-number leaves 0 from
            // TryParse and also gives 50, and 120 stays 120.
            if (batchSize > 200 | batchSize <= 0)
                batchSize = 50;
            // An OptionList2 naming neither direction keeps the previous exchangeWay; only an
            // unset value (0) falls back to Mi2Site.
            if (OptionList2.TrimEnd(';').ToLower().StartsWith("telbebex"))
                exchangeWay = Models.EExchangeWay.Mi2Site;
            else if (OptionList2.TrimEnd(';').ToLower().StartsWith("woocommerce"))
                exchangeWay = Models.EExchangeWay.Site2Mi;
            else if (exchangeWay == 0)
                exchangeWay = Models.EExchangeWay.Mi2Site;
        }

        /// <summary>
        /// Runs one import the same way as ProcessExport, without Prepare, because the import
        /// options are read inside StartTask.
        /// </summary>
        private void ProcessImport()
        {
            GetTimer.Stop();
            Thread.Sleep(1000);
            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.ActiveImport;
            // Import needs WCOrders, WCProducts and WCCategories, so the tables are created before
            // any order is read.
            InitTables();
            // A failed import is logged, and the timer starts again for the next one.
            try
            {
                StartTask(Models.ETaskType.Import);
            }
            catch (Exception exception)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, exception.ToString(), false);
            }

            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Active;
            GetTimer.Start();
            GC.Collect();
        }

        /// <summary>
        /// Runs one export or import pass against the shop at HTTPAddress; an empty address skips
        /// all work. Both branches first call Authorization and take SiteID from the returned
        /// home_url. Export follows exchangeWay, and import pages through the orders with the
        /// chosen status, saves each one and moves it to the processed status.
        /// </summary>
        private void StartTask(Models.ETaskType Task)
        {
            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "StartTask");
            // One client serves the whole pass; the helpers get it by ref and only call it.
            var wc = new WCClient(HTTPAddress, UserLogin, UserPassword);
            List<OrderModel> orders = new List<OrderModel>();
            if (HTTPAddress.Length != 0)
            {
                int startPage = 1, totalPages = 1;
                switch (Task)
                {
                    case Models.ETaskType.Export:
                        // Authorization returns the shop's system status, and its
                        // environment.home_url identifies the shop.
                        m_ClientResponse = wc.Authorization();
                        this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                        {
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Working;
                            SystemStatusModel systemInfo = JsonHelper.ToClass<SystemStatusModel>(m_ClientResponse.RawResponse);
                            // The home_url is lowercased and its https or http prefix removed, so
                            // the same shop reached through either scheme shares one set of
                            // mappings. It is escaped because it goes inside quoted SQL text.
                            SiteID = EscapeSql(systemInfo?.environment?.home_url.ToLower().Replace("https://", "").Replace("http://", ""));

                            bool completed = true;
                            switch (exchangeWay)
                            {
                                case Models.EExchangeWay.Mi2Site:
                                    // Usability becomes the WHERE filter gStatus that ExportItems
                                    // appends: False keeps IsVeryUsed 0, Editable keeps -1 and
                                    // True keeps both, and deleted goods are always left out. Any
                                    // other Usability value leaves gStatus as it was.
                                    switch (Usability)
                                    {
                                        case TelbebexUtilityCenter.Usability.False:
                                            gStatus = " AND g.IsVeryUsed = 0 AND g.Deleted = 0";
                                            break;
                                        case TelbebexUtilityCenter.Usability.Editable:
                                            gStatus = " AND g.IsVeryUsed = -1 AND g.Deleted = 0";
                                            break;
                                        case TelbebexUtilityCenter.Usability.True:
                                            gStatus = " AND g.IsVeryUsed IN (0,-1) AND g.Deleted = 0";
                                            break;
                                    }

                                    // The chain stops at the first step that returns false.
                                    // ExportGroups maps the groups that products need for their
                                    // category, and ExportItems fills the lists that the batch
                                    // steps send.
                                    completed = false;
                                    if (ExportGroups(ref wc) && ExportItems(ref wc) && BatchUpdateCategories(ref wc))
                                    {
                                        // BatchUpdateCategories has just added category IDs to
                                        // syncedItemsList; clearing them here leaves only product
                                        // IDs from BatchUpdateItems for HideUnsynchronized to
                                        // check.
                                        syncedItemsList.Clear();
                                        if (BatchUpdateItems(ref wc) && BatchUpdateVariations(ref wc))
                                        {
                                            // With BoolOption1 off the pass is complete after the
                                            // batch updates. With it on, the site's products are
                                            // downloaded again and every one not updated in this
                                            // pass is set to draft.
                                            completed = !BoolOption1 || (GetAllItems(ref wc) && HideUnsynchronized(ref wc));
                                        }
                                    }
                                    break;
                                case Models.EExchangeWay.Site2Mi:
                                    completed = false;
                                    // Reverse direction: site categories become local groups, all
                                    // products and variations are downloaded, and a local good is
                                    // found or created for each.
                                    if (GetAllCategories(ref wc) && GetAllItems(ref wc) && InsertDownloadedItems())
                                    {
                                        // A server name containing makeorder also turns the
                                        // downloaded stock into an Order document through
                                        // MakeOrder.
                                        if (ServerName.ToLower().Contains("makeorder"))
                                        {
                                            MakeOrder();
                                        }
                                        completed = true;
                                    }
                                    break;
                            }
                            if (completed)
                            {
                                _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Good, $"{_translateManager.GetTranslate("strSynchronizationFinished")}");
                            }
                        }
                        else
                        {
                            // On a failed authorization the state becomes Error, and DoEvents
                            // processes pending messages before the notification is shown.
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                            Application.DoEvents();
                            _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Error, $"{_translateManager.GetTranslate("strAuthorizationHasNotPassed")}");
                        }

                        break;
                    case Models.ETaskType.Import:
                        m_ClientResponse = wc.Authorization();
                        this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                        {
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Working;
                            SystemStatusModel systemInfo = JsonHelper.ToClass<SystemStatusModel>(m_ClientResponse.RawResponse);
                            SiteID = EscapeSql(systemInfo.environment.home_url.ToLower().Replace("https://", "").Replace("http://", ""));
                            // Defaults used when OptionList or OptionList1 is empty.
                            string ProcessingStatus = "pending";
                            string ProcessedStatus = "completed";
                            // Semicolons are removed from the chosen texts, and an empty choice
                            // keeps the default.
                            if (OptionList.Replace(";", "").Length > 0)
                            {
                                ProcessingStatus = OptionList.Replace(";", "");
                            }
                            if (OptionList1.Replace(";", "").Length > 0)
                            {
                                ProcessedStatus = OptionList1.Replace(";", "");
                            }
                            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Getting orders count");
                            // The first page holds up to 100 orders, and its TotalPages value
                            // decides how many more pages follow.
                            m_ClientResponse = wc.GetOrders(startPage, 100, ProcessingStatus.ToLower());
                            this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                            if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                            {
                                // A non-numeric or empty TotalPages keeps totalPages at 1, so only
                                // the first page is read.
                                if (Regex.IsMatch(m_ClientResponse.TotalPages, @"^\d+$"))
                                    totalPages = int.Parse(m_ClientResponse.TotalPages);
                                Application.DoEvents();
                                orders.AddRange(JsonHelper.ToClass<List<OrderModel>>(m_ClientResponse.RawResponse));
                            }

                            // Pages 2 through totalPages are fetched one by one, and a failed page
                            // adds nothing while the loop moves on. For example, 250 orders give
                            // TotalPages 3, so pages 2 and 3 follow page 1.
                            if (totalPages > 1)
                            {
                                startPage++;
                                while (startPage <= totalPages)
                                {
                                    _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Getting page {startPage} from {totalPages}");
                                    List<OrderModel> tmpOrders = new List<OrderModel>();
                                    m_ClientResponse = wc.GetOrders(startPage, 100, ProcessingStatus.ToLower());
                                    this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                                    if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                                    {
                                        tmpOrders = JsonHelper.ToClass<List<OrderModel>>(m_ClientResponse.RawResponse);
                                    }
                                    // Only a page that returned orders adds to the list.
                                    if (tmpOrders.Count > 0)
                                    {
                                        Application.DoEvents();
                                        orders.AddRange(tmpOrders);
                                    }
                                    startPage++;
                                }
                            }
                            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Total orders: {orders.Count}");

                            // Each order goes through ImportDocument, and only orders that are
                            // saved or were already recorded get their status changed.
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Importing;
                            foreach (OrderModel o in orders)
                            {
                                // ImportDocument also returns true for an order already in
                                // WCOrders, so an order whose earlier status change failed gets it
                                // again here.
                                if (ImportDocument(o))
                                {
                                    // The comparison is case-sensitive while the request sends the
                                    // lowercased status, so a status that differs only in case is
                                    // sent again.
                                    if (o.status != ProcessedStatus)
                                    {
                                        OrderStatusModel status = new OrderStatusModel { status = ProcessedStatus.ToLower() };
                                        m_ClientResponse = wc.ChangeOrdersStatus(o.ID, status);
                                        // A failed status change is only logged. The order stays
                                        // in WCOrders, so a later pass that lists it again finds
                                        // it through CheckExistingOperation and repeats only the
                                        // status change.
                                        if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
                                        {
                                            this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                        }
                                    }
                                }
                            }
                        }
                        break;
                    default:
                        break;
                }
            }

            // Reset to Active whatever the outcome; ProcessExport and ProcessImport set it again
            // after this returns.
            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Active;
            GC.Collect();
        }

        /// <summary>
        /// Fills downloadedProductsList with every product on the site, 100 per page, then appends
        /// the variations of each variable product. Variations get the parent's name followed by
        /// their attribute options, and the parent's categories, so name matching and category
        /// choice treat them like products. Any exception is logged and gives false.
        /// </summary>
        private bool GetAllItems(ref WCClient wc)
        {
            int startPage = 1, totalPages = 1;
            var assocList = new List<ProductModel>();
            var tmpList = new List<ProductModel>();
            try
            {
                m_ClientResponse = wc.GetProducts(startPage, 100);
                if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                {
                    // Only an OK first page replaces the list; otherwise the list from an earlier
                    // call is kept and extended.
                    this.downloadedProductsList = JsonHelper.ToClass<List<ProductModel>>(this.m_ClientResponse.RawResponse);
                }
                // A numeric TotalPages value decides how many more pages are fetched.
                if (Regex.IsMatch(this.m_ClientResponse.TotalPages, @"^\d+$"))
                    totalPages = int.Parse(this.m_ClientResponse.TotalPages);
                if (totalPages > 1)
                {
                    startPage++;
                    while (startPage <= totalPages)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Getting page {startPage} from {totalPages}");
                        tmpList = new List<ProductModel>();
                        m_ClientResponse = wc.GetProducts(startPage, 100);
                        this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                        {
                            tmpList = JsonHelper.ToClass<List<ProductModel>>(m_ClientResponse.RawResponse);
                        }
                        Application.DoEvents();
                        startPage++;
                        if (tmpList != null)
                            if (tmpList.Count > 0)
                            {
                                this.downloadedProductsList.AddRange(tmpList);
                            }
                    }
                }
                // The loop walks a copy and collects variations in assocList, so
                // downloadedProductsList is not changed while it is being enumerated; the
                // variations are appended after the loop.
                tmpList = new List<ProductModel>();
                tmpList.AddRange(this.downloadedProductsList);
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Getting variations");
                foreach (ProductModel p in tmpList)
                {
                    // Only products that list variation IDs cost an extra request.
                    if (p.variations.Count != 0)
                    {
                        Application.DoEvents();
                        m_ClientResponse = wc.GetVariations(p.ID);
                        var variations = JsonHelper.ToClass<List<ProductModel>>(m_ClientResponse.RawResponse);
                        if (variations != null && variations.Count != 0)
                        {
                            foreach (ProductModel v in variations)
                            {
                                // For example, parent Shirt with options Red and XL gives Shirt
                                // Red XL; each option is URL-unescaped first.
                                v.Name = p.Name;
                                v.categories = p.categories;
                                foreach (AttributeModel a in v.attributes)
                                {
                                    v.Name += " " + Uri.UnescapeDataString(a.Option);
                                }
                                assocList.Add(v);
                            }
                        }
                    }
                }
                // Variations end up after all products, so HideUnsynchronized and
                // InsertDownloadedItems treat them as separate site items.
                this.downloadedProductsList.AddRange(assocList);
                return true;
            }

            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Resolves each downloaded product to a local good through GetGoodID, which records a
        /// mapping or creates the good. A false from GetGoodID or any exception ends the method
        /// with false.
        /// </summary>
        private bool InsertDownloadedItems()
        {

            try
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Mapping items");
                foreach (ProductModel p in downloadedProductsList)
                {
                    // Products with an empty or blank SKU are skipped with a warning and get no
                    // local good.
                    if (p.sku.Trim().Length == 0)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"Item skipped with empty sku: {p.ID}");
                        continue;
                    }

                    // Prices are parsed with the invariant culture, so 12.50 is 12.5, and an empty
                    // price counts as 0.
                    if (GetGoodID(p.ID.ToString(), p.sku, p.Name, double.Parse(p.price == string.Empty ? "0" : p.price, CultureInfo.InvariantCulture), this.ChooseCategory(p.categories)) == -1)
                    {
                        return false;
                    }
                }

                return true;
            }

            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Picks the highest site category ID for the local group, for example categories 15 and 42
        /// give 42. A product without categories gives DEFAULTGROUP, which GetGoodID uses as
        /// WCGroupID in its group lookup.
        /// </summary>
        private string ChooseCategory(List<CategoryIDsModel> categories)
        {
            if (categories.Count > 0)
            {
                return categories.Max(c => c.ID).ToString();
            }

            return DEFAULTGROUP;
        }

        /// <summary>
        /// Builds one Order document for partner, object and user 1 from the downloaded products.
        /// Each product with a non-empty SKU and a non-zero stock adds one row, with the site stock
        /// as quantity and the site price as sale price. The document is not saved when one of the
        /// three records is missing or Validate fails, and any exception is only logged.
        /// </summary>
        private void MakeOrder()
        {
            try
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Making Order");
                // GetWarehouseProOperation returns a Sale only for 2 and an Order for any other
                // value.
                Telbebex.Operations.operations operation = GetWarehouseProOperation((int)MIOperation.Order);
                GlobalData.WHPro.partners.Load();
                GlobalData.WHPro.objects.Load();
                GlobalData.WHPro.users.Load((long)1);
                // Partner, object and user 1 must all exist, or MakeOrder ends without a document.
                if (GlobalData.WHPro.partners.Find((long)1) != INomenclature.SearchResultsType.Found)
                    return;
                if (GlobalData.WHPro.objects.Find((long)1) != INomenclature.SearchResultsType.Found)
                    return;
                if (GlobalData.WHPro.users.Find((long)1) != INomenclature.SearchResultsType.Found)
                    return;
                // Goods are loaded with the found object's ID before the per-product lookups
                // below.
                GlobalData.WHPro.goods.Load((long)GlobalData.WHPro.objects.Object.ID, 0L);
                operation.ClearOperation();
                operation.PartnerID = GlobalData.WHPro.partners.Partner.ID;
                operation.ObjectID = GlobalData.WHPro.objects.Object.ID;
                operation.OperatorID = GlobalData.WHPro.users.User.ID;
                operation.DocDate = DateTime.Now.Date;
                foreach (ProductModel p in downloadedProductsList)
                {

                    GlobalData.WHPro.goods.Good = new TGood();
                    if (p.sku.Trim().Length == 0)
                        continue;
                    // A null or zero stock adds no row.
                    if (p.stock_quantity == null || p.stock_quantity == 0)
                        continue;
                    // Here the first category is used, not the highest one that ChooseCategory
                    // picks in InsertDownloadedItems.
                    var goodId = this.GetGoodID(p.ID.ToString(), p.sku, p.Name, double.Parse(p.price == string.Empty ? "0" : p.price, CultureInfo.InvariantCulture), p.categories.Count > 0 ? p.categories[0].ID.ToString() : DEFAULTGROUP);
                    if (goodId == -1)
                    {
                        continue;
                    }

                    // Products whose good cannot be found in the loaded goods add no row.
                    if (GlobalData.WHPro.goods.Find((long)goodId) != INomenclature.SearchResultsType.Found)
                        continue;
                    OperationData data = new OperationData();
                    double priceIn = GlobalData.WHPro.goods.Good.PriceIn;
                    double priceOut = GlobalData.WHPro.goods.Good.PriceOut;
                    // double.TryParse writes 0 into priceOut when p.price does not parse, so the
                    // PriceOut read from the good is replaced in every case.
                    double.TryParse(p.price, NumberStyles.Float, CultureInfo.InvariantCulture, out priceOut);
                    // Null and zero stock were skipped above, so qty is the site stock; a negative
                    // stock is then dropped by the next check.
                    decimal qty = p.stock_quantity == null || p.stock_quantity == 0 ? 1 : (decimal)p.stock_quantity;
                    if (qty <= 0)
                        continue;
                    data.Location = GlobalData.WHPro.objects.Object.Name;
                    data.GoodID = GlobalData.WHPro.goods.Good.ID;
                    data.Code = GlobalData.WHPro.goods.Good.Code;
                    data.Barcode1 = GlobalData.WHPro.goods.Good.BarCode1;
                    data.Catalog1 = GlobalData.WHPro.goods.Good.Catalog1;
                    data.Name = GlobalData.WHPro.goods.Good.Name;
                    data.Measure = GlobalData.WHPro.goods.Good.Measure1;
                    data.Quantity = (double)qty;
                    data.Discount = 0.0;
                    data.PriceIn = priceIn;
                    data.PriceOut = priceOut;
                    data.VATValue = GlobalData.WHPro.goods.Good.VATValue;
                    data.CurrencyID = 1;
                    data.CurrencyRate = 1.0;
                    data.IsRecipe = GlobalData.WHPro.goods.Good.IsRecipe;
                    data.ProductionDate = DateTime.Today;
                    data.IsFixedPrice = false;
                    data.StoreQuantity = GlobalData.WHPro.goods.Good.Qtty;
                    data.EndDate = DateTime.Today;
                    data.Note = "WooCommerce Stock Import";
                    operation.AddOperationRow(data);
                }

                // When the document type carries a payment, it is set up with the next document
                // number, and the last payment row gets Qtty 0 and Type 1.
                if (operation.Options.HasPayment)
                {
                    operation.InitPayment(true, operation.GetSupposedNextAcct());
                    int count = checked(operation.Payment.PaymentTable.Rows.Count - 1);
                    operation.Payment.PaymentTable.Rows[count]["Qtty"] = (object)0;
                    operation.Payment.PaymentTable.Rows[count]["Type"] = (object)1;
                }
                // Validation errors are logged and the document is discarded.
                if (!operation.Validate())
                {
                    this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, operation.InvalidData.Message.ToString());
                    return;
                }
                operation.Save(true);
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.Message);
            }
        }

        /// <summary>
        /// Copies the site's category tree into local groups. All pages of 50 categories are
        /// downloaded; root categories (parent 0) are placed first, then the others are attached
        /// under parents already placed, repeating until a pass places nothing. A category left
        /// over has a parent that never appeared, which is logged and gives false.
        /// </summary>
        private bool GetAllCategories(ref WCClient wc)
        {
            int startPage = 1, totalPages = 1;
            var tmpList = new List<CategoryModel>();
            m_ClientResponse = wc.GetCategories(startPage, 50);
            this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
            if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
            {
                tmpList = JsonHelper.ToClass<List<CategoryModel>>(this.m_ClientResponse.RawResponse);
            }
            // A missing or non-numeric TotalPages counts as one page.
            if (Regex.IsMatch(this.m_ClientResponse.TotalPages ?? string.Empty, @"^\d+$"))
                totalPages = int.Parse(this.m_ClientResponse.TotalPages);
            List<CategoryModel> flatList = new List<CategoryModel>();
            if (totalPages > 1)
            {
                startPage++;
                while (startPage <= totalPages)
                {
                    _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Getting page {startPage} from {totalPages}");
                    flatList = new List<CategoryModel>();
                    m_ClientResponse = wc.GetCategories(startPage, 50);
                    this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                    if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                    {
                        flatList.AddRange(JsonHelper.ToClass<List<CategoryModel>>(m_ClientResponse.RawResponse));
                    }
                    if (flatList.Count > 0)
                    {
                        Application.DoEvents();
                        tmpList.AddRange(flatList);
                    }
                    startPage++;
                }
            }
            // tree maps each placed site category ID to a dictionary of its children, or null when
            // it has none yet; ProcessGroup searches it recursively for a parent.
            var tree = new Dictionary<int, object>();
            flatList.Clear();
            flatList.AddRange(tmpList);
            //Добавяне на главни категории
            foreach (CategoryModel c in flatList.FindAll(category => category.parent == 0))
            {
                // GroupExists fills g from an existing mapping; otherwise a new top-level group is
                // created, because g carries no code.
                SGroup g = new SGroup { Name = c.Name, WCGroupID = c.ID, WCParentID = c.parent };
                tree.Add(c.ID, null);

                if (!GroupExists(ref g))
                    AddNewGroup(ref g,EGroupType.Normal);
                // Removing from flatList here is allowed, because the loop walks the separate list
                // that FindAll returned.
                flatList.Remove(c);
            }
            //Добавяне на категории от по-ниско ниво
            bool processed;
            // Each pass places at most one category and then starts over, because removing from
            // flatList inside its own foreach would make the next step of the loop throw. For
            // example, C under B under root A, arriving as C then B: pass one skips C and places
            // B, pass two places C, and pass three places nothing and ends the loop.
            do
            {
                processed = false;
                foreach (CategoryModel c in flatList)
                {
                    SGroup g = new SGroup { Name = c.Name, WCGroupID = c.ID, WCParentID = c.parent };

                    // ProcessGroup returns true once the parent was found and the group placed
                    // under it.
                    if (ProcessGroup(g, tree))
                    {
                        flatList.Remove(c);
                        processed = true;
                        break;
                    }
                }
            } while (processed);

            // Only the first leftover category is reported.
            if (flatList.Count > 0)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, $"Unknown group detected!\nID: { flatList[0].ID }\tName:{flatList[0].Name}\tParentID:{flatList[0].parent}");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Searches depth-first for group.WCParentID among the keys of dictGroups and their child
        /// dictionaries. When it is found, the group's ID is added to that parent's children, the
        /// local group is created as a subgroup under the parent's code unless it is already
        /// mapped, and true is returned.
        /// </summary>
        private bool ProcessGroup(SGroup group, Dictionary<int, object> dictGroups)
        {
            foreach (KeyValuePair<int, object> p in dictGroups)
            {
                // A key equal to the parent ID means the parent was placed at this level.
                if (p.Key == group.WCParentID)
                {
                    ///Set children dictionary
                    Dictionary<int, object> children = (Dictionary<int, object>)p.Value;
                    if (children == null)
                        children = new Dictionary<int, object>();
                    if (!children.ContainsKey(group.WCGroupID))
                        children.Add(group.WCGroupID, null);
                    // Written back because a null value may have been replaced by a new
                    // dictionary. The method returns right after, so the enumeration of dictGroups
                    // does not continue past this write.
                    dictGroups[p.Key] = children;
                    //Create group and subgroup in MI database
                    if (!GroupExists(ref group))
                    {
                        //да се взема кода на парента
                        group.Code = GetParentGroupCode(group.WCParentID);
                        // group.Code now holds the parent's code, so AddNewGroup derives the next
                        // child code under it; an empty parent code falls back to DEFAULTGROUP and
                        // a top-level code.
                        AddNewGroup(ref group,EGroupType.SubGroup);
                    }
                    return true;
                }
                else if (p.Value != null)
                {
                    if (ProcessGroup(group, (Dictionary<int, object>)p.Value))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Looks up the local group mapped to group.WCGroupID for the current SiteID and copies its
        /// ID, Code and Name into group, taking the first row by code. Returns false when there is
        /// no mapping.
        /// </summary>
        private bool GroupExists(ref SGroup group)
        {
            string sql = $@"SELECT [GroupID], [WCGroupID], [Code], [Name] FROM [WCCategories] wc LEFT JOIN [goodsgroups] gg ON wc.GroupID = gg.ID 
					WHERE 1=1 
						AND [WCGroupID] = {group.WCGroupID}
						AND [SiteID] = '{SiteID}'
					ORDER BY [Code] ASC";
            DataTable t = GlobalData.WHPro.dbApp.ExecuteDataset(sql).Tables[0];
            foreach (DataRow row in t.Rows)
            {
                // Only the first row is used, and returning inside the loop ends it.
                group.ID = (int)row["GroupID"];
                group.Code = row["Code"].ToString();
                group.Name = row["Name"].ToString();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the code of the local group mapped to the given site category for the current
        /// SiteID, or an empty string when there is no mapping.
        /// </summary>
        private string GetParentGroupCode(int WCGroupID)
        {
            string sql = $@"SELECT [GroupID], [WCGroupID], [Code], [Name] FROM [WCCategories] wc LEFT JOIN [goodsgroups] gg ON wc.GroupID = gg.ID 
					WHERE 1=1 
						AND [WCGroupID] = {WCGroupID}
						AND [SiteID] = '{SiteID}'
					ORDER BY [Code] ASC";
            DataTable t = GlobalData.WHPro.dbApp.ExecuteDataset(sql).Tables[0];
            foreach (DataRow row in t.Rows)
            {
                return row["Code"].ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Derives a free code with GetNextPath and inserts the group. When exactly one row was
        /// inserted, it takes the new identity and records the site mapping; the group ID is
        /// returned either way.
        /// </summary>
        internal int AddNewGroup(ref SGroup group, EGroupType groupType)
        {
            string sql;
            int rows;
            string vCode = null;
            sql = "INSERT INTO [goodsgroups] ([Code], [Name]) VALUES (?,?)";
            // An empty code means no parent, which GetNextPath treats as top level.
            if (group.Code == null || group.Code == string.Empty)
            {
                vCode = DEFAULTGROUP;
            }
            else
            {
                vCode = group.Code;
            }

            // The derived code replaces group.Code, so the caller's group ends up with the code
            // actually stored.
            vCode = GetNextPath(vCode, groupType);
            group.Code = vCode;
            try
            {
                rows = GlobalData.WHPro.dbApp.ExecuteNonQuery(sql, group.Code, group.Name ?? string.Empty, group.ID);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            // Identity is read only after a one-row insert; otherwise the previous group.ID is
            // kept.
            group.ID = (rows == 1) ? GlobalData.WHPro.dbApp.Identity("goodsgroups") : group.ID;
            if (group.ID > 0)
            {
                // Only a positive ID gets a WCCategories row and a log line.
                RecordGroupID(group.ID, group.WCGroupID);
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Created new group: {group.Name}, Code = '{group.Code}'");
            }
            return group.ID;
        }

        /// <summary>
        /// Returns the next free group code. Codes are made of three-letter segments, one per
        /// level, so AAB is a top-level code and AABAAC sits under it. DEFAULTGROUP asks for the
        /// next top-level code, SubGroup for the next child of selectedPath, and Normal for the
        /// next sibling of selectedPath.
        /// </summary>
        internal string GetNextPath(string selectedPath, EGroupType groupType)
        {
            string path = string.Empty;
            int length;
            string maxCode = string.Empty;

            string parentPath = selectedPath;
            // DEFAULTGROUP itself is only two characters long, so the top-level length of 3 is set
            // here.
            length = (parentPath == DEFAULTGROUP) ? 3 : selectedPath.Length;
            if (parentPath == DEFAULTGROUP)
            {
                // Top level: the highest three-character code, for example AAC, leads to AAD.
                path = $"SELECT TOP 1 [Code] FROM [goodsgroups] WHERE Len(Code) = {length.ToString()} ORDER BY Code DESC";
            }
            else
            {
                switch (groupType)
                {
                    case EGroupType.Normal:
                        // Normal: for AABAAC the query looks at six-character codes starting with
                        // AAB and takes the highest, so the next sibling follows it.
                        path = $"SELECT TOP 1 [Code] FROM [goodsgroups] WHERE Len(Code) = {length.ToString()} AND Code LIKE '{parentPath.Substring(0, parentPath.Length - 3)}%' ORDER BY Code DESC";
                        break;
                    case EGroupType.SubGroup:
                        // SubGroup: for parent AAB the query looks at six-character codes starting
                        // with AAB, so a highest AABAAC leads to AABAAD.
                        path = $"SELECT TOP 1 [Code] FROM [goodsgroups] WHERE Len(Code) = {(length + 3).ToString()} AND Code LIKE '{parentPath}%' ORDER BY Code DESC";
                        break;
                    default: break;
                }
            }
            try
            {
                maxCode = (string)GlobalData.WHPro.dbApp.ExecuteScalar(path);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            // With no code at that level yet, the sequence starts at AAA for top level or at the
            // parent code plus AAA, for example AABAAA.
            if (maxCode == null)
            {
                maxCode = (parentPath != DEFAULTGROUP) ? parentPath + "AAA" : "AAA";
            }
            else
            {
                maxCode = IncrementCode(maxCode);
            }
            return maxCode;
        }

        /// <summary>
        /// Advances the last three-letter segment like a counter with carry inside the segment: AAB
        /// becomes AAC, AAZ becomes ABA and AZZ becomes BAA. The part before the segment is kept,
        /// so AABAAZ becomes AABABA.
        /// </summary>
        internal string IncrementCode(string code)
        {
            // No code, or DEFAULTGROUP, starts a new sequence.
            if (code == null || code == DEFAULTGROUP)
                return "AAA";
            string sub = code.Substring(code.Length - 3, 3);
            if (sub == string.Empty)
            {
                return "AAA";
            }
            // A last letter Z resets it to A and carries into the middle letter; a middle Z also
            // carries into the first.
            if (sub.Substring(2, 1) == "Z")
            {
                if (sub.Substring(1, 1) == "Z")
                {
                    sub = ((char)(Convert.ToChar(sub.Substring(0, 1)) + 1)).ToString() + "AA";
                }
                else
                {
                    sub = sub.Substring(0, 1) + ((char)(Convert.ToChar(sub.Substring(1, 1)) + 1)).ToString() + "A";
                }
            }
            else
            {
                // Asc returns the character code, for example 67 for C, and one more gives D.
                sub = sub.Substring(0, 2) + ((char)(Asc(Convert.ToChar(sub.Substring(2, 1))) + 1)).ToString();
            }
            return (code.Substring(0, code.Length - 3) + sub);
        }

        /// <summary>
        /// Makes sure every selected local group has a site category. Groups come ordered by code
        /// length, so a parent is handled before its children and its WCGroupID is already set in
        /// dtGoodsGroups when a child looks it up. Unmapped groups are posted one by one and
        /// recorded in WCCategories; mapped ones are queued in listBatchCategoriesUpdate for
        /// renaming when Categories is ticked in DocumentTypesList. A group that cannot be mapped
        /// ends the method with false.
        /// </summary>
        private bool ExportGroups(ref WCClient wc)
        {
            _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"{_translateManager.GetTranslate("strSynchronizationOfCategories")}");
            Application.DoEvents();
            // The four query texts differ only in SQL dialect: Access needs nested parentheses
            // around the joins and Switch, MySQL uses LENGTH, and the others use CASE with LEN.
            switch (GlobalData.WHPro.dbApp.DatabaseType)
            {
                case DatabaseTypes.ACCESS:
                    sql = $"SELECT ";
                    sql += $" gg.ID AS [GroupID], ";
                    sql += $" gg.Name AS [MIName], ";
                    sql += $" wcc.WCGroupID AS [WCGroupID], ";
                    sql += $" ggParent.ID AS [ParentID] ";
                    sql += $" FROM ";
                    sql += $" ((goodsgroups gg ";
                    // The subquery keeps only mappings for the current SiteID, so groups mapped
                    // for another shop count as unmapped here.
                    sql += $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc1 WHERE wcc1.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID)";
                    // A group's parent has its code minus the last three letters; a three-letter
                    // code joins to itself, which marks a root.
                    sql +=
                    $" LEFT JOIN goodsgroups ggParent ON ggParent.Code = Switch (LEN(gg.Code)=3, gg.Code, true, LEFT(gg.Code, LEN(gg.Code)-3)))";
                    sql += $" WHERE 1=1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    // The leading 0 keeps the IN list valid when GoodsGroupsIDList is empty; a
                    // value such as ,5,7, gives IN (0,5,7).
                    sql += $" AND gg.ID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    // Shortest codes first puts parents before their children.
                    sql += $" ORDER BY LEN(gg.Code) ASC, gg.Code ASC";
                    break;
                case DatabaseTypes.MSSQLSERVER:
                    sql = $"SELECT ";
                    sql += $" gg.ID AS [GroupID], ";
                    sql += $" gg.Name AS [MIName], ";
                    sql += $" wcc.WCGroupID AS [WCGroupID], ";
                    sql += $" ggParent.ID AS [ParentID] ";
                    sql += $" FROM ";
                    sql += $" ((goodsgroups gg ";
                    sql += $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc1 WHERE wcc1.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID)";
                    sql += $" LEFT JOIN goodsgroups ggParent ON ggParent.Code = (CASE LEN(gg.Code) WHEN 3 THEN gg.Code ELSE LEFT(gg.Code, LEN(gg.Code)-3) END)) ";
                    sql += $" WHERE 1=1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    sql += $" AND gg.ID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LEN(gg.Code) ASC, gg.Code ASC";
                    break;
                case DatabaseTypes.MYSQL:
                    sql = $"SELECT ";
                    sql += $" gg.ID AS [GroupID], ";
                    sql += $" gg.Name AS [MIName], ";
                    sql += $" wcc.WCGroupID AS [WCGroupID], ";
                    sql += $" ggParent.ID AS [ParentID] ";
                    sql += $" FROM";
                    sql += $" ((goodsgroups gg ";
                    sql += $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc1 WHERE wcc1.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID)";
                    sql +=
                    $" LEFT JOIN goodsgroups ggParent ON ggParent.Code = (CASE LENGTH(gg.Code) WHEN 3 THEN gg.Code ELSE LEFT(gg.Code, LENGTH(gg.Code)-3) END)) ";
                    sql += $" WHERE 1 = 1";
                    sql += $" AND LENGTH(gg.Code) >= 3";
                    sql += $" AND gg.ID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LENGTH(gg.Code) ASC, gg.Code ASC";
                    break;
                default:
                    sql = $"SELECT ";
                    sql += $" gg.ID AS [GroupID], ";
                    sql += $" gg.Name AS [MIName], ";
                    sql += $" wcc.WCGroupID AS [WCGroupID], ";
                    sql += $" ggParent.ID AS [ParentID] ";
                    sql += $" FROM ";
                    sql += $" ((goodsgroups gg ";
                    sql += $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc1 WHERE wcc1.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID)";
                    sql += $" LEFT JOIN goodsgroups ggParent ON ggParent.Code = (CASE LEN(gg.Code) WHEN 3 THEN gg.Code ELSE LEFT(gg.Code, LEN(gg.Code)-3) END)) ";
                    sql += $" WHERE 1=1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    sql += $" AND gg.ID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LEN(gg.Code) ASC, gg.Code ASC";
                    break;
            }

            try
            {
                // The rows are kept in dtGoodsGroups so the site IDs obtained in this loop can be
                // written into them and read by later child rows.
                dtGoodsGroups = GlobalData.WHPro.dbApp.ExecuteDataset(sql).Tables[0].Copy();
                dtGoodsGroups.TableName = "goodsgroups";
                listBatchCategoriesUpdate.Clear();
                foreach (DataRow group in dtGoodsGroups.Rows)
                {
                    Application.DoEvents();
                    // An unmapped group has a null WCGroupID from the left join.
                    if (group["WCGroupID"] == DBNull.Value)
                    {
                        CategoryModel c = new CategoryModel();
                        c.Name = group["MIName"].ToString();
                        int vParent = 0;
                        // GroupID equal to ParentID is the self-join of a root, which becomes a
                        // site category with parent 0.
                        if (group["GroupID"].ToString() == group["ParentID"].ToString())
                        {
                            vParent = 0;
                        }
                        else
                        {
                            // Otherwise the parent's site ID is read from its row, handled earlier
                            // in this loop. A parent outside the selected groups gives no row and
                            // leaves the parent at 0.
                            DataRow[] o = dtGoodsGroups.Select($"[GroupID] = {group["ParentID"].ToString()}");
                            for (int y = 0; y < o.Length; y++)
                            {
                                vParent = (int)o[y]["WCGroupID"];
                                break;
                            }
                        }
                        c.parent = vParent;
                        this.LogReq(c, wc.Settings);
                        m_ClientResponse = wc.PostNewCategory(c);
                        this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        // A 400 with term_exists means the category already exists on the site,
                        // and its resource_id is taken over instead of creating another one.
                        if (m_ClientResponse.StatusCode == HttpStatusCode.BadRequest)
                        {
                            ErrorMessageModel rawError = JsonHelper.ToClass<ErrorMessageModel>(m_ClientResponse.RawResponse);
                            if (rawError.code == "term_exists")
                            {
                                group["WCGroupID"] = rawError.data.resource_id;
                            }
                        }
                        // A 201 carries the new category, whose ID becomes the mapping.
                        if (m_ClientResponse.StatusCode == HttpStatusCode.Created)
                        {
                            CategoryModel postedGroup = JsonHelper.ToClass<CategoryModel>(m_ClientResponse.RawResponse);
                            group["WCGroupID"] = postedGroup.ID;
                        }
                        dtGoodsGroups.AcceptChanges();
                        // A group still without a site ID ends the export with false.
                        if (group["WCGroupID"] != DBNull.Value)
                            RecordGroupID((int)group["GroupID"], (int)group["WCGroupID"]);
                        else
                            return false;
                    }
                    else
                    {
                        // DocumentTypesList is searched as text for the localized label, so the
                        // check depends on the wording of the current language.
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("Categories")))
                        {
                            Application.DoEvents();
                            BatchCategoryUpdateModel g = new BatchCategoryUpdateModel
                            {
                                ID = int.Parse(group["WCGroupID"].ToString()),
                                name = group["MIName"].ToString()
                            };
                            listBatchCategoriesUpdate.Add(g);
                        }
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteException(ex);
                MessageBox.Show(ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// Loads the selected goods with their mappings and summed stock. It creates a site product
        /// for each unmapped good whose group is mapped, and queues a batch update for each mapped
        /// good with only the fields ticked in DocumentTypesList. Returns false only when an
        /// exception occurs.
        /// </summary>
        private bool ExportItems(ref WCClient wc)
        {
            _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"{_translateManager.GetTranslate("strSynchronizationOfItems")}");
            switch (GlobalData.WHPro.dbApp.DatabaseType)
            {
                case DatabaseTypes.ACCESS:
                    sql = $"SELECT ";
                    sql += $" g.ID AS [GoodID],";
                    sql += $" g.Code AS [Code],";
                    sql += $" g.Barcode1 AS [Barcode1],";
                    sql += $" g.Barcode2 AS [Barcode2],";
                    sql += $" g.Barcode3 AS [Barcode3],";
                    sql += $" g.Catalog1 AS [Catalog1],";
                    sql += $" g.Catalog2 AS [Catalog2],";
                    sql += $" g.Catalog3 AS [Catalog3],";
                    sql += $" g.Description AS [Description],";
                    sql += $" g.PriceOut1 AS [PriceOut1],";
                    sql += $" g.PriceOut2 AS [PriceOut2],";
                    sql += $" g.PriceOut3 AS [PriceOut3],";
                    sql += $" g.PriceOut4 AS [PriceOut4],";
                    sql += $" g.PriceOut5 AS [PriceOut5],";
                    sql += $" g.PriceOut6 AS [PriceOut6],";
                    sql += $" g.PriceOut7 AS [PriceOut7],";
                    sql += $" g.PriceOut8 AS [PriceOut8],";
                    sql += $" g.PriceOut9 AS [PriceOut9],";
                    sql += $" g.PriceOut10 AS [PriceOut10],";
                    sql += $" g.Ratio AS [Ratio], ";
                    sql += $" g.Name As [Name], ";
                    sql += $" g.Name2 AS [Name2],";
                    sql += $" g.Measure1 AS [Measure1],";
                    sql += $" g.MinQtty AS [MinQtty],";
                    sql += $" wcp.WCGoodID AS [WCGoodID],";
                    sql += $" wcc.WCGroupID AS [WCGroupID],";
                    sql += $" s.Qtty AS [Qtty]";
                    sql += $" FROM";
                    sql += $" ((((goods g";
                    // ABS matches the group whether its ID is stored with a negative or a positive
                    // sign.
                    sql += $" LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID))";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, WCGoodID FROM WCProducts wcp WHERE wcp.SiteID = '{SiteID}') wcp ON g.ID = wcp.GoodID )";
                    sql +=
                    $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc WHERE wcc.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID)";
                    // Stock is summed per good over every store whose object belongs to a group in
                    // ObjectsGroupsIDList; goods without such stock get a null Qtty.
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, SUM(s.Qtty) AS [Qtty] FROM ((store s LEFT JOIN objects obj ON obj.ID = s.ObjectID) LEFT JOIN objectsgroups og ON ABS(og.ID) = ABS(obj.GroupID)) WHERE 1=1 AND og.ID IN (0{ObjectsGroupsIDList.TrimEnd(',')}) GROUP BY s.GoodID) s ON s.GoodID = g.ID)";
                    sql += $" WHERE 1 = 1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    // gStatus is set in StartTask from Usability.
                    sql += $" {gStatus}";
                    sql += $" AND g.GroupID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LEN(g.Code) ASC, g.Code ASC";
                    break;
                case DatabaseTypes.MSSQLSERVER:
                    sql = $"SELECT ";
                    sql += $" g.ID AS [GoodID],";
                    sql += $" g.Code AS [Code],";
                    sql += $" g.Barcode1 AS [Barcode1],";
                    sql += $" g.Barcode2 AS [Barcode2],";
                    sql += $" g.Barcode3 AS [Barcode3],";
                    sql += $" g.Catalog1 AS [Catalog1],";
                    sql += $" g.Catalog2 AS [Catalog2],";
                    sql += $" g.Catalog3 AS [Catalog3],";
                    sql += $" g.Description AS [Description],";
                    sql += $" g.PriceOut1 AS [PriceOut1],";
                    sql += $" g.PriceOut2 AS [PriceOut2],";
                    sql += $" g.PriceOut3 AS [PriceOut3],";
                    sql += $" g.PriceOut4 AS [PriceOut4],";
                    sql += $" g.PriceOut5 AS [PriceOut5],";
                    sql += $" g.PriceOut6 AS [PriceOut6],";
                    sql += $" g.PriceOut7 AS [PriceOut7],";
                    sql += $" g.PriceOut8 AS [PriceOut8],";
                    sql += $" g.PriceOut9 AS [PriceOut9],";
                    sql += $" g.PriceOut10 AS [PriceOut10],";
                    sql += $" g.Ratio AS [Ratio],";
                    sql += $" g.Name As [Name], ";
                    sql += $" g.Name2 AS [Name2],";
                    sql += $" g.Measure1 AS [Measure1],";
                    sql += $" g.MinQtty AS [MinQtty],";
                    sql += $" WCGoodID AS [WCGoodID],";
                    sql += $" WCGroupID AS [WCGroupID],";
                    sql += $" s.Qtty AS [Qtty]";
                    sql += $" FROM";
                    // Same query as for Access, without the nested parentheses.
                    sql += $" goods g";
                    sql += $" LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID)";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, WCGoodID FROM WCProducts wcp WHERE wcp.SiteID = '{SiteID}') wcp ON g.ID = wcp.GoodID ";
                    sql +=
                    $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc WHERE wcc.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, SUM(s.Qtty) AS [Qtty] FROM store s LEFT JOIN objects obj ON obj.ID = s.ObjectID LEFT JOIN objectsgroups og ON ABS(og.ID) = ABS(obj.GroupID) WHERE 1=1 AND og.ID IN (0{ObjectsGroupsIDList.TrimEnd(',')}) GROUP BY s.GoodID) s ON s.GoodID = g.ID";
                    sql += $" WHERE 1 = 1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    sql += $" {gStatus}";
                    sql += $" AND g.GroupID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LEN(g.Code) ASC, g.Code ASC";
                    break;
                case DatabaseTypes.MYSQL:
                    sql = $"SELECT ";
                    sql += $" g.ID AS [GoodID],";
                    sql += $" g.Code AS [Code],";
                    sql += $" g.Barcode1 AS [Barcode1],";
                    sql += $" g.Barcode2 AS [Barcode2],";
                    sql += $" g.Barcode3 AS [Barcode3],";
                    sql += $" g.Catalog1 AS [Catalog1],";
                    sql += $" g.Catalog2 AS [Catalog2],";
                    sql += $" g.Catalog3 AS [Catalog3],";
                    sql += $" g.Description AS [Description],";
                    sql += $" g.PriceOut1 AS [PriceOut1],";
                    sql += $" g.PriceOut2 AS [PriceOut2],";
                    sql += $" g.PriceOut3 AS [PriceOut3],";
                    sql += $" g.PriceOut4 AS [PriceOut4],";
                    sql += $" g.PriceOut5 AS [PriceOut5],";
                    sql += $" g.PriceOut6 AS [PriceOut6],";
                    sql += $" g.PriceOut7 AS [PriceOut7],";
                    sql += $" g.PriceOut8 AS [PriceOut8],";
                    sql += $" g.PriceOut9 AS [PriceOut9],";
                    sql += $" g.PriceOut10 AS [PriceOut10],";
                    sql += $" g.Ratio AS [Ratio], ";
                    sql += $" g.Name As [Name], ";
                    sql += $" g.Name2 AS [Name2],";
                    sql += $" g.Measure1 AS [Measure1],";
                    sql += $" g.MinQtty AS [MinQtty],";
                    sql += $" WCGoodID AS [WCGoodID],";
                    sql += $" WCGroupID AS [WCGroupID],";
                    sql += $" s.Qtty AS [Qtty]";
                    sql += $" FROM";
                    sql += $" goods g";
                    sql += $" LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID)";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, WCGoodID FROM WCProducts wcp WHERE wcp.SiteID = '{SiteID}') wcp ON g.ID = wcp.GoodID ";
                    sql +=
                    $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc WHERE wcc.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, SUM(s.Qtty) AS [Qtty] FROM store s LEFT JOIN objects obj ON obj.ID = s.ObjectID LEFT JOIN objectsgroups og ON ABS(og.ID) = ABS(obj.GroupID) WHERE 1=1 AND og.ID IN (0{ObjectsGroupsIDList.TrimEnd(',')}) GROUP BY s.GoodID) s ON s.GoodID = g.ID";
                    sql += $" WHERE 1 = 1 ";
                    sql += $" AND LENGTH(gg.Code) >= 3";
                    sql += $" {gStatus}";
                    sql += $" AND g.GroupID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LENGTH(g.Code) ASC, g.Code ASC";
                    break;
                default:
                    sql = $"SELECT ";
                    sql += $" g.ID AS [GoodID],";
                    sql += $" g.Code AS [Code],";
                    sql += $" g.Barcode1 AS [Barcode1],";
                    sql += $" g.Barcode2 AS [Barcode2],";
                    sql += $" g.Barcode3 AS [Barcode3],";
                    sql += $" g.Catalog1 AS [Catalog1],";
                    sql += $" g.Catalog2 AS [Catalog2],";
                    sql += $" g.Catalog3 AS [Catalog3],";
                    sql += $" g.Description AS [Description],";
                    sql += $" g.PriceOut1 AS [PriceOut1],";
                    sql += $" g.PriceOut2 AS [PriceOut2],";
                    sql += $" g.PriceOut3 AS [PriceOut3],";
                    sql += $" g.PriceOut4 AS [PriceOut4],";
                    sql += $" g.PriceOut5 AS [PriceOut5],";
                    sql += $" g.PriceOut6 AS [PriceOut6],";
                    sql += $" g.PriceOut7 AS [PriceOut7],";
                    sql += $" g.PriceOut8 AS [PriceOut8],";
                    sql += $" g.PriceOut9 AS [PriceOut9],";
                    sql += $" g.PriceOut10 AS [PriceOut10],";
                    sql += $" g.Ratio AS [Ratio],";
                    sql += $" g.Name As [Name], ";
                    sql += $" g.Name2 AS [Name2],";
                    sql += $" g.Measure1 AS [Measure1],";
                    sql += $" g.MinQtty AS [MinQtty],";
                    sql += $" WCGoodID AS [WCGoodID],";
                    sql += $" WCGroupID AS [WCGroupID],";
                    sql += $" s.Qtty AS [Qtty]";
                    sql += $" FROM";
                    sql += $" goods g";
                    sql += $" LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID)";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, WCGoodID FROM WCProducts wcp WHERE wcp.SiteID = '{SiteID}') wcp ON g.ID = wcp.GoodID ";
                    sql +=
                    $" LEFT JOIN (SELECT GroupID, WCGroupID FROM WCCategories wcc WHERE wcc.SiteID = '{SiteID}') wcc ON gg.ID = wcc.GroupID";
                    sql +=
                    $" LEFT JOIN (SELECT GoodID, SUM(s.Qtty) AS [Qtty] FROM store s LEFT JOIN objects obj ON obj.ID = s.ObjectID LEFT JOIN objectsgroups og ON ABS(og.ID) = ABS(obj.GroupID) WHERE 1=1 AND og.ID IN (0{ObjectsGroupsIDList.TrimEnd(',')}) GROUP BY s.GoodID) s ON s.GoodID = g.ID";
                    sql += $" WHERE 1 = 1 ";
                    sql += $" AND LEN(gg.Code) >= 3";
                    sql += $" {gStatus}";
                    sql += $" AND g.GroupID IN (0{GoodsGroupsIDList.TrimEnd(',')})";
                    sql += $" ORDER BY LEN(g.Code) ASC, g.Code ASC";
                    break;
            }

            // Always logged, whatever BoolOption0 says.
            LogRes(sql);
            dtGoods = GlobalData.WHPro.dbApp.ExecuteDataset(sql).Tables[0].Copy();
            dtGoods.TableName = "goods";
            listBatchProductsUpdate.Clear();
            try
            {
                foreach (DataRow good in dtGoods.Rows)
                {
                    Application.DoEvents();
                    // An unmapped good has a null WCGoodID from the left join.
                    if (good["WCGoodID"] == DBNull.Value)
                    {
                        // An unmapped good in an unmapped group cannot be given a category, so it
                        // is only reported.
                        if (good["WCGroupID"] == DBNull.Value)
                        {
                            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"[Warning] WCGroupID is null: WCGoodID: {good["WCGoodID"]}");
                        }
                        else
                        {
                            ProductModel p = new ProductModel
                            {
                                Name = good["Name2"].ToString(),
                                type = "simple",
                                regular_price = good["PriceOut2"].ToString(),
                                @virtual = false,
                                description = good["Description"].ToString(),
                                short_description = good["Description"].ToString(),
                                weight = Convert.ToString(good["Ratio"], CultureInfo.InvariantCulture),
                                tax_status = "taxable",
                                catalog_visibility = "visible",
                                reviews_allowed = true
                            };
                            // The SKU comes from the field chosen in GoodsIDField, the same field
                            // GetGoodID searches when mapping site products back.
                            switch (GoodsIDField)
                            {
                                case GoodIDFields.GoodID:
                                    p.sku = good["GoodID"].ToString();
                                    break;
                                case GoodIDFields.Code:
                                    p.sku = good["Code"].ToString();
                                    break;
                                case GoodIDFields.Barcode1:
                                    p.sku = good["Barcode1"].ToString();
                                    break;
                                case GoodIDFields.Barcode2:
                                    p.sku = good["Barcode2"].ToString();
                                    break;
                                case GoodIDFields.Barcode3:
                                    p.sku = good["Barcode3"].ToString();
                                    break;
                                case GoodIDFields.Catalog1:
                                    p.sku = good["Catalog1"].ToString();
                                    break;
                                case GoodIDFields.Catalog2:
                                    p.sku = good["Catalog2"].ToString();
                                    break;
                                case GoodIDFields.Catalog3:
                                    p.sku = good["Catalog3"].ToString();
                                    break;
                                case GoodIDFields.Description:
                                    p.sku = good["Description"].ToString();
                                    break;
                                default:
                                    p.sku = good["Code"].ToString();
                                    break;
                            }
                            // The regular price is the column named by MIPrice1. The sale price
                            // equals it unless MIPrice names another column holding a non-zero
                            // value; that column must hold a double for the cast.
                            p.regular_price = Convert.ToString(good[MIPrice1.ToString()], CultureInfo.InvariantCulture);
                            p.sale_price = p.regular_price;
                            if (MIPrice != MIPrice1 && (double)good[MIPrice.ToString()] != 0)
                            {
                                p.sale_price = Convert.ToString(good[MIPrice.ToString()], CultureInfo.InvariantCulture);
                            }
                            p.manage_stock = true;
                            double qty = 0d;
                            // The quantity is truncated and kept at 0 or above: 3.7 gives 3, -2
                            // gives 0, and a null Qtty gives 0 through TryParse. Stock status
                            // follows, instock above 0.
                            double.TryParse(good["Qtty"].ToString(), out qty);
                            p.stock_quantity = Math.Max((int)qty, 0);
                            p.stock_quantity = p.stock_quantity > 0 ? p.stock_quantity : 0;
                            p.stock_status = p.stock_quantity > 0 ? "instock" : "outofstock";
                            p.backorders = "notify";
                            // With BoolOption5, backorders are allowed only when the stock is
                            // zero; without it the product gets notify.
                            if (BoolOption5)
                                p.backorders = p.stock_quantity == 0 ? "yes" : "no";
                            var categories = new CategoryIDsModel();
                            var categoryList = new List<CategoryIDsModel>();
                            categories.ID = int.Parse(good["WCGroupID"].ToString());
                            categoryList.Add(categories);
                            p.categories = categoryList;
                            p.status = newitemStatus;
                            // A server name containing nostockmanagement publishes the product as
                            // in stock with a quantity of 1000, whatever the data.
                            if (ServerName.ToLower().Contains("nostockmanagement"))
                            {
                                p.status = "publish";
                                p.stock_status = "instock";
                                p.stock_quantity = 1000;
                            }
                            // Products are created only when Products is ticked; otherwise
                            // unmapped goods are skipped.
                            if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("Products")))
                            {
                                this.LogReq(p, wc.Settings);
                                m_ClientResponse = wc.CreateNewProduct(p);
                                this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                                // A 400 with product_invalid_sku carries the ID of the product
                                // already using this SKU, which is then mapped to this good.
                                if (m_ClientResponse.StatusCode == HttpStatusCode.BadRequest)
                                {
                                    ErrorMessageModel rawError = JsonHelper.ToClass<ErrorMessageModel>(m_ClientResponse.RawResponse);
                                    if (rawError.code == "product_invalid_sku")
                                    {
                                        good["WCGoodID"] = rawError.data.resource_id;
                                    }
                                }
                                if (m_ClientResponse.StatusCode == HttpStatusCode.Created)
                                {
                                    ProductModel postedProduct = JsonHelper.ToClass<ProductModel>(m_ClientResponse.RawResponse);
                                    good["WCGoodID"] = postedProduct.ID;
                                }
                                dtGoods.AcceptChanges();
                                // RecordProductID rethrows on a duplicate, which ends the method
                                // with false through the catch below.
                                if (good["WCGoodID"] != DBNull.Value)
                                    RecordProductID((int)good["GoodID"], (int)good["WCGoodID"]);
                            }
                        }
                    }
                    else
                    {
                        // Mapped goods: each ticked label adds one field to the update, and
                        // unticked fields stay unset in the batch entry.
                        Application.DoEvents();
                        BatchProductUpdateModel p = new BatchProductUpdateModel
                        {
                            ID = int.Parse(good["WCGoodID"].ToString())
                        };
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("ProductName")))
                        {
                            p.name = good["Name2"].ToString();
                        }
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("ProductCategory")))
                        {
                            var categories = new CategoryIDsModel();
                            categories.ID = int.Parse(good["WCGroupID"].ToString());
                            p.categories = new List<CategoryIDsModel>
                            {
                                categories
                            };
                        }
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("ProductDescription")))
                        {
                            p.description = good["Description"].ToString();
                            p.short_description = good["Description"].ToString();
                        }
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("ProductPrice")))
                        {
                            p.regular_price = Convert.ToString(good[MIPrice1.ToString()], CultureInfo.InvariantCulture);

                            if (MIPrice != MIPrice1 && (double)good[MIPrice.ToString()] != 0)
                            {
                                p.sale_price = Convert.ToString(good[MIPrice.ToString()], CultureInfo.InvariantCulture);
                            }
                        }
                        if (DocumentTypesList.Contains(GlobalData.GlobalTranslateManager[ToString()].Localize("ProductQuantity")))
                        {
                            double qty = 0d;
                            double.TryParse(good["Qtty"].ToString(), out qty);
                            // Unlike creation, the quantity is not kept at 0 or above here, so a
                            // negative stock sum is sent and marks the product outofstock.
                            p.stock_quantity = (int)qty;
                            p.stock_status = p.stock_quantity > 0 ? "instock" : "outofstock";
                        }
                        if (ServerName.ToLower().Contains("nostockmanagement"))
                        {
                            p.stock_status = "instock";
                            p.stock_quantity = 1000;
                        }
                        // With BoolOption1 the status is sent again, so a product that an earlier
                        // HideUnsynchronized set to draft gets newitemStatus back.
                        if (BoolOption1)
                        {
                            p.status = newitemStatus;
                        }
                        listBatchProductsUpdate.Add(p);
                    }

                }

                return true;
            }

            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// Sends listBatchProductsUpdate in chunks of batchSize and records every queued ID in
        /// syncedItemsList for HideUnsynchronized. A failed chunk is retried once; a second failure
        /// or an exception during the retry returns false and leaves later chunks unsent.
        /// </summary>
        private bool BatchUpdateItems(ref WCClient wc)
        {
            try
            {
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"listBatchProductsUpdate.Count = {listBatchProductsUpdate.Count}", true);
                var batch = new BatchListModel<BatchProductUpdateModel>
                {
                    update = new List<BatchProductUpdateModel>()
                };
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BatchUpdate products");
                int all = listBatchProductsUpdate.Count;
                for (int i = 1; i <= all; i++)
                {
                    // IDs are recorded as they are queued. A failed chunk ends the pass before
                    // HideUnsynchronized could read them.
                    syncedItemsList.Add(listBatchProductsUpdate[i - 1].ID);
                    batch.update.Add(listBatchProductsUpdate[i - 1]);
                    Application.DoEvents();

                    // A chunk is sent when it is full or the last item was added: 120 items with
                    // batchSize 50 send 50, 50 and 20. An empty list sends nothing and returns
                    // true.
                    if (i % batchSize == 0 | i == all)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"BatchUpdateItems {i}/{all}");
                        this.LogReq(batch, wc.Settings);
                        m_ClientResponse = wc.BatchUpdateProducts(batch);
                        if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                        {
                            LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        }
                        else
                        {
                            try
                            {
                                this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Attention);
                                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". Second try");
                                m_ClientResponse = wc.BatchUpdateProducts(batch);
                                if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                                {
                                    LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                                }
                                else
                                {
                                    this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                    return false;
                                }
                            }
                            catch (Exception)
                            {
                                if (m_ClientResponse != null)
                                {
                                    _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". No more tries");
                                    this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                }
                                return false;
                            }
                        }
                        Application.DoEvents();

                        // A new batch object starts the next chunk.
                        batch = new BatchListModel<BatchProductUpdateModel>
                        {
                            update = new List<BatchProductUpdateModel>()
                        };
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Downloads the site's products again, 25 per page. For each product with variations, it
        /// sends the queued updates whose IDs are among that product's variation IDs through the
        /// variation endpoint of that parent. listBatchProductsUpdate is cleared on success and on
        /// failure, so BatchUpdateItems must have used it first.
        /// </summary>
        private bool BatchUpdateVariations(ref WCClient wc)
        {
            int startPage = 1, totalPages = 1;
            var tmpList = new List<ProductModel>();
            var flatList = new List<ProductModel>();
            this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Batch update variations. Loading variations list");
            try
            {
                // A numeric TotalPages on the first page decides how many more pages are fetched.
                m_ClientResponse = wc.GetProducts(startPage, 25);
                if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                {
                    tmpList = JsonHelper.ToClass<List<ProductModel>>(m_ClientResponse.RawResponse);
                }
                if (Regex.IsMatch(m_ClientResponse.TotalPages, @"^\d+$"))
                    totalPages = int.Parse(m_ClientResponse.TotalPages);
                if (totalPages > 1)
                {
                    startPage++;
                    while (startPage <= totalPages)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Getting page {startPage} from {totalPages}");
                        flatList = new List<ProductModel>();
                        m_ClientResponse = wc.GetProducts(startPage, 25);
                        this.LogRes(this.m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.LogEntry);
                        if (m_ClientResponse.StatusCode == HttpStatusCode.OK)
                        {
                            flatList = JsonHelper.ToClass<List<ProductModel>>(m_ClientResponse.RawResponse);
                        }
                        if (flatList.Count > 0)
                        {
                            Application.DoEvents();
                            tmpList.AddRange(flatList);
                        }
                        startPage++;
                    }
                }
                flatList = new List<ProductModel>();
                flatList.AddRange(tmpList);
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Updating variations");
                foreach (ProductModel p in flatList)
                {
                    if (p.variations.Count != 0)
                    {
                        BatchListModel<BatchProductUpdateModel> batch = new BatchListModel<BatchProductUpdateModel>
                        {
                            update = new List<BatchProductUpdateModel>()
                        };
                        // Only variations that have a queued entry from ExportItems are sent.
                        foreach (int variationID in p.variations)
                        {
                            Application.DoEvents();
                            // The queued entry carries the WCGoodID recorded for a local good,
                            // which matches the variation ID when the good was mapped to a
                            // variation.
                            BatchProductUpdateModel update = this.listBatchProductsUpdate.Find(item => item.ID == variationID);
                            if (update != null)
                            {
                                batch.update.Add(update);
                            }
                        }
                        if (batch.update.Count > 0)
                        {
                            wc.BatchUpdateVariation(batch, p.ID);
                        }
                    }
                }
                // ExportItems also clears this list before filling it, so each pass starts empty.
                this.listBatchProductsUpdate.Clear();
                return true;
            }

            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.ToString());
                this.listBatchProductsUpdate.Clear();
                return false;
            }
        }

        /// <summary>
        /// Chunks listBatchCategoriesUpdate the same way BatchUpdateItems chunks products, with one
        /// retry per failed chunk. The category IDs it adds to syncedItemsList are cleared again in
        /// StartTask before the products are sent.
        /// </summary>
        private bool BatchUpdateCategories(ref WCClient wc)
        {
            try
            {
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"listBatchCategoriesUpdate.Count = {listBatchCategoriesUpdate.Count}", true);
                var batch = new BatchListModel<BatchCategoryUpdateModel>
                {
                    update = new List<BatchCategoryUpdateModel>()
                };
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BatchUpdate categories");
                int all = listBatchCategoriesUpdate.Count;
                for (int i = 1; i <= all; i++)
                {
                    // These IDs are dropped in StartTask right after this method returns true.
                    syncedItemsList.Add(listBatchCategoriesUpdate[i - 1].ID);
                    batch.update.Add(listBatchCategoriesUpdate[i - 1]);
                    Application.DoEvents();

                    if (i % batchSize == 0 | i == all)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"BatchUpdateCategories {i}/{all}");

                        // The request body is always logged here, not only with BoolOption0.
                        LogRes(JsonConvert.SerializeObject(batch, Formatting.None, wc.Settings).ToString());
                        m_ClientResponse = wc.BatchUpdateCategories(batch);
                        if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
                        {
                            try
                            {
                                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". Second try");
                                LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                m_ClientResponse = wc.BatchUpdateCategories(batch);
                                if (m_ClientResponse.StatusCode != HttpStatusCode.OK) { return false; }
                            }
                            catch (Exception)
                            {
                                if (m_ClientResponse != null)
                                {
                                    this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". No more tries");
                                    LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                }
                                return false;
                            }
                        }
                        Application.DoEvents();
                        batch = new BatchListModel<BatchCategoryUpdateModel>
                        {
                            update = new List<BatchCategoryUpdateModel>()
                        };
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// Sets to draft every downloaded site product or variation whose ID was not sent in this
        /// pass's product batches. GetAllItems must have refreshed downloadedProductsList after
        /// BatchUpdateItems filled syncedItemsList; both lists are emptied at the end. For example,
        /// 300 downloaded and 280 synced leave 20, sent as one chunk with batchSize 50.
        /// </summary>
        private bool HideUnsynchronized(ref WCClient wc)
        {
            try
            {
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"syncedItemsList.Count = {syncedItemsList.Count}", true);
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"downloadedProductsList.Count = {downloadedProductsList.Count}", true);
                // What is left after this removal is exactly the set of site items this pass did
                // not touch.
                downloadedProductsList.RemoveAll(d => syncedItemsList.Any(s => s == d.ID));
                var batch = new BatchListModel<BatchProductUpdateModel>
                {
                    update = new List<BatchProductUpdateModel>()
                };
                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "Batch hide products");
                int all = downloadedProductsList.Count;
                for (int i = 1; i <= all; i++)
                {
                    // Each entry changes only the status.
                    batch.update.Add(new BatchProductUpdateModel
                    {
                        ID = downloadedProductsList[i - 1].ID,
                        status = "draft"
                    });
                    Application.DoEvents();
                    if (i % batchSize == 0 | i == all)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"Batch hide {i}/{all}");
                        this.LogRes(JsonConvert.SerializeObject(batch, Formatting.None, wc.Settings).ToString());
                        m_ClientResponse = wc.BatchUpdateProducts(batch);
                        if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
                        {
                            try
                            {
                                this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". Second try");
                                this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                m_ClientResponse = wc.BatchUpdateProducts(batch);
                                if (m_ClientResponse.StatusCode != HttpStatusCode.OK) { return false; }
                            }
                            catch (Exception)
                            {
                                if (m_ClientResponse != null)
                                {
                                    this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, "BATCHUPDATE ERROR! Status = " + m_ClientResponse.StatusDescription + ". No more tries");
                                    this.LogRes(m_ClientResponse, TelbebexUtilityCenter.Managers.MessageType.Error);
                                }
                                return false;
                            }
                        }
                        Application.DoEvents();
                        batch = new BatchListModel<BatchProductUpdateModel>
                        {
                            update = new List<BatchProductUpdateModel>()
                        };
                    }
                }
                // Both lists are emptied only after all chunks succeeded; an early return leaves
                // them as they are.
                downloadedProductsList.Clear();
                syncedItemsList.Clear();
            }

            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Prints a receipt for the rows of operation0 and saves the operation only after the print
        /// is confirmed, then stores the print's number with it. Returns false when no printer
        /// device is connected for ServerName or when printing or saving fails. For a Sale whose
        /// receipt is not printed, it clears the operation, stops the server and throws.
        /// </summary>
        private bool SUPTOReceiptPrinted(ref operations operation0)
        {
            bool Result;
            if (!GlobalData.CheckPrinterDeviceIsConnected(ServerName))
            {
                Result = false;
            }
            else
            {
                GlobalData.MarkForDelete(ServerName);
                TelbebexUtilityCenter.Receipt r = new TelbebexUtilityCenter.Receipt
                {
                    ReceiptType = MIReceiptType.SaleOperReceipt,
                    CreatorID = ServerName
                };
                foreach (DataRow dataRow in operation0.OperationTable.Rows)
                {
                    // Rows with zero quantity stay off the receipt.
                    if (decimal.Parse(dataRow["Quantity"].ToString()) != decimal.Zero)
                    {
                        ReceiptItem ri = new ReceiptItem();
                        ri.Name = dataRow["Name"].ToString();
                        ri.Price = decimal.Parse(dataRow["PriceOut"].ToString());
                        ri.Quantity = decimal.Parse(dataRow["Quantity"].ToString());
                        ri.TaxNumber = GetVATGroupCodeByID(int.Parse(dataRow["GoodID"].ToString()));
                        // VATValue is multiplied by 100, so 0.2 gives 20.
                        ri.TaxValue = decimal.Parse(dataRow["VATValue"].ToString()) * 100;
                        r.ReceiptItems.Add(ri);
                    }
                }
                // A receipt is queued only when at least one row has a quantity.
                if (r.ReceiptItems.Count > 0) GlobalData.AddReceipt(r);

                // An Order marks the receipt WasPrinted and a Sale marks it Printed before the
                // check; any other operation type gives false.
                switch (operation0.OperType)
                {
                    case TOperType.Order:
                        r.Status = ReceiptStatus.WasPrinted;
                        // Two short pauses with DoEvents between them let pending messages run
                        // before ReceiptIsPrinted is checked.
                        Thread.Sleep(300);
                        Application.DoEvents();
                        Thread.Sleep(300);
                        if (GlobalData.ReceiptIsPrinted(ref r))
                        {
                            // The number is kept in m_UniqueSaleNumber so SaveOperation can add it
                            // to the success message.
                            m_UniqueSaleNumber = r.USN.USNString;
                            if (operation0.Save(true))
                            {
                                r.USN.SaveUniqueSaleNumberIntoECRReceipts(operation0);
                                r.Status = ReceiptStatus.LoggedIntoDBMS;
                                Result = true;
                            }
                            else
                            {
                                Result = false;
                            }
                        }
                        else
                        {
                            Result = false;
                        }
                        break;
                    case TOperType.Sale:
                        r.Status = ReceiptStatus.Printed;
                        Thread.Sleep(300);
                        Application.DoEvents();
                        Thread.Sleep(300);
                        if (GlobalData.ReceiptIsPrinted(ref r))
                        {
                            m_UniqueSaleNumber = r.USN.USNString;
                            if (operation0.Save(true))
                            {
                                r.USN.SaveUniqueSaleNumberIntoECRReceipts(operation0);
                                r.Status = ReceiptStatus.LoggedIntoDBMS;
                                Result = true;
                            }
                            else
                            {
                                r.Status = ReceiptStatus.LoggedIntoDBMS;
                                Result = false;
                            }
                        }
                        else
                        {
                            if (r != null) r.Status = ReceiptStatus.LoggedIntoDBMS;
                            operation0.ClearOperation();
                            ServerMessage = GlobalData.TranslateManager.Localize("ErrorPrintingReceipt");
                            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                            StopWorking();
                            throw new Exception(ServerMessage);
                        }
                        break;
                    default:
                        Result = false;
                        break;
                }
            }
            return Result;
        }

        /// <summary>
        /// Finds the good, then its VAT group, and returns that group's code as a number; any
        /// failure, including a non-numeric code, gives 1.
        /// </summary>
        private int GetVATGroupCodeByID(int GoodID)
        {
            try
            {
                GlobalData.WHPro.goods.Find(GoodID);
                GlobalData.WHPro.vatgroups.Find((long)GlobalData.WHPro.goods.Good.VATGroupID);
                return int.Parse(GlobalData.WHPro.vatgroups.VATGroup.Code);
            }
            catch { return 1; }
        }

        /// <summary>
        /// Writes text to the log's HTML area every time, whatever BoolOption0 says.
        /// </summary>
        private void LogRes(string res, TelbebexUtilityCenter.Managers.MessageType messageType = TelbebexUtilityCenter.Managers.MessageType.LogEntry)
        {
            _serverLogManager.WriteHtmlArea(messageType, res);
        }

        /// <summary>
        /// Logs the outgoing model as JSON with the client's serializer settings, only when
        /// BoolOption0 is on.
        /// </summary>
        private void LogReq<T>(T model, JsonSerializerSettings settings, TelbebexUtilityCenter.Managers.MessageType messageType = TelbebexUtilityCenter.Managers.MessageType.LogEntry)
        {
            if (BoolOption0)
            {
                _serverLogManager.WriteHtmlArea(messageType, JsonConvert.SerializeObject(model, settings).ToString());
            }
        }

        /// <summary>
        /// Logs URL, method, request body, status code and raw response, only when BoolOption0 is
        /// on.
        /// </summary>
        private void LogRes(Response clientResponse, TelbebexUtilityCenter.Managers.MessageType messageType = TelbebexUtilityCenter.Managers.MessageType.LogEntry)
        {
            if (BoolOption0)
            {
                var sb = new StringBuilder();
                sb.AppendLine("URL: " + clientResponse.URL);
                sb.AppendLine("Method: " + clientResponse.Method);
                sb.AppendLine("RequestBody: " + clientResponse.RequestBody);
                sb.AppendLine("StatusCode: " + clientResponse.StatusCode.ToString());
                // Regex.Unescape turns escape sequences in the JSON, such as \n, back into
                // characters for reading.
                sb.AppendLine("RawResponse: " + Regex.Unescape(clientResponse.RawResponse));
                sb.AppendLine();
                _serverLogManager.WriteHtmlArea(messageType, sb.ToString());
            }
        }

        /// <summary>
        /// Adds the mapping from local group to site category for the current SiteID. WCCategories
        /// is unique on GroupID and SiteID, so mapping one group twice for the same shop fails.
        /// </summary>
        private void RecordGroupID(int GroupID, int WCGroupID)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO WCCategories (GroupID, WCGroupID, SiteID) VALUES ({GroupID},{WCGroupID}, '{SiteID}')");
        }

        /// <summary>
        /// WCProducts is unique on GoodID and SiteID, so a good maps to one site product per shop.
        /// A second insert is logged as a duplicated SKU and rethrown to the caller.
        /// </summary>
        private void RecordProductID(int GoodID, int WCGoodID)
        {
            try
            {
                GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO WCProducts (GoodID, WCGoodID, SiteID) VALUES ({GoodID},{WCGoodID}, '{SiteID}')");
            }
            catch (Exception)
            {                

                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"Duplicated SKU: GoodID: {GoodID}, WCGoodID: {WCGoodID}");
                throw;
            }
        }

        /// <summary>
        /// Creates WCCategories, WCProducts and WCOrders when the probe finds them missing. Access,
        /// MySQL and the default branch count the WCCategories rows plus one, which is at least 1
        /// when the table exists; SQL Server reads the table's object ID. A failing probe gives -1,
        /// which leads to creation, and any failure during creation is only logged.
        /// </summary>
        private void InitTables()
        {
            try
            {
                int initVal;
                try
                {
                    switch (GlobalData.WHPro.dbApp.DatabaseType)
                    {
                        case DatabaseTypes.ACCESS: initVal = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT COUNT(GroupID) + 1 FROM WCCategories").ToString()); break;
                        case DatabaseTypes.MSSQLSERVER: initVal = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ISNULL(Object_ID,-1) FROM sys.objects WHERE Type = 'u' AND Name = 'WCCategories'").ToString()); break;
                        case DatabaseTypes.MYSQL: initVal = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT COUNT(GroupID) + 1 FROM WCCategories").ToString()); break;
                        default: initVal = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT COUNT(GroupID) + 1 FROM WCCategories").ToString()); break;
                    }
                }
                catch { initVal = -1; }
                // 0 is treated as missing too.
                if (initVal == 0) initVal = -1;
                if (initVal == -1)
                {
                    switch (GlobalData.WHPro.dbApp.DatabaseType)
                    {
                        case DatabaseTypes.ACCESS:
                            // Each table keys a row by the local ID, or by the site order ID,
                            // together with SiteID, so one database can serve several shops.
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCCategories ([GroupID] integer NOT NULL, [WCGroupID] integer NOT NULL, [SiteID] varchar(255) NOT NULL, CONSTRAINT [PK_WCCategoriesRealtions] UNIQUE ([GroupID], [SiteID]));");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCProducts ([GoodID] integer NOT NULL, [WCGoodID] integer NOT NULL, [SiteID] varchar(255) NOT NULL, CONSTRAINT [PK_WCProductsRealtions] UNIQUE ([GoodID], [SiteID]));");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCOrders ([MainDBAcct] integer, [WCOrderID] integer NOT NULL, [SiteID] varchar(255) NOT NULL, CONSTRAINT [PK_WCOrders] UNIQUE ([WCOrderID], [SiteID]));");
                            break;
                        case DatabaseTypes.MSSQLSERVER:
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCCategories ([GroupID] [int] NOT NULL, [WCGroupID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCCategoriesRealtions] PRIMARY KEY CLUSTERED ([GroupID] ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCProducts ([GoodID] [int] NOT NULL, [WCGoodID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCProductsRealtions] PRIMARY KEY CLUSTERED ([GoodID] ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCOrders ([MainDBAcct] [int], [WCOrderID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCOrders] PRIMARY KEY CLUSTERED (WCOrderID ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            break;
                        case DatabaseTypes.MYSQL:
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCCategories (GroupID integer NOT NULL, WCGroupID integer NOT NULL, SiteID varchar(255) NOT NULL, PRIMARY KEY (GroupID, SiteID));");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCProducts (GoodID integer NOT NULL, WCGoodID integer NOT NULL, SiteID varchar(255) NOT NULL, PRIMARY KEY (GoodID, SiteID));");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCOrders (MainDBAcct integer, WCOrderID integer NOT NULL, SiteID varchar(255) NOT NULL, PRIMARY KEY (WCOrderID, SiteID));");
                            break;
                        default:
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCCategories ([GroupID] [int] NOT NULL, [WCGroupID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCCategoriesRealtions] PRIMARY KEY CLUSTERED ([GroupID] ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCProducts ([GoodID] [int] NOT NULL, [WCGoodID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCProductsRealtions] PRIMARY KEY CLUSTERED ([GoodID] ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE WCOrders ([MainDBAcct] [int], [WCOrderID] [int] NOT NULL, [SiteID] [nvarchar](255) NOT NULL CONSTRAINT [PK_WCOrders] PRIMARY KEY CLUSTERED (WCOrderID ASC, SiteID ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]");
                            break;
                    }
                    _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Good, $"{_translateManager.GetTranslate("strCreatedServiceTables")}");
                }
            }
            catch (Exception ex)
            {
                _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Error, ex.ToString());
            }
        }

        /// <summary>
        /// Saves one order unless WCOrders already has it for this SiteID, in which case it counts
        /// as done. Returns true only for an existing order or a Success result; every other result
        /// is logged with its reason and gives false.
        /// </summary>
        private bool ImportDocument(OrderModel o)
        {
            // Only the first run of digits is kept, so WC-1024 becomes 1024. That number is both
            // the key in WCOrders and the number written in notes.
            o.number = Regex.Match(o.number, @"\d+").Value;
            if (CheckExistingOperation(int.Parse(o.number)))
            {
                return true;
            }
            // SaveOperation returns a single entry, so this loop body runs once.
            foreach (KeyValuePair<EImportResult, string> result in SaveOperation(o))
            {
                switch (result.Key)
                {
                    case EImportResult.Success:
                        Application.DoEvents();
                        _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.Good, $"{_translateManager.GetTranslate("strSuccessfulImport")} [{result.Value}]");
                        return true;
                    case EImportResult.LocationNotFound:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strLocationNotFound")} [{o.number}]: {result.Value}");
                        break;
                    case EImportResult.PartnerNotFound:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strPartnerNotFound")} [{o.number}]: {result.Value}");
                        break;
                    case EImportResult.UserNotFound:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strUserNotFound")} [{o.number}]: {result.Value}");
                        break;
                    case EImportResult.ItemNotFound:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strItemNotFound")} [{o.number}]: {result.Value}");
                        break;
                    case EImportResult.OperationNotSaved:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strErrorDuringSavingOperation")} [{o.number}]: {result.Value}");
                        break;
                    case EImportResult.Unknown:
                    default:
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"{_translateManager.GetTranslate("strUnknownError")} [{o.number}]: {result.Value}");
                        break;
                }
            }
            return false;
        }

        /// <summary>
        /// Проверка за съществуващ документ, базиран на външен(WooCommerce) номер документа
        /// </summary>
        /// <param name="Acct">WooCommerce документ номер</param>
        /// <returns></returns>
        private bool CheckExistingOperation(int Acct)
        {
            // MAX(1) over the matching rows is 1 when any row exists and null otherwise, and each
            // dialect turns the null into 0. A failing query gives false, so the order is then
            // saved again.
            try
            {
                string res = string.Empty;
                switch (GlobalData.WHPro.dbApp.DatabaseType)
                {
                    case DatabaseTypes.ACCESS:
                        // Access has no ISNULL of this form, so IIF chooses between MAX(1) and 0.
                        res = GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT IIF(MAX(1),MAX(1),0) FROM WCOrders o WHERE WCOrderID = {Acct} AND SiteID = '{SiteID}'").ToString();
                        if (res == string.Empty)
                            res = "0";
                        return res == "1";
                    case DatabaseTypes.MSSQLSERVER:
                        res = GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT ISNULL(MAX(1),0) FROM WCOrders o WHERE WCOrderID = {Acct} AND SiteID = '{SiteID}'").ToString();
                        if (res == string.Empty)
                            res = "0";
                        return res == "1";
                    case DatabaseTypes.MYSQL:
                        res = GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT IFNULL(MAX(1),0) FROM WCOrders o WHERE WCOrderID = {Acct} AND SiteID = '{SiteID}'").ToString();
                        if (res == string.Empty)
                            res = "0";
                        return res == "1";
                    default:
                        res = GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT ISNULL(MAX(1),0) FROM WCOrders o WHERE WCOrderID = {Acct} AND SiteID = '{SiteID}'").ToString();
                        if (res == string.Empty)
                            res = "0";
                        return res == "1";
                }
            }
            catch(Exception exception)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Builds and saves a local document for one order. It finds the object by ServerObject,
        /// finds or creates the partner from the billing data, requires user 1, maps each line item
        /// to a local good, optionally adds shipping, then validates and saves either directly or
        /// through SUPTOReceiptPrinted. The result is a one-entry dictionary whose key is the
        /// outcome and whose value is the detail for the log.
        /// </summary>
        internal IDictionary<EImportResult, string> SaveOperation(OrderModel o)
        {
            int operType;
            // DocumentType Sale gives 2 and anything else 19, which GetWarehouseProOperation turns
            // into a Sale or an Order.
            switch (DocumentType)
            {
                case MIOperation.Sale:
                    operType = 2;
                    break;
                case MIOperation.Order:
                    operType = 19;
                    break;
                default: operType = 19; break;
            }
            var operation = this.GetWarehouseProOperation(operType);
            // Objects are reloaded before QuickFind looks up ServerObject.
            GlobalData.WHPro.objects.Load();

            if (GlobalData.WHPro.objects.QuickFind(ServerObject) != INomenclature.SearchResultsType.Found)
            {
                return new Dictionary<EImportResult, string> { { EImportResult.LocationNotFound, ObjectID.ToString() } };
            }
            // GetPartnerID leaves the found or added partner in GlobalData.WHPro.partners.Partner,
            // which is read next; ID 0 means neither the lookup nor the creation produced one.
            this.GetPartnerID(o.billing);
            if (GlobalData.WHPro.partners.Partner.ID == 0)
            {
                return new Dictionary<EImportResult, string> { { EImportResult.PartnerNotFound, o.billing.email } };
            }
            // User 1 is the operator of every imported document.
            GlobalData.WHPro.users.Load((long)1);
            if (GlobalData.WHPro.users.Find((long)1) != INomenclature.SearchResultsType.Found)
            {
                return new Dictionary<EImportResult, string> { { EImportResult.UserNotFound, "1" } };
            }
            GlobalData.WHPro.goods.Load((long)GlobalData.WHPro.objects.Object.ID, 0L);
            List<MiOperationItemModel> operationItems = new List<MiOperationItemModel>();
            foreach (OrderItemsModel item in o.line_items)
            {
                MiOperationItemModel operationItem = new MiOperationItemModel
                {
                    sku = item.sku,
                    name = item.name,
                    price = double.Parse(item.price, CultureInfo.InvariantCulture),
                    quantity = (double)item.quantity,
                    PercentDiscount = 0
                };

                // A positive variation_id replaces the product ID as the site ID to match, so
                // variation lines map to their own goods.
                string ID = string.Empty + item.product_id;
                if (!string.IsNullOrEmpty(item.variation_id + string.Empty))
                {
                    if (item.variation_id > 0)
                    {
                        ID = string.Empty + item.variation_id;
                    }
                }
                // GetGoodID returns -1 only for an unmapped product with an empty SKU, and that
                // rejects the whole order.
                operationItem.GoodID = this.GetGoodID(ID, item.sku, item.name, double.Parse(item.price, CultureInfo.InvariantCulture));
                if (operationItem.GoodID == -1)
                {
                    return new Dictionary<EImportResult, string> { { EImportResult.ItemNotFound, $"Zero sku: {item.product_id}, Item name: {item.name}" } };
                }
                // A line's meta data may carry discount details. A percent discount replaces the
                // line price with OriginalPrice and sets the discount, so the document shows the
                // full price less the percentage; entries that fail to parse are logged and
                // skipped.
                foreach (MetaDataCollectionModel m in item.meta_data)
                {
                    try
                    {
                        MetaDataValueModel mValue = JsonHelper.ToClass<MetaDataValueModel>(m.value.ToString());
                        if (mValue != null && mValue.Details != null)
                        {
                            foreach (MetaDataValueDetailsModel d in mValue.Details)
                            {
                                if (d.DiscountType == "percent")
                                {
                                    operationItem.PercentDiscount = double.Parse(d.DiscountValue, CultureInfo.InvariantCulture);
                                    operationItem.price = mValue.OriginalPrice;
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.Message);
                    }
                }
                // A zero price with a quantity becomes a full discount on the unit subtotal: a
                // subtotal of 30.00 over 3 gives price 10 and a 100 % discount.
                if (operationItem.price == 0 && item.quantity != 0)
                {
                    operationItem.price = (double.Parse(item.subtotal, CultureInfo.InvariantCulture) / item.quantity);
                    operationItem.PercentDiscount = 100;
                }
                operationItems.Add(operationItem);
            }
            // With BoolOption4, a positive shipping_total becomes one extra row. The shipping good
            // is found or created by GetGoodID with DEFAULTGROUP as site ID and SKU; that ID
            // parses as a number, so a created good is recorded under site ID -1 and found
            // directly on later orders.
            if (BoolOption4 && double.Parse(o.shipping_total, CultureInfo.InvariantCulture) > 0)
            {
                MiOperationItemModel envelope = new MiOperationItemModel();
                if (GlobalData.WHPro.goods.Find((long)this.GetGoodID(DEFAULTGROUP, DEFAULTGROUP, "shipping")) != INomenclature.SearchResultsType.Found)
                {
                    if (BoolOption3)
                    {
                        return new Dictionary<EImportResult, string> { { EImportResult.ItemNotFound, $"shipping" } };
                    }
                    else
                    {
                        // Without BoolOption3, a missing shipping good falls back to good ID 1.
                        envelope.GoodID = 1;
                    }
                }
                else
                {
                    envelope.GoodID = GlobalData.WHPro.goods.Good.ID;
                }

                envelope.sku = GlobalData.WHPro.goods.Good.Code;
                envelope.name = GlobalData.WHPro.goods.Good.Name;
                // shipping_total was checked to be positive above, so this is its parsed value,
                // for example 5.90 gives 5.9.
                envelope.price = double.Parse(o.shipping_total, CultureInfo.InvariantCulture) > 0 ? double.Parse(o.shipping_total, CultureInfo.InvariantCulture) : 0;
                envelope.quantity = 1;
                envelope.PercentDiscount = 0;
                operationItems.Add(envelope);
            }

            try
            {
                operation.ClearOperation();
                operation.PartnerID = GlobalData.WHPro.partners.Partner.ID;
                operation.ObjectID = GlobalData.WHPro.objects.Object.ID;
                operation.OperatorID = GlobalData.WHPro.users.User.ID;
                // The document date is the order's creation date without the time.
                operation.DocDate = DateTime.Parse(o.date_created).Date;
                foreach (MiOperationItemModel i in operationItems)
                {
                    GlobalData.WHPro.goods.Good = new TGood();
                    // A good that cannot be found either rejects the order (BoolOption3) or is
                    // replaced by the good QuickFind locates with 1.
                    if (GlobalData.WHPro.goods.Find((long)i.GoodID) != INomenclature.SearchResultsType.Found)
                    {
                        if (BoolOption3)
                        {
                            return new Dictionary<EImportResult, string> { { EImportResult.ItemNotFound, $"{i.name}" } };
                        }
                        else
                        {
                            GlobalData.WHPro.goods.QuickFind("1");
                        }
                    }

                    OperationData opdata = new OperationData();
                    double priceIn = GlobalData.WHPro.goods.Good.PriceIn;
                    // A non-positive price falls back to the good's PriceOut, and a zero quantity
                    // counts as 1.
                    double priceOut = i.price > 0 ? i.price : GlobalData.WHPro.goods.Good.PriceOut;
                    double qty = i.quantity == 0 ? 1 : i.quantity;
                    opdata.Location = GlobalData.WHPro.objects.Object.Name;
                    opdata.GoodID = GlobalData.WHPro.goods.Good.ID;
                    opdata.Code = GlobalData.WHPro.goods.Good.Code;
                    opdata.Barcode1 = GlobalData.WHPro.goods.Good.BarCode1;
                    opdata.Catalog1 = GlobalData.WHPro.goods.Good.Catalog1;
                    opdata.Name = GlobalData.WHPro.goods.Good.Name;
                    opdata.Measure = GlobalData.WHPro.goods.Good.Measure1;
                    opdata.Quantity = qty;
                    opdata.Discount = i.PercentDiscount;
                    opdata.PriceIn = priceIn;
                    opdata.PriceOut = priceOut;
                    opdata.VATValue = GlobalData.WHPro.goods.Good.VATValue;
                    opdata.CurrencyID = 1;
                    opdata.CurrencyRate = 1.0;
                    opdata.IsRecipe = GlobalData.WHPro.goods.Good.IsRecipe;
                    opdata.ProductionDate = DateTime.Today;
                    opdata.IsFixedPrice = false;
                    opdata.StoreQuantity = GlobalData.WHPro.goods.Good.Qtty;
                    opdata.EndDate = DateTime.Today;
                    opdata.Note = "WooCommerce Order #" + o.number;
                    operation.AddOperationRow(opdata);
                }

                if (operation.Options.HasPayment)
                {
                    operation.InitPayment(true, operation.GetSupposedNextAcct());
                    int count = checked(operation.Payment.PaymentTable.Rows.Count - 1);
                    operation.Payment.PaymentTable.Rows[count]["Qtty"] = (object)0;
                    operation.Payment.PaymentTable.Rows[count]["Type"] = (object)1;
                }
                if (!operation.Validate())
                {
                    return new Dictionary<EImportResult, string> { { EImportResult.OperationNotSaved, operation.InvalidData.Message.ToString() } };
                }
                else
                {
                    // Without SUPTO mode the operation is saved directly; with it, the save
                    // happens inside SUPTOReceiptPrinted after the receipt is confirmed.
                    if (!IsSUPTOModeEnabled)
                    {
                        if (operation.Save(true))
                        {
                            // LogAcct records the document number against the order number for
                            // this SiteID, which CheckExistingOperation finds on later passes.
                            this.LogAcct(operation.DocNumber, int.Parse(o.number));
                            return new Dictionary<EImportResult, string> { { EImportResult.Success, $"{o.number} {(m_UniqueSaleNumber.Length > 0 ? ". УНП: " + m_UniqueSaleNumber : "")}" } };
                        }
                    }
                    else
                    {
                        if (SUPTOReceiptPrinted(ref operation))
                        {
                            this.LogAcct(operation.DocNumber, int.Parse(o.number));
                            return new Dictionary<EImportResult, string> { { EImportResult.Success, $"{o.number} {(m_UniqueSaleNumber.Length > 0 ? ". УНП: " + m_UniqueSaleNumber : "")}" } };
                        }
                    }
                    // Reached only when the save did not succeed: it writes the order note into
                    // operations for this type and document number, and the method then reports
                    // Unknown with an empty detail.
                    GlobalData.WHPro.dbApp.ExecuteNonQuery($"UPDATE operations SET note ='WooCommerce Order #{o.number}' WHERE opertype = {(int)operation.OperType} and acct = {operation.DocNumber}");
                }
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.ToString());
                return new Dictionary<EImportResult, string> { { EImportResult.Unknown, ex.Message } };
            }

            return new Dictionary<EImportResult, string> { { EImportResult.Unknown, "" } };
        }

        /// <summary>
        /// Returns the local good for a site product, trying in turn an existing WCProducts mapping
        /// for WCID and SiteID, an unmapped good whose GoodsIDField value equals the SKU, and an
        /// unmapped good whose name matches the cleaned name. A match from the second or third step
        /// is recorded in WCProducts. With no match, a new good is created in the group mapped to
        /// WCGroupID, or -1, recorded and returned.
        /// </summary>
        private int GetGoodID(string WCID, string sku, string name, double price = 0.0, string WCGroupID = "")
        {
            // WCID is placed into the query without quotes, so it must be numeric text.
            DataSet dataSet1 = GlobalData.WHPro.dbApp.ExecuteDataset($"SELECT g.ID AS [GoodID] FROM goods g LEFT JOIN WCProducts wc ON wc.GoodID = g.ID WHERE wc.WCGoodID = {WCID} AND SiteID = '{SiteID}' ");
            if (dataSet1.Tables[0].Rows.Count == 0)
            {
                name = ClearName(name);
                // Only a product without a mapping needs a SKU; a blank one gives -1.
                if (sku == null || sku?.Trim() == string.Empty)
                {
                    _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Attention, $"[Warning] Item {name} (WCID {WCID}) was skipped because of it has empty SKU");
                    return -1;
                }
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"[Information] Item {name} (WCID {WCID}) not found in Telbebex database. Searching by SKU");
                string field;
                switch (GoodsIDField)
                {
                    // {{0}} in an interpolated string is a literal {0}, filled below by
                    // String.Format with the escaped SKU. The GoodID field is compared with LIKE.
                    case GoodIDFields.GoodID: field = $@"AND g.ID LIKE '{{0}}'"; break;
                    case GoodIDFields.Code: field = $@"AND g.Code = '{{0}}'"; break;
                    case GoodIDFields.Barcode1: field = $@"AND g.Barcode1 ='{{0}}'"; break;
                    case GoodIDFields.Barcode2: field = $@"AND g.Barcode2 ='{{0}}'"; break;
                    case GoodIDFields.Barcode3: field = $@"AND g.Barcode3 ='{{0}}'"; break;
                    case GoodIDFields.Catalog1: field = $@"AND g.Catalog1 ='{{0}}'"; break;
                    case GoodIDFields.Catalog2: field = $@"AND g.Catalog2 ='{{0}}'"; break;
                    case GoodIDFields.Catalog3: field = $@"AND g.Catalog3 ='{{0}}'"; break;
                    case GoodIDFields.Description: field = $@"AND g.Description ='{{0}}'"; break;
                    default: field = $@"AND g.Code = '{{0}}'"; break;
                }

                // g.ID > 1 leaves the goods with IDs 1 and below out of matching. Only goods
                // without a mapping are considered, and their joined SiteID is null, which the
                // ISNULL test lets through.
                dataSet1 = GlobalData.WHPro.dbApp.ExecuteDataset($"SELECT g.ID AS [GoodID] FROM goods g LEFT JOIN WCProducts wc ON wc.GoodID = g.ID WHERE 1=1 AND g.ID > 1 {String.Format(field, EscapeSql(sku))} AND wc.WCGoodID IS NULL AND ISNULL(SiteID, '{SiteID}') = '{SiteID}'");
                if (dataSet1.Tables[0].Rows.Count == 0)
                {
                    this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"[Information] SKU {sku} not found in database. Searching by NAME {name}");
                    // The name is compared with LIKE against the cleaned and escaped name.
                    dataSet1 = GlobalData.WHPro.dbApp.ExecuteDataset($@"SELECT g.ID AS [GoodID] FROM goods g LEFT JOIN WCProducts wc ON wc.GoodID = g.ID WHERE g.Name LIKE '{EscapeSql(name)}' AND g.ID > 1 AND wc.WCGoodID IS NULL AND ISNULL(SiteID, '{SiteID}') = '{SiteID}'");
                    if (dataSet1.Tables[0].Rows.Count > 0)
                    {
                        this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"[Information] Found GoodID {(int)dataSet1.Tables[0].Rows[0]["GoodID"]} by NAME '{name}'. Recording to WCProducts");
                        // int.Parse(WCID) needs a numeric site ID here. The recorded mapping lets
                        // the first query find this good on later calls.
                        RecordProductID((int)dataSet1.Tables[0].Rows[0]["GoodID"], int.Parse(WCID));
                    }
                }
                else
                {
                    this._serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"[Information] Found GoodID {(int)dataSet1.Tables[0].Rows[0]["GoodID"]} by SKU '{sku}'. Recording to WCProducts");
                    RecordProductID((int)dataSet1.Tables[0].Rows[0]["GoodID"], int.Parse(WCID));
                }
            }
            if (dataSet1.Tables[0].Rows.Count > 0)
            {
                return (int)dataSet1.Tables[0].Rows[0]["GoodID"];
            }
            int groupID = -1;
            // An empty WCGroupID skips the group lookup and leaves groupID at -1.
            if (WCGroupID != string.Empty)
            {
                dataSet1 = GlobalData.WHPro.dbApp.ExecuteDataset($"SELECT gg.ID AS [GroupID] FROM goodsgroups gg LEFT JOIN WCCategories wc ON wc.GroupID = gg.ID WHERE wc.WCGroupID = {WCGroupID} AND wc.SiteID = '{SiteID}' ");
                if (dataSet1.Tables[0].Rows.Count > 0)
                {
                    groupID = (int)dataSet1.Tables[0].Rows[0]["GroupID"];
                }
            }

            // The code is the SKU when GoodsIDField is Code, otherwise one more than the highest
            // code, for example 1041 after 1040. The price goes into PriceOut and into the
            // PriceOutN column named by MIPrice1, and the SKU goes into the barcode or catalog
            // field chosen by GoodsIDField while the others get a single space.
            TGood good = new TGood
            {
                Name = name,
                Code = GoodsIDField == GoodIDFields.Code ? sku.ToString() : (GlobalData.WHPro.goods.GetMaxCode() + 1).ToString(),
                DisplayName = name,
                IsRecipe = false,
                IsVeryUsed = false,
                Measure1 = _translateManager.GetTranslate("strMeasure"),
                Measure2 = _translateManager.GetTranslate("strMeasure"),
                MinQtty = 0,
                NominalQtty = 0,
                PriceIn = 0,
                PriceOut = price,
                PriceOut1 = MIPrice1.ToString().ToLower() == "priceout1" ? price : 0,
                PriceOut2 = MIPrice1.ToString().ToLower() == "priceout2" ? price : 0,
                PriceOut3 = MIPrice1.ToString().ToLower() == "priceout3" ? price : 0,
                PriceOut4 = MIPrice1.ToString().ToLower() == "priceout4" ? price : 0,
                PriceOut5 = MIPrice1.ToString().ToLower() == "priceout5" ? price : 0,
                PriceOut6 = MIPrice1.ToString().ToLower() == "priceout6" ? price : 0,
                PriceOut7 = MIPrice1.ToString().ToLower() == "priceout7" ? price : 0,
                PriceOut8 = MIPrice1.ToString().ToLower() == "priceout8" ? price : 0,
                PriceOut9 = MIPrice1.ToString().ToLower() == "priceout9" ? price : 0,
                PriceOut10 = MIPrice1.ToString().ToLower() == "priceout10" ? price : 0,
                Ratio = 1,
                BarCode1 = GoodsIDField == GoodIDFields.Barcode1 ? sku : " ",
                BarCode2 = GoodsIDField == GoodIDFields.Barcode2 ? sku : " ",
                BarCode3 = GoodsIDField == GoodIDFields.Barcode3 ? sku : " ",
                Catalog1 = GoodsIDField == GoodIDFields.Catalog1 ? sku : " ",
                Catalog2 = GoodsIDField == GoodIDFields.Catalog2 ? sku : " ",
                Catalog3 = GoodsIDField == GoodIDFields.Catalog3 ? sku : " ",
                Type = GoodType.Product,
                Description = " ",
                VATGroupID = 1,
                GroupID = groupID
            };
            GlobalData.WHPro.goods.Good = good;
            GlobalData.WHPro.goods.Add(false);
            int newGoodId = GlobalData.WHPro.goods.Good.ID;
            // A numeric WCID is recorded so later calls find the good through its mapping; a
            // non-numeric one leaves the good unmapped.
            if (int.TryParse(WCID, out _))
            {
                RecordProductID(newGoodId, int.Parse(WCID));
            }
            // With work method BatchStockCards, a new good also gets a delivery from partner 1 at
            // ServerObject, or at object 1 when ServerObject is not found.
            if (GlobalData.WHPro.config.WorkMethod == Configuration.TWorkMethod.BatchStockCards)
            {
                TelbebexUtilityCenter.Operations.DeliveryOperation inv = new TelbebexUtilityCenter.Operations.DeliveryOperation(GlobalData.WHPro);
                GlobalData.WHPro.partners.Find(1);
                if (GlobalData.WHPro.objects.Find(ServerObject, false) != INomenclature.SearchResultsType.Found)
                {
                    GlobalData.WHPro.objects.Find(1);
                }
                inv.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);
                inv.AddByID(newGoodId, 100000d, 0d, "NA", "", "");
                inv.Save();
                inv.Clear();
            }
            // Reloads the goods so later lookups in this pass see the new good.
            GlobalData.WHPro.LoadGoods(true);
            _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.LogEntry, $"{_translateManager.GetTranslate("strItemCreated")}: ({WCID}) {name}");
            return newGoodId;
        }

        /// <summary>
        /// Маха забранени символи, за да не се сривйат документи
        /// </summary>
        /// <param name="name"></param>
        private static string ClearName(string name)
        {
            // Replaces characters with substitutes, so 50% cotton 3*4 becomes 50прц cotton 3x4,
            // A/B becomes A\B, and a single quote becomes a double quote.
            name = name
                .Replace("*", "x")
                .Replace("%", "прц")
                .Replace("&", "-and-")
                .Replace("/", "\\")
                .Replace("<", "(")
                .Replace(">", ")")
                .Replace("'", "\"");
            Regex regex = new Regex("[!$^~{}\\[\\]:;'?]");
            regex.Replace(name, "");
            return name;
        }

        /// <summary>
        /// Prepares a value for single-quoted SQL text: quotes are doubled, so it's becomes it''s,
        /// and for MySQL backslashes are doubled first, so a\b becomes a\\b. Null stays null.
        /// </summary>
        private static string EscapeSql(string value)
        {
            if (value == null)
                return null;
            if (GlobalData.WHPro?.dbApp?.DatabaseType == DatabaseTypes.MYSQL)
                value = value.Replace("\\", "\\\\");
            return value.Replace("'", "''");
        }

        /// <summary>
        /// Finds the partner by e-mail and phone and otherwise adds a new one and finds it by its
        /// new ID. The result is left in GlobalData.WHPro.partners.Partner for SaveOperation.
        /// </summary>
        private void GetPartnerID(OrderBillingModel customer)
        {
            GlobalData.WHPro.partners.Load();
            if (!GetPartnerByEmailAndPhone(customer.email, customer.phone))
            {
                foreach (KeyValuePair<bool, string> res in AddPartner(customer))
                {
                    if (res.Key)
                    {
                        GlobalData.WHPro.partners.Load();
                        GlobalData.WHPro.partners.Find(int.Parse(res.Value));
                    }
                }

            }
        }

        /// <summary>
        /// Takes the lowest partner ID with this e-mail, and with this phone too when one is given,
        /// or 0 when none match. Returns whether partners.Find locates that ID.
        /// </summary>
        private bool GetPartnerByEmailAndPhone(string eMail, string phone)
        {
            int partnerID;
            eMail = EscapeSql(eMail);
            phone = EscapeSql(phone);
            switch (GlobalData.WHPro.dbApp.DatabaseType)
            {
                case DatabaseTypes.ACCESS:
                    // The phone condition is added only when the phone has text, so an order
                    // without a phone matches by e-mail alone.
                    partnerID = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT IIF(MIN(ID),MIN(ID),0) FROM partners WHERE eMail = '{eMail}' {(phone.Trim().Length > 0 ? "AND phone = '" + phone + "'" : "")}").ToString());
                    break;
                case DatabaseTypes.MSSQLSERVER:
                    partnerID = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT ISNULL(MIN(ID),0) FROM partners WHERE eMail = '{eMail}' {(phone.Trim().Length > 0 ? "AND phone = '" + phone + "'" : "")}").ToString());
                    break;
                case DatabaseTypes.MYSQL:
                    partnerID = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT IFNULL(MIN(ID),0) FROM partners WHERE eMail = '{eMail}' {(phone.Trim().Length > 0 ? "AND phone = '" + phone + "'" : "")}").ToString());
                    break;
                default:
                    partnerID = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT ISNULL(MIN(ID),0) FROM partners WHERE eMail = '{eMail}' {(phone.Trim().Length > 0 ? "AND phone = '" + phone + "'" : "")}").ToString());
                    break;
            }
            return GlobalData.WHPro.partners.Find(partnerID) == INomenclature.SearchResultsType.Found;
        }

        /// <summary>
        /// Records the local document number against the site order number for the current SiteID.
        /// A failure, such as a repeated WCOrderID for this SiteID, is only logged and the saved
        /// document stays.
        /// </summary>
        private void LogAcct(int telbebexAcct, int storeAcct)
        {
            try
            {
                GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO WCOrders ([MainDBAcct],[WCOrderID],[SiteID]) VALUES ({telbebexAcct},{storeAcct},'{SiteID}')");
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.Message);
            }
        }

        /// <summary>
        /// Returns a Sale for 2 and an Order for 19 or any other value, both built on the shared
        /// database and configuration.
        /// </summary>
        private Telbebex.Operations.operations GetWarehouseProOperation(int operType)
        {
            if (operType == 2)
                return new Telbebex.Operations.Sale(GlobalData.WHPro.dbApp, GlobalData.WHPro.dbApp, GlobalData.WHPro.config, TOperType.Sale);
            if (operType == 19)
                return new Telbebex.Operations.Order(GlobalData.WHPro.dbApp, GlobalData.WHPro.dbApp, GlobalData.WHPro.config);
            return new Telbebex.Operations.Order(GlobalData.WHPro.dbApp, GlobalData.WHPro.dbApp, GlobalData.WHPro.config);
        }

        /// <summary>
        /// Creates a customer partner from the billing data and returns a one-entry dictionary:
        /// true with the new ID, or false with the error message. Fields with no data get a single
        /// space.
        /// </summary>
        private Dictionary<bool, string> AddPartner(OrderBillingModel customer)
        {
            Dictionary<bool, string> result = new Dictionary<bool, string>();
            try
            {
                TPartner p = new TPartner
                {
                    Code = " "
                };
                // An empty company falls back to first and last name.
                p.Company = customer.company.Trim().Length > 0 ? customer.company.Trim() : customer.first_name + " " + customer.last_name;
                p.DisplayCompany = base.Company;
                p.MOL = customer.first_name + " " + customer.last_name;
                p.Bulstat = " ";
                p.Address = customer.address_1;

                // Non-empty city, state and postcode are appended after address_1, so parts A, B,
                // empty, D give A, B, D.
                p.Address += customer.city == string.Empty ? string.Empty : ", " + customer.city;
                p.Address += customer.state == string.Empty ? string.Empty : ", " + customer.state;
                p.Address += customer.postcode == string.Empty ? string.Empty : ", " + customer.postcode;

                p.City = customer.city;
                p.Phone = customer.phone;
                p.Fax = " ";
                p.email = customer.email;
                // address_2 is stored as TaxNo, or a space when it is empty.
                p.TaxNo = string.IsNullOrEmpty(customer.address_2) ? " " : customer.address_2;
                p.Search = customer.first_name + " " + customer.last_name;
                p.DisplayAddress = p.Address;
                p.DisplayCity = p.City;
                p.DisplayPhone = p.Phone;
                p.DisplayMOL = p.MOL;
                // GetPartnerGroup returns -1 when it fails.
                p.GroupID = GetPartnerGroup();
                p.PriceGroup = GoodPriceGroup.PriceOut1;
                p.Discount = 0;
                p.BankAcct = " ";
                p.BankCode = " ";
                p.BankName = " ";
                p.BankVATAcct = " ";
                p.Type = PartnerType.Customer;
                p.Note1 = " ";
                p.Note2 = " ";
                p.IsVeryUsed = false;
                p.Disabled = false;
                p.CardNumber = " ";
                GlobalData.WHPro.partners.Partner = p;
                GlobalData.WHPro.partners.Validate();
                GlobalData.WHPro.partners.Add(false);
                result.Add(true, GlobalData.WHPro.partners.Partner.ID.ToString());
            }
            catch (Exception e)
            {

                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, e.ToString());
                result.Add(false, e.Message);
            }
            return result;
        }

        /// <summary>
        /// Returns the ID of the partner group named WooCommerce, creating it when it does not
        /// exist, or -1 on any error. A new group takes the next code after the highest code of up
        /// to three characters, or AAA when that highest code is DEFAULTGROUP or 1.
        /// </summary>
        private int GetPartnerGroup()
        {
            int pGroupID = -1;
            string code = string.Empty;
            try
            {
                // An empty result text means the group does not exist yet.
                object pGroup = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MIN(ID) FROM PartnersGroups WHERE Name = 'WooCommerce'");
                if (string.IsNullOrEmpty(pGroup.ToString()))
                {
                    switch (GlobalData.WHPro.dbApp.DatabaseType)
                    {
                        case DatabaseTypes.ACCESS: code = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MAX(Code) FROM PartnersGroups WHERE LEN(Code) <= 3").ToString(); break;
                        case DatabaseTypes.MSSQLSERVER: code = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MAX(Code) FROM PartnersGroups WHERE LEN(Code) <= 3").ToString(); break;
                        case DatabaseTypes.MYSQL: code = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MAX(Code) FROM PartnersGroups WHERE LENGTH(Code) <= 3").ToString(); break;
                        default: code = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MAX(Code) FROM PartnersGroups WHERE LEN(Code) <= 3").ToString(); break;
                    }
                    // Only the third character is advanced, so AAC gives AAD.
                    if (code != DEFAULTGROUP && code != "1")
                    {
                        code = code.Substring(0, 2) + ((char)(Asc(Convert.ToChar(code.Substring(2, 1))) + 1)).ToString();
                        GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO PartnersGroups(Code, Name) VALUES('{code}', 'WooCommerce')");
                    }
                    else
                    {
                        GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO PartnersGroups(Code, Name) VALUES('AAA', 'WooCommerce')");
                    }
                    pGroupID = int.Parse(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MIN(ID) FROM PartnersGroups WHERE Name = 'WooCommerce'").ToString());
                }
                else
                {
                    pGroupID = int.Parse(pGroup.ToString());
                }
            }
            catch (Exception ex)
            {
                pGroupID = -1;
                _serverLogManager.WriteMessageWithColor(TelbebexUtilityCenter.Managers.MessageType.Error, ex.ToString());
            }
            return pGroupID;
        }

        /// <summary>
        /// Returns a character's code as a number: below 128 the code point itself, for example 67
        /// for C. Above that it uses the character's bytes in Encoding.Default, one byte giving its
        /// value and two bytes combined with the first shifted left by 16.
        /// </summary>
        private static int Asc(char c)
        {
            int num = (int)c;
            if (num >= 128)
            {
                byte[] ab = new byte[2];
                if (Encoding.Default.GetBytes(new char[]  {
                    c   }, 0, 1, ab, 0) == 1)
                {
                    num = (int)ab[0];
                }
                else
                {
                    num = ((int)ab[0] << 16 | (int)ab[1]);
                }
            }
            return num;
        }

        #region Declairations
        /// <summary>
        /// Display name of the server type, returned by ToString and used as the translate key.
        /// </summary>
        public const string SERVER_TYPE_NAME = "Connector WooCommerce";
        /// <summary>
        /// SendTimer drives exports and GetTimer drives imports; each is stopped for the length of
        /// its own run.
        /// </summary>
        private Timer GetTimer, SendTimer;
        /// <summary>
        /// Marks no group and top level in code generation, and is also the site ID and SKU of the
        /// shipping good.
        /// </summary>
        private const string DEFAULTGROUP = "-1";
        private const int MaxTreeLen = 3;
        private int ObjectID;
        private DataTable dtGoodsGroups, dtGoods;
        /// <summary>
        /// Lowercased shop host without scheme, set after each authorization; every mapping row
        /// carries it.
        /// </summary>
        private string SiteID;
        /// <summary>
        /// Shared buffer for the query texts built in ExportGroups and ExportItems.
        /// </summary>
        private string sql;
        private string m_UniqueSaleNumber;
        /// <summary>
        /// Set by Prepare before an export and read by StartTask to pick the direction.
        /// </summary>
        private Models.EExchangeWay exchangeWay;
        /// <summary>
        /// Status given to products created on the site, from OptionList3 through Prepare.
        /// </summary>
        string newitemStatus;
        /// <summary>
        /// Static, so one running exchange blocks StartWorking in every instance until StopWorking
        /// clears it.
        /// </summary>
        internal static bool exchangeStarted;
        /// <summary>
        /// Chunk size for the batch requests, kept between 1 and 200 by Prepare.
        /// </summary>
        private int batchSize;
        /// <summary>
        /// Site IDs sent in this pass's product batches; HideUnsynchronized leaves these products
        /// untouched.
        /// </summary>
        private List<int> syncedItemsList = new List<int>();
        /// <summary>
        /// Site products and variations from GetAllItems, read by InsertDownloadedItems, MakeOrder
        /// and HideUnsynchronized.
        /// </summary>
        private List<ProductModel> downloadedProductsList = new List<ProductModel>();
        /// <summary>
        /// Updates for mapped products queued by ExportItems and sent by BatchUpdateItems and
        /// BatchUpdateVariations.
        /// </summary>
        private List<BatchProductUpdateModel> listBatchProductsUpdate = new List<BatchProductUpdateModel>();
        /// <summary>
        /// Renames for mapped groups queued by ExportGroups and sent by BatchUpdateCategories.
        /// </summary>
        private List<BatchCategoryUpdateModel> listBatchCategoriesUpdate = new List<BatchCategoryUpdateModel>();
        /// <summary>
        /// Extra WHERE filter on goods built from Usability in StartTask and appended by
        /// ExportItems.
        /// </summary>
        string gStatus = string.Empty;
        #endregion
    }
}
