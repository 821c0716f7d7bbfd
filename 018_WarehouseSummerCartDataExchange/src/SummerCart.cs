/*
 * Runs a timer-driven exchange between the warehouse database and an online store's HTTP API.
 * Uploads load categories, brands, classes, products, stock-lot variants and attributes into
 * nested catalog classes, which read settings from static fields, and post them as one XML feed.
 * Downloads request orders newer than the last stored order number, map the XML reply onto the
 * nested order classes by reflection, and turn each order into a customer record plus a sale or
 * customer-order document. StartWorking must run first: it fills the statics, the group filter and
 * the category paths, then starts the timers that StopWorking tears down.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;
using System.IO;
using System.Xml;
using System.Data;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Telbebex.Data;
using static Telbebex.Common.CommonModule;
using Telbebex.Common;
using Telbebex.Nomenclatures;
using Telbebex.Setup;
using static Telbebex.Setup.Configuration;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using System.Windows.Forms;
using System.Net;
using System.Collections.Specialized;
using TelbebexUtilityCenter.PropertyGridExt;
using PropertyAttributes = TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes;

namespace Warehouse.SummerCartDataExchange {

    public class SummerCart : DeviceServer {
        public const string SERVER_TYPE_NAME = "SummerCart Data Exchange(XML)";

        /// <summary>
        /// Drives the catalog upload. Its Tag becomes true once this timer will not run again, and
        /// ThreadTimerTick reads that flag.
        /// </summary>
        private System.Windows.Forms.Timer SendDataTimer;
        /// <summary>
        /// Drives the order download. Its Tag has the same meaning as on SendDataTimer.
        /// </summary>
        private System.Windows.Forms.Timer GetDataTimer;
        /// <summary>
        /// Watchdog that polls once a second and stops the server when both data timers have marked
        /// themselves finished through their Tag.
        /// </summary>
        private System.Windows.Forms.Timer ThreadTimer;
        /// <summary>
        /// Set while an upload or download is running, so a tick of either data timer that arrives
        /// meanwhile returns at once. Windows Forms timers raise Tick through the message loop of
        /// the thread that created them, and a modal MessageBox inside a run pumps that loop.
        /// </summary>
        private bool deviceBusy;
        private string folderToWrite;
        private string folderToWatch;
        /// <summary>
        /// Exchange folder under the application working folder. The constructor creates it when it
        /// is missing.
        /// </summary>
        private string ApplicationExchangeFolder;
        /// <summary>
        /// SQL list such as (3,5) of the selected goods group IDs, built in StartWorking and
        /// spliced into most catalog queries. This field and the statics below are shared by every
        /// instance, because the nested catalog classes have no reference to a server object and
        /// read settings from here.
        /// </summary>
        private static String GroupFilter;
        /// <summary>
        /// Database the nested catalog classes query, taken from GlobalData.WHPro.dbApp in
        /// StartWorking.
        /// </summary>
        private static Database db;
        /// <summary>
        /// Currency code written into the feed header and onto every price. StartWorking replaces
        /// it with the trimmed, upper-cased StringOption0, so the initial value only holds until
        /// then.
        /// </summary>
        private static string defaultCurrency = "BGN";
        /// <summary>
        /// Two-letter upper-case language key, for example EN from a Culture of en-US, under which
        /// every DString value is stored.
        /// </summary>
        private static string cultureName;
        /// <summary>
        /// When true, brands are written as Manufacturer elements instead of Brand elements, both
        /// in the brand list and inside each product.
        /// </summary>
        private static bool boolOption0 = false;
        /// <summary>
        /// When non-empty, product quantities count only stock held in objects whose group is in
        /// objectsGroupsIDList.
        /// </summary>
        private static string objectsGroupsList = "";
        /// <summary>
        /// ID list placed between two zeros in SQL, so a value such as ,4,7, yields the list
        /// (0,4,7,0).
        /// </summary>
        private static string objectsGroupsIDList = "";
        /// <summary>
        /// Goods column whose values serve as both brand ID and brand name. Its ToString is spliced
        /// into SQL as a column name.
        /// </summary>
        private static GoodIDFields goodsIDField;
        /// <summary>
        /// Goods column name, taken from MIPrice, that is read as each product's price.
        /// </summary>
        private static string syncPriceOutField;
        /// <summary>
        /// SQL list matched against Goods.IsVeryUsed. StartWorking chooses it from the Usability
        /// setting.
        /// </summary>
        private static string usability;
        /// <summary>
        /// Catalog being built by SendDataToERP. _Product constructors look up their category in
        /// it, so Categories must be filled before Products.
        /// </summary>
        private static Catalog catalog;
        /// <summary>
        /// Maps a goods group ID to an eight-slot array filled by FIllCategoryBranch. Slot 0 holds
        /// the group code, slot 6 its name, and slot 7 the names of its ancestors joined by |.
        /// </summary>
        private static Dictionary<int, string[]> groupCode;
        /// <summary>
        /// Names of up to three variant option groups, which map to lot, serial number and
        /// location. An empty name switches that option off in every query and in order import.
        /// </summary>
        private static string option1;
        private static string option2;
        private static string option3;
        /// <summary>
        /// Static copy of HTTPAddress that Catalog.ToString writes as the store URL.
        /// </summary>
        private static string httpAddress;

        /// <summary>
        /// Warehouse engine used when saving orders. It is set from GlobalData.WHPro only after
        /// start has succeeded.
        /// </summary>
        WarehousePro WHPro;
        /// <summary>
        /// Orders parsed from the latest download. ParseNode fills this field because its name
        /// matches the reply's Orders element.
        /// </summary>
        public __Orders Orders;
        /// <summary>
        /// Document currently being built by SaveOrder, either a sale or a customer order.
        /// </summary>
        private WarehouseProOperation operation;

        /// <summary>
        /// Switches on the settings this server exposes and declares sale and customer order as the
        /// documents it can create, with HTTP as its only interface. It also makes sure the
        /// exchange folder exists.
        /// </summary>
        public SummerCart() {
            _Usability = true;
            _AutoStart = true;
            _Enabled = true;
            _Interface = true;
            _ServerId = true;
            _ServerName = true;
            _ServerType = true;
            _Started = true;
            _StartTypeSendData = true;
            _StartTypeGetData = true;
            _TimeToGetData = true;
            _TimeToSendData = true;
            _SendDataInterval = true;
            _GetDataInterval = true;
            _GlobalExchangeFolder = true;
            _HTTPAddress = true;
            _GoodsGroupList = true;
            _UserLogin = true;
            _UserPassword = true;
            _OnlyTimeToGetData = true;
            _OnlyTimeToSendData = true;
            _MIPrice = true;
            _ServerObject = true;
            _DocumentType = true;
            _Option1 = true;
            _Option2 = true;
            _Option3 = true;
            _GoodsIDField = true;
            _StringOption0 = true;
            _BoolOption0 = true;
            _ObjectsGroupsList = true;

            LicenseRequired = true;
            ExtendedLicenseRequired = true;

            DocumentTypes = new List<MIOperation> { MIOperation.Sale, MIOperation.CustomerOrder };
            SupportedInterfaces = new List<Interfaces> { Interfaces.HTTP };
            Encoding enc = Encoding.GetEncoding("utf-8");
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
            ApplicationExchangeFolder = GlobalData.AppWorkingFolder + "Exchange";

            if (!Directory.Exists(ApplicationExchangeFolder)) {
                Directory.CreateDirectory(ApplicationExchangeFolder);
            }
        }

        /// <summary>
        /// Runs the base initialisation first, then replaces the labels of several generic options
        /// in four languages so the settings grid shows what each option means here. When SUPTO is
        /// available, it also adds the SUPTO options.
        /// </summary>
        public override void Initialize() {
            base.Initialize();

            // Each key is removed before it is added, so the entry ends up with this server's
            // label whether or not the base step created one. The key ToString() is the fixed
            // server type name.
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("StringOption0");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("StringOption0");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("StringOption0");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("StringOption0");

            GlobalData.GlobalTranslateManager[ToString()].ru.Add("StringOption0", "Валюта");
            GlobalData.GlobalTranslateManager[ToString()].bg.Add("StringOption0", "Валута");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("StringOption0", "Currency");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("StringOption0", "Valuta");

            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("GoodsIDField");

            GlobalData.GlobalTranslateManager[ToString()].ru.Add("GoodsIDField", "Поле для Brand");
            GlobalData.GlobalTranslateManager[ToString()].bg.Add("GoodsIDField", "Поле за Brand");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("GoodsIDField", "Brand field");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("GoodsIDField", "Camp pentru Brand");

            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("BoolOption0");

            GlobalData.GlobalTranslateManager[ToString()].ru.Add("BoolOption0", "SummerCart v5");
            GlobalData.GlobalTranslateManager[ToString()].bg.Add("BoolOption0", "SummerCart v5");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("BoolOption0", "SummerCart v5");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("BoolOption0", "SummerCart v5");

            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("ObjectsGroupsList");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("ObjectsGroupsList");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("ObjectsGroupsList");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("ObjectsGroupsList");

            GlobalData.GlobalTranslateManager[ToString()].ru.Add("ObjectsGroupsList", "Группы объектов для склада");
            GlobalData.GlobalTranslateManager[ToString()].bg.Add("ObjectsGroupsList", "Групи от обекти за количества");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("ObjectsGroupsList", "Object groups for store");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("ObjectsGroupsList", "Grupe depozite pentru cantitati");

            if (IsSUPTOAvailable) {
                GlobalData.GlobalTranslateManager[ToString()].ru.Remove("BoolOption01");
                GlobalData.GlobalTranslateManager[ToString()].bg.Remove("BoolOption01");
                GlobalData.GlobalTranslateManager[ToString()].en.Remove("BoolOption01");
                GlobalData.GlobalTranslateManager[ToString()].ro.Remove("BoolOption01");

                GlobalData.GlobalTranslateManager[ToString()].ru.Add("BoolOption01", "Режим СУПТО");
                GlobalData.GlobalTranslateManager[ToString()].bg.Add("BoolOption01", "Режим СУПТО");
                GlobalData.GlobalTranslateManager[ToString()].en.Add("BoolOption01", "SUPTO");
                GlobalData.GlobalTranslateManager[ToString()].ro.Add("BoolOption01", "SUPTO");

                // The SUPTO mode and printer module are read from the saved options here, at
                // initialisation, and not at start.
                IsSUPTOModeEnabled = BoolOption01;
                SUPTOPrinterModule = StringOption01;

                // Makes the SUPTO switch a visible, editable grid entry. Its Order value positions
                // it among the other settings.
                PropertyAttributes BoolOption01PropertyAttributes = new PropertyAttributes("BoolOption01") {
                    Order = 2102,
                    IsBrowsable = true,
                    IsReadOnly = false
                };
                AttributesList.Add(BoolOption01PropertyAttributes);

                // The printer module name is offered only when the mode is already on here.
                // Switching the mode on therefore shows the field only after the next
                // initialisation.
                if (IsSUPTOModeEnabled) {
                    GlobalData.GlobalTranslateManager[ToString()].ru.Remove("StringOption01");
                    GlobalData.GlobalTranslateManager[ToString()].bg.Remove("StringOption01");
                    GlobalData.GlobalTranslateManager[ToString()].en.Remove("StringOption01");
                    GlobalData.GlobalTranslateManager[ToString()].ro.Remove("StringOption01");

                    GlobalData.GlobalTranslateManager[ToString()].ru.Add("StringOption01", "Имя модуля печати");
                    GlobalData.GlobalTranslateManager[ToString()].bg.Add("StringOption01", "Име на модула за принтиране");
                    GlobalData.GlobalTranslateManager[ToString()].en.Add("StringOption01", "Printer module name");
                    GlobalData.GlobalTranslateManager[ToString()].ro.Add("StringOption01", "Printer module name");

                    PropertyAttributes StringOption01PropertyAttributes = new PropertyAttributes("StringOption01") {
                        Order = 2103,
                        IsBrowsable = true,
                        IsReadOnly = false
                    };
                    AttributesList.Add(StringOption01PropertyAttributes);
                }
            }

        }

        /// <summary>
        /// Prepares the static settings, category paths and warehouse engine, then starts the
        /// watchdog, get and send timers. Any exception is logged and stops the server.
        /// </summary>
        public override void StartWorking() {
            base.StartWorking();

            try {
                // base.StartWorking runs before this check, so a repeated call on a running server
                // still reaches the base method and then returns.
                if (Started) return;

                // Drops the first and last characters of the stored ID list and wraps the rest in
                // brackets, so ,3,5, becomes (3,5). GroupFilter has to exist before
                // FIllCategoryBranch and any catalog query runs.
                GroupFilter = "(" + GoodsGroupsIDList.Substring(1, GoodsGroupsIDList.Length - 2) + ")";

                // The engine is initialised at this point because the next line needs its database
                // for the static db field.
                GlobalData.WHProInit(false);
                db = GlobalData.WHPro.dbApp;

                // Keeps the first two letters of the Culture property in upper case, so en-US
                // gives EN. The default "en" also yields EN.
                cultureName = GlobalData.GetApplicationProperty("Culture", "en").ToUpper().Substring(0, 2);
                // Settings are copied into statics so the nested catalog classes, which have no
                // instance reference, can read them.
                goodsIDField = GoodsIDField;
                option1 = Option1;
                option2 = Option2;
                option3 = Option3;
                boolOption0 = BoolOption0;
                // For example, " eur " becomes EUR. This code goes into every currencycode
                // attribute.
                defaultCurrency = StringOption0.ToUpper().Trim();

                objectsGroupsList = ObjectsGroupsList;
                objectsGroupsIDList = ObjectsGroupsIDList;

                // Needs GroupFilter, so it must stay after the line that builds it.
                FIllCategoryBranch();

                // Usability is cast to byte and matched as text. A value of 0 gives (0), 1 gives
                // (-1), 2 gives (0,-1), and any other value falls back to (0).
                switch (((byte)Usability).ToString()) {
                    case "0":
                        usability = "(0)";
                        break;
                    case "1":
                        usability = "(-1)";
                        break;
                    case "2":
                        usability = "(0,-1)";
                        break;
                    default:
                        usability = "(0)";
                        break;
                }

                // The setting's name is used directly as a Goods column in the product queries.
                syncPriceOutField = MIPrice.ToString();

                // A sale needs a target object, so without ServerObject the problem is logged and
                // the server is put into the error state.
                if (DocumentType == MIOperation.Sale && string.IsNullOrEmpty(ServerObject.Trim())) {
                    Logger.RegisterMessage(this, new Exception(GlobalData.TranslateManager.Localize("NoObjectSelected")));
                    StopWorking();
                    this.ServerActiveState = ServerActiveState.Error;

                    return;
                }

                // A failed engine init or nomenclature load returns here with Started still false
                // and no timers created.
                GlobalData.WHProInit(false);
                if (GlobalData.WHPro.Init() != WhProInitResult.Success) {
                    return;
                }

                if (!GlobalData.WHPro.LoadNomenclatures(true)) {
                    return;
                }
                if (GlobalData.WHPro == null) {
                    return;
                }

                WHPro = GlobalData.WHPro;

                Started = true;

                // Watchdog that checks once a second whether both data timers are finished.
                ThreadTimer = new System.Windows.Forms.Timer() { Interval = 1000 };
                ThreadTimer.Tick += new EventHandler(ThreadTimerTick);
                ThreadTimer.Start();

                // Sets up the engine connection, then creates the get timer before the send timer,
                // with a short pause between them.
                InitializeConnection();
                InitializeGetTimer();
                Thread.Sleep(100);
                InitializeSendTimer();
                Logger.RegisterMessage(this, "Started");

                // Resolves the prefix and suffix placeholders once the server is running.
                GetSpecialSymbols();
            } catch (Exception ex) {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }

            GC.Collect();
        }

        /// <summary>
        /// Stops and drops the three timers and clears the busy flag, so a later start begins
        /// clean. The Started check makes repeated calls do nothing, and any error is only logged.
        /// </summary>
        public override void StopWorking() {
            try {
                if (Started) {
                    Started = false;
                    // Clearing deviceBusy lets the first tick after a restart run, even when the
                    // stop came from inside a running upload or download.
                    deviceBusy = false;

                    base.StopWorking();

                    ThreadTimer.Stop();
                    SendDataTimer.Stop();
                    GetDataTimer.Stop();

                    ThreadTimer = null;
                    SendDataTimer = null;
                    GetDataTimer = null;

                    Started = false;

                    Logger.RegisterMessage(this, "Stopped");
                }
            } catch (Exception ex) {
                Logger.RegisterMessage(this, ex);
            }
            GC.Collect();
        }

        public override void Init() {
            base.Init();
        }

        private void InitializeConnection() {
            GlobalData.WHProInit(true);
        }

        /// <summary>
        /// Creates the send timer for the configured start type. Interval uses the setting in
        /// minutes, so 15 gives 900000 ms, while Time and DateTime check the clock once a minute.
        /// Tag starts false, meaning the timer still has work to do.
        /// </summary>
        private void InitializeSendTimer() {
            SendDataTimer = new System.Windows.Forms.Timer() {
                Interval = StartTypeSendData == StartTypes.Interval ? SendDataInterval * 60 * 1000 : 60 * 1000,
                Tag = false
            };

            // Replaces the one-minute default with one second, so the upload runs almost
            // immediately after start.
            if (StartTypeSendData == StartTypes.OnServerStart)
                SendDataTimer.Interval = 1000;

            SendDataTimer.Tick += new EventHandler(SendDataTimerTick);

            // A Manual timer never starts and is marked finished at once. The watchdog can then
            // stop the server as soon as the other timer is also finished.
            if (StartTypeSendData != StartTypes.Manual) {
                SendDataTimer.Start();
            } else {
                SendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Mirrors InitializeSendTimer for the order download, using the get settings.
        /// </summary>
        private void InitializeGetTimer() {
            GetDataTimer = new System.Windows.Forms.Timer() {
                Interval = StartTypeGetData == StartTypes.Interval ? GetDataInterval * 60 * 1000 : 60 * 1000,
                Tag = false
            };

            if (StartTypeGetData == StartTypes.OnServerStart)
                GetDataTimer.Interval = 1000;

            GetDataTimer.Tick += new EventHandler(GetDataTimerTick);

            if (StartTypeGetData != StartTypes.Manual) {
                GetDataTimer.Start();
            } else {
                GetDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Runs one upload according to the start type and then decides whether the timer keeps
        /// going.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e) {
            try {
                // While another run is in progress this tick is skipped without stopping the
                // timer, so the timer fires again after its interval.
                if (deviceBusy) return;

                deviceBusy = true;

                // The timer is stopped during the run so a long upload does not collect further
                // ticks. Each case below either restarts it or marks it finished.
                SendDataTimer.Stop();

                switch (StartTypeSendData) {
                    // Runs once, then sets Tag to tell the watchdog this timer is done.
                    case StartTypes.OnServerStart:
                        SendDataToERP();

                        SendDataTimer.Tag = true;
                        break;
                    case StartTypes.Interval:
                        SendDataToERP();

                        SendDataTimer.Start();
                        break;
                    // Compares the clock with TimeToSendData to the minute. With 14:30 set, the
                    // tick whose clock reads 14:30 uploads, and the timer restarts either way.
                    case StartTypes.Time:
                        if (DateTime.Now.ToString("HH:mm") == TimeToSendData.ToString("HH:mm")) {
                            SendDataToERP();
                        }
                        SendDataTimer.Start();
                        break;
                    // Uploads once when date and minute both match TimeToSendData and then marks
                    // the timer finished. Until then it restarts and keeps checking.
                    case StartTypes.DateTime:
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToSendData.ToString("dd/MM/yyyy HH:mm")) {
                            SendDataToERP();
                            SendDataTimer.Tag = true;
                        } else {
                            SendDataTimer.Start();
                        }
                        break;
                }

                // Not reached when the run throws. In that case the catch stops the server, and
                // StopWorking clears the flag instead.
                deviceBusy = false;
            } catch (Exception ex) {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
        }

        /// <summary>
        /// Applies the same scheduling as SendDataTimerTick to order downloads, using the get
        /// settings. Both handlers share deviceBusy, so an upload and a download never interleave.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e) {
            try {
                if (deviceBusy) return;

                deviceBusy = true;

                GetDataTimer.Stop();

                switch (StartTypeGetData) {
                    case StartTypes.OnServerStart:
                        GetDataFromERP();

                        GetDataTimer.Tag = true;
                        break;
                    case StartTypes.Interval:
                        GetDataFromERP();

                        GetDataTimer.Start();
                        break;
                    case StartTypes.Time:
                        if (DateTime.Now.ToString("HH:mm") == TimeToGetData.ToString("HH:mm")) {
                            GetDataFromERP();
                        }
                        GetDataTimer.Start();
                        break;
                    case StartTypes.DateTime:
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToGetData.ToString("dd/MM/yyyy HH:mm")) {
                            GetDataFromERP();
                            GetDataTimer.Tag = true;
                        } else {
                            GetDataTimer.Start();
                        }
                        break;
                }

                deviceBusy = false;
            } catch (Exception ex) {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
        }

        /// <summary>
        /// Stops the server once both data timers report Tag true. That happens after their
        /// OnServerStart or DateTime run, or at once for Manual timers. Interval and Time timers
        /// never set Tag, so with either of them the server keeps running.
        /// </summary>
        private void ThreadTimerTick(object sender, EventArgs e) {
            // StopWorking sets this timer to null, so the tick stops it first and restarts it only
            // when the server stays up.
            ThreadTimer.Stop();
            if ((bool)SendDataTimer.Tag && (bool)GetDataTimer.Tag) {
                StopWorking();
                return;
            }
            ThreadTimer.Start();
        }

        /// <summary>
        /// Turns the Prefix and Suffix settings into literal text. A disabled setting becomes
        /// empty, and each &lt;CHRn&gt; token with one to three digits becomes the character with
        /// that code. For example, &lt;CHR2&gt;AB&lt;CHR3&gt; becomes the character with code 2,
        /// then AB, then the character with code 3.
        /// </summary>
        private void GetSpecialSymbols() {
            if (UsePrefixes) {
                // Any <Default> token empties the whole prefix, not just the token.
                if (Prefix.Contains("<Default>")) {
                    Prefix = "";
                }

                if (Prefix.Contains("<CHR")) {
                    Regex specSymbRegex = new Regex(@"<CHR(?<code>\d{1,3})>");
                    // Each pass replaces only the first remaining token, using the code from the
                    // current match. Matches come left to right from the string as it was before
                    // the loop, so each pass lines up with the first token not yet replaced.
                    for (Match match = specSymbRegex.Match(Prefix); match.Success; match = match.NextMatch()) {
                        Prefix = specSymbRegex.Replace(Prefix, Convert.ToChar(Convert.ToInt32(match.Groups["code"].Value)).ToString(), 1);
                    }
                }
            } else {
                Prefix = "";
            }

            if (UseSuffixes) {
                // For the suffix, only the <Default> token itself is removed and the surrounding
                // text is kept.
                if (Suffix.Contains("<Default>")) {
                    Suffix = Suffix.Replace("<Default>", "");
                }

                if (Suffix.Contains("<CHR")) {
                    Regex specSymbRegex = new Regex(@"<CHR(?<code>\d{1,3})>");
                    for (Match match = specSymbRegex.Match(Suffix); match.Success; match = match.NextMatch()) {
                        Suffix = specSymbRegex.Replace(Suffix, Convert.ToChar(Convert.ToInt32(match.Groups["code"].Value)).ToString(), 1);
                    }
                }
            } else {
                Suffix = "";
            }
        }

        /// <summary>
        /// Fills groupCode with the code, name and ancestor path of every selected goods group.
        /// Codes nest in steps of three characters, so the parent of 001002 is 001.
        /// </summary>
        private void FIllCategoryBranch() {
            groupCode = new Dictionary<int, string[]>();

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Name, Code FROM goodsgroups WHERE ID IN " + GroupFilter, new object[0]);
            foreach (DataRow row in ds.Tables[0].Rows) {
                // Slot 7 starts empty and collects the ancestor path. Slots 0 and 6 are filled
                // from the row.
                string[] groupData = new string[] { "0", "0", "0", "0", "0", "0", "", "" };
                groupData[0] = row["Code"].ToString();
                groupData[6] = row["Name"].ToString();
                groupCode.Add(Convert.ToInt32(row["ID"]), groupData);
            }

            // Writing into an array stored as a value does not change the dictionary's keys, so
            // this foreach can keep enumerating.
            foreach (KeyValuePair<int, string[]> group in groupCode) {
                int groupID = group.Key;
                string code = groupCode[groupID][0];

                // Three-character codes match no case and keep an empty path. Parents whose IDs
                // are outside GroupFilter are not loaded and add nothing to the path.
                switch (code.Length) {
                    // A six-character code takes only its parent's name, because a top-level
                    // parent has no path of its own. For example, 001002 under 001 named Food gets
                    // Food.
                    case 6:
                        foreach (KeyValuePair<int, string[]> parent in groupCode) {
                            if (groupCode[parent.Key][0] == code.Substring(0, 3)) {
                                groupCode[groupID][7] += groupCode[parent.Key][6];
                            }
                        }
                        break;
                    case 9:
                    case 12:
                    case 15:
                    case 18:
                        // Deeper codes append the parent's path and name. With 001 Food and 001002
                        // Drinks, the code 001002003 gets Food|Drinks. The parent's slot 7 is read
                        // as it stands at that point in the loop.
                        string parentCode = code.Substring(0, code.Length - 3);
                        foreach (KeyValuePair<int, string[]> parent in groupCode) {
                            if (groupCode[parent.Key][0] == parentCode) {
                                groupCode[groupID][7] += groupCode[parent.Key][7] + "|" + groupCode[parent.Key][6];
                            }
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Builds the full catalog from the database and renders it as XML. It saves a copy under
        /// the common application data folder and posts the XML as a form field to the store's
        /// vendor API. The response is always logged, and it is also shown in a message box when it
        /// contains "fail".
        /// </summary>
        private void SendDataToERP() {

            // Kept in the static field because _Product constructors read catalog.Categories while
            // Products is being filled.
            catalog = new Catalog();

            // Categories are filled first so the product category lookups can succeed. The other
            // lists follow in the order shown.
            catalog.Categories.Fill();
            catalog.Brands.Fill();
            catalog.ProductClasses.Fill();
            catalog.OptionGroups.Fill();
            catalog.Products.Fill();
            catalog.Attributes.Fill();

            // Trailing slashes are trimmed so that appending the API path gives exactly one slash.
            // The trimmed value is written back to the setting and copied to the static that the
            // feed's store URL uses.
            HTTPAddress = HTTPAddress.TrimEnd('/');
            httpAddress = HTTPAddress;
            Uri address = new Uri(HTTPAddress + "/modules/extra/vendors/api.php");

            string xml = catalog.ToString();
            // The same file is overwritten on every upload.
            System.IO.File.WriteAllText(Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SummerCartXML.xml"), xml);

            // UploadValues sends the fields as a url-encoded form body and returns the raw
            // response bytes, which are decoded here as UTF-8.
            using (WebClient wc = new WebClient()) {
                NameValueCollection post_data = new NameValueCollection();
                post_data["action"] = "postxmlfeed";
                post_data["version"] = "1.0";
                post_data["username"] = UserLogin;
                post_data["secret"] = UserPassword;
                post_data["xml"] = xml;
                byte[] response = wc.UploadValues(address, "POST", post_data);
                string response_string = Encoding.UTF8.GetString(response);
                // The match ignores case and finds "fail" anywhere in the response. The message
                // box is modal, so this tick waits until the user closes it.
                if (response_string.ToLower().Contains("fail")) {
                    MessageBox.Show(response_string);
                }

                Logger.RegisterMessage(this, response_string);
            }
        }

        /// <summary>
        /// Asks the store for orders after the last stored order number, parses the XML reply into
        /// Orders, and saves each order through GetOrdersData. The server is marked active only
        /// when all of these steps complete without an exception.
        /// </summary>
        private void GetDataFromERP() {
            HTTPAddress = HTTPAddress.TrimEnd('/');
            httpAddress = HTTPAddress;
            Uri address = new Uri(HTTPAddress + "/modules/extra/vendors/api.php");

            using (WebClient wc = new WebClient()) {
                NameValueCollection post_data = new NameValueCollection();
                post_data["action"] = "getorders";
                post_data["username"] = UserLogin;
                post_data["secret"] = UserPassword;
                post_data["version"] = "1.0";
                // The default 0 applies until an order has been saved. GetOrdersData advances the
                // number after each order it saves.
                post_data["afterOrderId"] = GlobalData.GetApplicationProperty("SummercartLastOrderNumber", "0");
                byte[] response = wc.UploadValues(address, "POST", post_data);
                string response_string = Encoding.UTF8.GetString(response);
                Logger.RegisterMessage(this, response_string);
                XmlDocument document = new XmlDocument();
                // With no resolver, the parser fetches no external DTDs or entities while loading
                // the reply.
                document.XmlResolver = null;
                // Setting InnerXml parses the text and throws on malformed XML. The exception
                // reaches the timer's catch, which stops the server.
                document.InnerXml = response_string;

                // A fresh list keeps orders from an earlier download from being saved again.
                Orders = new __Orders();
                // Parsing starts at this server object, so top-level element names are looked up
                // as its public fields, and an Orders element fills the Orders list.
                ParseNode(this, document);
                GetOrdersData();
                ServerActiveState = ServerActiveState.Active;
            }
        }


        #region Catalog

        /// <summary>
        /// Holds the six catalog lists and renders them as one feed document.
        /// </summary>
        public class Catalog {
            public _Products Products;
            public _OptionGroups OptionGroups;
            public _Attributes Attributes;
            public _ProductClasses ProductClasses;
            public _Brands Brands;
            public _Categories Categories;

            public Catalog() {
                Products = new _Products();
                OptionGroups = new _OptionGroups();
                Attributes = new _Attributes();
                ProductClasses = new _ProductClasses();
                Brands = new _Brands();
                Categories = new _Categories();
            }

            /// <summary>
            /// Concatenates the feed header, the store URL from httpAddress, the currency from
            /// defaultCurrency and the | separator that CategoryBranch paths use. It then appends
            /// products, attributes, product classes, brands and categories. Option groups are
            /// written inside each product instead of at this level.
            /// </summary>
            public override string ToString() {
                string retval = "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Response xmlns=\"http://schemas.summercart.com/dealer/v1\">";

                retval +=
                    "<Store>" +
                        "<StoreName></StoreName>" +
                        "<StoreUrl>" + httpAddress + "</StoreUrl>" +
                    "</Store>";
                retval +=
                    "<FeedInfo>" +
                        "<LanguageCode><EN>English</EN><BG>Български</BG><RU>Русский</RU><RO>Romana</RO></LanguageCode>" +
                        "<CurrencyCode>" + defaultCurrency + "</CurrencyCode>" +
                        "<ContentEncoding>UTF-8</ContentEncoding>" +
                        "<Generator>Summer Cart</Generator>" +
                        "<CategoriesSeparator>|</CategoriesSeparator>" +
                    "</FeedInfo>";

                retval += Products.ToString() + Attributes.ToString() + ProductClasses.ToString() + Brands.ToString() + Categories.ToString();
                retval += "</Response>";
                return retval;
            }
        }

        /// <summary>
        /// Base class for catalog items. It copies DataRow columns into public fields of the same
        /// name by reflection.
        /// </summary>
        public class CatalogItemBase {
            public CatalogItemBase() {
            }

            /// <summary>
            /// For each public field whose name matches a column and whose value is not DBNull, the
            /// value is converted according to the field's type name. DString, list and other field
            /// types are skipped and set by the derived constructor. DataTable column lookups
            /// ignore case, which is how the alias CategoryId fills CategoryID. This runs before
            /// any derived constructor body, so derived code can read the copied fields.
            /// </summary>
            public CatalogItemBase(DataRow row) {
                foreach (FieldInfo field in GetType().GetFields()) {
                    if (!row.Table.Columns.Contains(field.Name)) continue;
                    if (row[field.Name] is DBNull) continue;
                    switch (field.FieldType.Name) {
                        case "Int32":
                            GetType().GetField(field.Name).SetValue(this, Convert.ToInt32(row[field.Name]));
                            break;
                        case "String":
                            // Strings are converted with the invariant culture, so a price of
                            // twelve and a half is written as 12.5 and not 12,5 under a comma
                            // culture. The result is then passed through Escape.
                            GetType().GetField(field.Name).SetValue(this, Escape(Convert.ToString(row[field.Name], CultureInfo.InvariantCulture)));
                            break;
                        case "DateTime":
                            GetType().GetField(field.Name).SetValue(this, Convert.ToDateTime(row[field.Name]));
                            break;
                        case "Double":
                            GetType().GetField(field.Name).SetValue(this, Convert.ToDouble(row[field.Name]));
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Applied to every string column that CategoryBranch copies and to brand IDs. DString
        /// values are escaped separately with SecurityElement.Escape.
        /// </summary>
        private static string Escape(string text) {
            // Ampersands and angle brackets become XML entities, and single quotes become \'.
            return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("'", "\\'").Replace('"', '"');
        }

        #region Products

        /// <summary>
        /// Common fill entry point for the catalog lists. Several lists also have overloads that
        /// take a good or group ID.
        /// </summary>
        private interface ICatalogItemList {
            void Fill();
        }

        /// <summary>
        /// Loads the goods to publish and renders them inside a Products element.
        /// </summary>
        public class _Products : List<_Product>, ICatalogItemList {
            /// <summary>
            /// Runs two queries. The first selects non-deleted goods with a non-blank code in
            /// GroupFilter groups that match the usability list. The second takes every good with
            /// the same columns and serves only as the stock source for recipe quantities. The
            /// brand and price columns come from goodsIDField and syncPriceOutField.
            /// </summary>
            public void Fill() {

                // ProductQuantity sums Store.Qtty over all objects. ProductCreatedTimestamp is the
                // latest operation time recorded for the good.
                string selectCommand =
                    "SELECT " +
                        "ID AS ProductID, " +
                        "Catalog2 AS ProductClassId, " +
                        "Code AS ProductCode, " +
                        "Name AS name, " +
                        "GroupID AS CategoryId, " +
                        goodsIDField.ToString() + " AS BrandID, " +
                        "'yes' AS ProductIsActive, " +
                        syncPriceOutField + " AS ProductPrice, " +
                        "Ratio AS ProductWeight, " +
                        "Description AS description, " +
                        "(SELECT SUM(Qtty) FROM Store b WHERE b.GoodID = a.ID) AS ProductQuantity, " +
                        "(SELECT MAX(UserRealTime) FROM Operations WHERE GoodID = a.ID) AS ProductCreatedTimestamp, " +
                        "PriceOut1 AS ProductDistributorPrice, " +
                        "IsRecipe " +
                    "FROM Goods a " +
                    "WHERE Code NOT IN ('',' ') AND LEN(Code)>0 AND GroupID in " + GroupFilter + " AND Deleted = 0 AND IsVeryUsed IN " + usability;

                string selectCommand1 =
                    "SELECT " +
                        "ID AS ProductID, " +
                        "Catalog2 AS ProductClassId, " +
                        "Code AS ProductCode, " +
                        "Name AS name, " +
                        "GroupID AS CategoryId, " +
                        "Catalog1 AS BrandID, " +
                        "'yes' AS ProductIsActive, " +
                        syncPriceOutField + " AS ProductPrice, " +
                        "Ratio AS ProductWeight, " +
                        "Description AS description, " +
                        "(SELECT SUM(Qtty) FROM Store b WHERE b.GoodID = a.ID) AS ProductQuantity, " +
                        "(SELECT MAX(UserRealTime) FROM Operations WHERE GoodID = a.ID) AS ProductCreatedTimestamp, " +
                        "PriceOut1 AS ProductDistributorPrice, " +
                        "IsRecipe " +
                    "FROM Goods a";

                // With object groups configured, both queries count stock only in objects whose
                // group is listed. Recipe quantities are then also based on those objects only.
                if (!string.IsNullOrEmpty(objectsGroupsList)) {
                    selectCommand =
                        "SELECT " +
                            "ID AS ProductID, " +
                            "Catalog2 AS ProductClassId, " +
                            "Code AS ProductCode, " +
                            "Name AS name, " +
                            "GroupID AS CategoryId, " +
                            goodsIDField.ToString() + " AS BrandID, " +
                            "'yes' AS ProductIsActive, " +
                            syncPriceOutField + " AS ProductPrice, " +
                            "Ratio AS ProductWeight, " +
                             "Description AS description, " +
                            "(SELECT SUM(Qtty) FROM Store b WHERE b.GoodID = a.ID AND b.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + objectsGroupsIDList + "0))) AS ProductQuantity, " +
                            "(SELECT MAX(UserRealTime) FROM Operations WHERE GoodID = a.ID) AS ProductCreatedTimestamp, " +
                            "PriceOut1 AS ProductDistributorPrice, " +
                            "IsRecipe " +
                        "FROM Goods a " +
                        "WHERE Code NOT IN ('',' ') AND LEN(Code)>0 AND GroupID in " + GroupFilter + " AND Deleted = 0 AND IsVeryUsed IN " + usability;

                    selectCommand1 =
                        "SELECT " +
                            "ID AS ProductID, " +
                            "Catalog2 AS ProductClassId, " +
                            "Code AS ProductCode, " +
                            "Name AS name, " +
                            "GroupID AS CategoryId, " +
                            "Catalog1 AS BrandID, " +
                            "'yes' AS ProductIsActive, " +
                            syncPriceOutField + " AS ProductPrice, " +
                            "Ratio AS ProductWeight, " +
                             "Description AS description, " +
                             "(SELECT SUM(Qtty) FROM Store b WHERE b.GoodID = a.ID AND b.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + objectsGroupsIDList + "0))) AS ProductQuantity, " +
                             "(SELECT MAX(UserRealTime) FROM Operations WHERE GoodID = a.ID) AS ProductCreatedTimestamp, " +
                            "PriceOut1 AS ProductDistributorPrice, " +
                            "IsRecipe " +
                        "FROM Goods a";
                }


                // ds1 is handed to every product, so the unfiltered query runs once per upload
                // instead of once per product.
                DataSet ds = db.ExecuteDataset(selectCommand);
                DataSet ds1 = db.ExecuteDataset(selectCommand1);

                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _Product(row, ds1));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<Products>";
                foreach (_Product product in this) {
                    retval += product.ToString();
                }
                retval += "</Products>";
                return retval;
            }
        }

        /// <summary>
        /// One published good with its price, stock, brand, class, category, barcode attribute and
        /// lot-based variants.
        /// </summary>
        public class _Product : CatalogItemBase {
            public string ProductID;
            public string ProductCode;//Goods.Code
            public DString ProductName;//Goods.Name
            public DString ProductDescription;//Goods.Description
            public DString ProductDetailedDescription;
            public string ProductQuantity;//SUM(Store.Qtty)
            public string ProductPrice;
            public string currencycode;//"BGN"
            public string listingprice;//same as ProductPrice
            public string ProductDistributorPrice;//Goods."PriceOut1"
            public string ProductWeight;//Goods."Ratio"
            public string units;//"kgs";
            public string ProductIsEgood;//"false"
            public string ProductUrl;//NULL
            public string ProductCreatedTimestamp;//MAX(Operations."UserRealTime")
            public string ProductClassID;//Goods."Catalog2"
            public DString ProductClassName;//Goods."Catalog2"
            public string ProductIsActive;//"yes" or "no"
            public string IsRecipe;
            /// <summary>
            /// Category object taken from the catalog. Its XML is written inside the product.
            /// </summary>
            public _Category Category;
            public string BrandID;
            public DString BrandName;

            public string CategoryID;//Goods."GroupID"

            /// <summary>
            /// Stocked lots of this good. When the list is empty, the product is written without
            /// option groups or variants.
            /// </summary>
            public _ProductVariants ProductVariants;
            public _ProductAttributeValues ProductAttributeValues;
            public _OptionGroups OptionGroups;

            /// <summary>
            /// The base constructor has already copied the matching columns when this body runs, so
            /// listingprice gets the database price. The constructor then looks up the category and
            /// loads the variants, barcode attribute and option groups for this good. It also adds
            /// names under cultureName, and for a recipe with no stock it derives a quantity from
            /// the ingredients.
            /// </summary>
            public _Product(DataRow row, DataSet dataSet) : base(row) {
                ProductName = new DString();
                ProductDescription = new DString();
                ProductDetailedDescription = new DString();
                currencycode = defaultCurrency;
                listingprice = ProductPrice;
                units = "kgs";
                ProductIsEgood = "false";

                // Both lookups need the good's group to be in catalog.Categories. That list holds
                // only groups in GroupFilter whose codes are longer than two characters.
                Category = catalog.Categories.Find(item => item.CategoryID == row["CategoryId"].ToString());
                CategoryID = catalog.Categories.Find(item => item.CategoryID == row["CategoryId"].ToString()).CategoryID;

                ProductVariants = new _ProductVariants();
                ProductVariants.Fill(ProductID);
                // Every variant is given the product's price in place of the lot price its query
                // returned. Each variant's listingprice keeps the lot price, because the variant
                // constructor copied it earlier.
                for (int i = 0; i < ProductVariants.Count; i++) {
                    ProductVariants[i].ProductVariantPrice = ProductPrice;
                }
                ProductAttributeValues = new _ProductAttributeValues();
                ProductAttributeValues.Fill(ProductID);
                ProductClassName = new DString();
                BrandName = new DString();

                OptionGroups = new _OptionGroups();
                // Option groups are built per product, with the good's ID appended to each group
                // ID.
                OptionGroups.Fill(Convert.ToInt32(ProductID));

                // Raw column text goes through DString.Add, which escapes it and copies it into
                // every language that is still empty.
                if (row.Table.Columns.Contains("name")) ProductName.Add(cultureName, row["name"].ToString());
                if (row.Table.Columns.Contains("description")) ProductDescription.Add(cultureName, row["description"].ToString());
                // Class and brand names reuse their ID columns, since the ID and the name are the
                // same text.
                if (row.Table.Columns.Contains("ProductClassID")) ProductClassName.Add(cultureName, row["ProductClassID"].ToString());
                if (row.Table.Columns.Contains("BrandID")) BrandName.Add(cultureName, row["BrandID"].ToString());
                // A missing stock sum, for a good with no store rows, becomes "0".
                if (string.IsNullOrEmpty(ProductQuantity)) {
                    ProductQuantity = "0";
                }
                // Recipe goods without stock of their own get a quantity derived from the stock of
                // their ingredients. Goods with stock keep their own quantity.
                if (ProductQuantity == "0" && IsRecipe != "0") {
                    int min = 0;
                    bool minFound = false;
                    // The first type 21 operation of the good gives an Acct number. The type 20
                    // lines with that same Acct are then read as goods, each with its quantity.
                    string selectCommand = "SELECT TOP 1 Acct FROM Operations WHERE GoodID = " + ProductID + " AND OperType = 21";
                    DataSet ds = db.ExecuteDataset(selectCommand);
                    if (ds.Tables[0].Rows.Count > 0) {
                        int acct = Convert.ToInt32(ds.Tables[0].Rows[0][0]);
                        selectCommand = "SELECT GoodID, Qtty FROM Operations WHERE OperType=20 AND Acct=" + acct.ToString();
                        ds = db.ExecuteDataset(selectCommand);
                        if (ds.Tables[0].Rows.Count > 0) {
                            foreach (DataRow itemRow in ds.Tables[0].Rows) {
                                int goodID = Convert.ToInt32(itemRow[0]);
                                int qty = Convert.ToInt32(itemRow[1]);
                                int storeQty = 0;
                                // Ingredient stock comes from the unfiltered goods data, so
                                // ingredients outside the published groups still count.
                                DataRow[] rs = dataSet.Tables[0].Select("ProductID = " + goodID.ToString());
                                if (rs.Length > 0) {
                                    foreach (DataRow it in rs) {
                                        storeQty += it["ProductQuantity"] is DBNull ? 0 : Convert.ToInt32(it["ProductQuantity"]);
                                    }
                                }
                                // Lines with zero quantity are skipped, which avoids division by
                                // zero. The result is the smallest integer quotient: an ingredient
                                // needing 2 with 9 in stock and one needing 3 with 10 give min(4,
                                // 3) = 3.
                                if (qty != 0) {
                                    if (!minFound) {
                                        min = storeQty / qty;
                                        minFound = true;
                                    }
                                    if (min > storeQty / qty) {
                                        min = storeQty / qty;
                                    }
                                }
                            }
                        }
                    }
                    // With no matching operation or no nonzero line, min stays 0.
                    ProductQuantity = min.ToString("0");
                }
            }

            public _Product() {
            }

            /// <summary>
            /// Writes the product's elements in a fixed order. Each DString expands to one child
            /// element per language key, and the brand is written as Brand or Manufacturer
            /// depending on boolOption0.
            /// </summary>
            public override string ToString() {
                string retval = "";
                retval += "<Product>";
                retval += "<ProductID>" + ProductID + "</ProductID>";
                retval += "<ProductCode>" + ProductCode + "</ProductCode>";
                retval += "<ProductQuantity>" + ProductQuantity + "</ProductQuantity>";
                retval += "<ProductPrice  currencycode=\"" + currencycode + "\" listingprice=\"" + listingprice + "\">" + ProductPrice + "</ProductPrice>";
                retval += "<ProductWeight units=\"" + units + "\">" + ProductWeight + "</ProductWeight>";
                retval += "<ProductIsEgood>" + ProductIsEgood + "</ProductIsEgood>";
                retval += "<ProductIsActive>" + ProductIsActive + "</ProductIsActive>";
                retval += "<ProductClassID>" + ProductClassID + "</ProductClassID>";
                retval += "<ProductClassName>";
                foreach (KeyValuePair<string, string> pair in ProductClassName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</ProductClassName>";
                if (!boolOption0) {
                    retval += "<BrandID>" + BrandID + "</BrandID>";
                    retval += "<BrandName>";
                    foreach (KeyValuePair<string, string> pair in BrandName) {
                        retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                    }
                    retval += "</BrandName>";
                } else {
                    retval += "<ManufacturerID>" + BrandID + "</ManufacturerID>";
                    retval += "<ManufacturerName>";
                    foreach (KeyValuePair<string, string> pair in BrandName) {
                        retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                    }
                    retval += "</ManufacturerName>";
                }
                retval += "<CategoryID>" + CategoryID + "</CategoryID>";
                retval += "<ProductDistributorPrice currencycode=\"" + currencycode + "\">" + ProductDistributorPrice + "</ProductDistributorPrice>";
                retval += "<ProductName>";
                foreach (KeyValuePair<string, string> pair in ProductName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</ProductName>";
                retval += "<ProductDescription>";
                foreach (KeyValuePair<string, string> pair in ProductDescription) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</ProductDescription>";

                retval += ProductAttributeValues.ToString();
                // Option groups and variants are written only when the good has at least one
                // stocked lot.
                if (ProductVariants.Count > 0) {
                    retval += OptionGroups.ToString();
                    retval += ProductVariants.ToString();
                }

                retval += Category.ToString();

                retval += "</Product>";
                return retval;
            }
        }

        #region ProductAttributeValues

        /// <summary>
        /// Barcode attribute value of one good.
        /// </summary>
        public class _ProductAttributeValues : List<_ProductAttributeValue>, ICatalogItemList {
            /// <summary>
            /// Returns one row for the good ID, pairing the constant attribute code Barcode with
            /// Barcode1. The ID is spliced into the SQL as text.
            /// </summary>
            public void Fill(string goodID) {
                string selectCommand =
                    "SELECT " +
                        "'Barcode' AS AttributeCode, " +
                        "Barcode1 AS ProductAttributeValueText " +
                    "FROM Goods a WHERE a.ID = " + goodID;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _ProductAttributeValue(row));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductAttributeValues>";
                foreach (_ProductAttributeValue productAttributeValue in this) {
                    retval += productAttributeValue.ToString();
                }
                retval += "</ProductAttributeValues>";
                return retval;
            }

            public void Fill() {

            }
        }

        /// <summary>
        /// A barcode value written under the attribute code that _Attributes declares.
        /// </summary>
        public class _ProductAttributeValue : CatalogItemBase {
            public string AttributeCode;//"Barcode"
            public string ProductAttributeValueText;//Goods."Barcode1"

            public _ProductAttributeValue(DataRow row) : base(row) {
            }

            public _ProductAttributeValue() {
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductAttributeValue>";
                retval += "<AttributeCode>" + AttributeCode + "</AttributeCode>";
                retval += "<ProductAttributeValueText>" + ProductAttributeValueText + "</ProductAttributeValueText>";
                retval += "</ProductAttributeValue>";
                return retval;
            }
        }

        #endregion

        #region ProductVariants

        /// <summary>
        /// Stocked lots of one good, each written as one variant.
        /// </summary>
        public class _ProductVariants : List<_ProductVariant>, ICatalogItemList {
            public void Fill() {

            }

            /// <summary>
            /// Selects every store row of the good with positive quantity, joined to its lot. IDs
            /// are offset by 1000000, so store row 42 gives variant 1000042. The price is PriceOut
            /// of the first type 1 operation on that lot.
            /// </summary>
            public void Fill(string goodID) {
                string selectCommand = "";

                selectCommand = AddQuery(selectCommand,
                    " SELECT DISTINCT " +
                        "(1000000 + store.ID) AS ProductVariantID, " +
                        "Goods.Code AS ProductVariantCode, " +
                        "GoodId AS product_id, " +
                        "Lot AS option_value1, " +
                        "SerialNo AS option_value2, " +
                        "Location AS option_value3, " +
                        "(1000000 + store.ID) AS option_value_id, " +
                        "Qtty as ProductVariantQuantity, " +
                        "(SELECT TOP 1 PriceOut FROM Operations WHERE OperType = 1 AND Operations.LotID = Lots.ID) AS ProductVariantPrice, " +
                        "Ratio AS ProductVariantWeight " +
                    "FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.ID =  " + goodID);

                DataSet ds = db.ExecuteDataset(selectCommand);
                int count = 0;
                foreach (DataRow row in ds.Tables[0].Rows) {
                    count++;
                    _ProductVariant item = new _ProductVariant(row);
                    // Appending the variant ID makes each code unique, for example A100-1000042.
                    // SaveOrder cuts incoming codes at the first hyphen to recover A100.
                    item.ProductVariantCode = item.ProductVariantCode + "-" + item.ProductVariantID;
                    Add(item);
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductVariants>";
                foreach (_ProductVariant productVariant in this) {
                    retval += productVariant.ToString();
                }
                retval += "</ProductVariants>";
                return retval;
            }
        }

        /// <summary>
        /// One lot row written as a variant, with up to three options taken from lot, serial number
        /// and location.
        /// </summary>
        public class _ProductVariant : CatalogItemBase {
            public string ProductVariantID;//(1000000 + store.ID)
            public string ProductVariantCode;//Goods."Code"
            public string ProductVariantQuantity;//Store."Qtty"
            public string ProductVariantPrice;
            public string currencycode;//"BGN"
            public string listingprice;//same as ProductPrice
            public string ProductVariantWeight;//Goods."Ratio"
            public string units;//"kgs";

            public _Options ProductVariantOptions;

            /// <summary>
            /// listingprice copies the lot price already set by the base constructor. Each enabled
            /// option becomes a local option whose group reference is the fixed group number
            /// followed by the six-digit product ID. For example, product 57 gives 1000111000057,
            /// the same ID that _OptionGroup writes for that product.
            /// </summary>
            public _ProductVariant(DataRow row) : base(row) {
                currencycode = defaultCurrency;
                listingprice = ProductVariantPrice;
                units = "kgs";

                ProductVariantOptions = new _Options();
                if (!string.IsNullOrEmpty(option1)) {
                    _Option option = new _Option();
                    option.refGlobalOptionGroupId = "1000111" + Convert.ToInt32(row["product_id"]).ToString("000000");
                    option.scope = "local";
                    option.OptionName.Add(cultureName, row["option_value1"].ToString());
                    ProductVariantOptions.Add(option);
                }

                if (!string.IsNullOrEmpty(option2)) {
                    _Option option = new _Option();
                    option.refGlobalOptionGroupId = "1000112" + Convert.ToInt32(row["product_id"]).ToString("000000");
                    option.scope = "local";
                    option.OptionName.Add(cultureName, row["option_value2"].ToString());
                    ProductVariantOptions.Add(option);
                }

                if (!string.IsNullOrEmpty(option3)) {
                    _Option option = new _Option();
                    option.refGlobalOptionGroupId = "1000113" + Convert.ToInt32(row["product_id"]).ToString("000000");
                    option.scope = "local";
                    option.OptionName.Add(cultureName, row["option_value3"].ToString());
                    ProductVariantOptions.Add(option);
                }
            }

            public _ProductVariant() {
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductVariant>";
                retval += "<ProductVariantID>" + ProductVariantID + "</ProductVariantID>";
                retval += "<ProductVariantCode>" + ProductVariantCode + "</ProductVariantCode>";
                retval += "<ProductVariantQuantity>" + ProductVariantQuantity + "</ProductVariantQuantity>";
                retval += "<ProductVariantWeight units=\"" + units + "\">" + ProductVariantWeight + "</ProductVariantWeight>";
                retval += "<ProductVariantPrice currencycode=\"" + currencycode + "\" listingprice=\"" + listingprice + "\">" + ProductVariantPrice + "</ProductVariantPrice>";
                retval += ProductVariantOptions.ToString();
                retval += "</ProductVariant>";
                return retval;
            }
        }

        #endregion

        #region OptionGroups

        /// <summary>
        /// Option groups for the enabled options, one group per option name.
        /// </summary>
        public class _OptionGroups : List<_OptionGroup>, ICatalogItemList {
            /// <summary>
            /// Unions one constant row per enabled option. Each row depends on the Goods row with
            /// ID 1, so the result is empty when that good does not exist. Option names are spliced
            /// into the SQL as literals, and with no option enabled the method returns before
            /// querying.
            /// </summary>
            public void Fill() {
                string selectCommand = "";

                if (!string.IsNullOrEmpty(option1)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000111 AS GlobalOptionGroupID, 'variant' AS type, '" + option1 + "' AS name FROM Goods WHERE goods.ID = 1");
                }
                if (!string.IsNullOrEmpty(option2)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000112 AS GlobalOptionGroupID, 'variant' AS type, '" + option2 + "' AS name FROM Goods WHERE goods.ID = 1");
                }
                if (!string.IsNullOrEmpty(option3)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000113 AS GlobalOptionGroupID, 'variant' AS type, '" + option3 + "' AS name FROM Goods WHERE goods.ID = 1");
                }

                if (string.IsNullOrEmpty(selectCommand)) return;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _OptionGroup(row));
                }
            }

            /// <summary>
            /// Returns the same rows as Fill(), but each group is built for the given good, so its
            /// ID and its option list are specific to that product.
            /// </summary>
            public void Fill(int goodID) {
                string selectCommand = "";

                if (!string.IsNullOrEmpty(option1)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000111 AS GlobalOptionGroupID, 'variant' AS type, '" + option1 + "' AS name FROM Goods WHERE goods.ID = 1");
                }
                if (!string.IsNullOrEmpty(option2)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000112 AS GlobalOptionGroupID, 'variant' AS type, '" + option2 + "' AS name FROM Goods WHERE goods.ID = 1");
                }
                if (!string.IsNullOrEmpty(option3)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT 1000113 AS GlobalOptionGroupID, 'variant' AS type, '" + option3 + "' AS name FROM Goods WHERE goods.ID = 1");
                }

                if (string.IsNullOrEmpty(selectCommand)) return;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _OptionGroup(row, goodID));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<OptionGroups>";
                foreach (_OptionGroup optionGroup in this) {
                    retval += optionGroup.ToString();
                }
                retval += "</OptionGroups>";
                return retval;

            }
        }

        /// <summary>
        /// Variant option group, written as a local group together with its option values.
        /// </summary>
        public class _OptionGroup : CatalogItemBase {
            public string GlobalOptionGroupID;//1000111, 1000112, 1000113
            public string OptionGroupCode;
            public DString OptionGroupName;
            public _Options Options;
            public string type;

            /// <summary>
            /// The base constructor fills GlobalOptionGroupID from the integer column as text such
            /// as 1000111, and Options.Fill matches that text against its cases. This option list
            /// spans every stocked good in GroupFilter.
            /// </summary>
            public _OptionGroup(DataRow row) : base(row) {
                OptionGroupName = new DString();
                Options = new _Options();
                Options.Fill(GlobalOptionGroupID);
                OptionGroupCode = GlobalOptionGroupID;
                type = "variant";

                if (row.Table.Columns.Contains("name")) OptionGroupName.Add(cultureName, row["name"].ToString());
            }

            /// <summary>
            /// Fills the options for this good before suffixing the ID, because _Options.Fill
            /// switches on the bare group number. Afterwards 1000111 becomes 1000111000057 for good
            /// 57.
            /// </summary>
            public _OptionGroup(DataRow row, int goodID) : base(row) {
                OptionGroupName = new DString();
                Options = new _Options();
                Options.Fill(GlobalOptionGroupID, goodID);
                OptionGroupCode = GlobalOptionGroupID;
                type = "variant";

                if (row.Table.Columns.Contains("name")) OptionGroupName.Add(cultureName, row["name"].ToString());

                GlobalOptionGroupID += goodID.ToString("000000");
            }

            public _OptionGroup() {
            }

            /// <summary>
            /// Options are written inline with their names only, without the scope and group
            /// reference that _Option.ToString adds.
            /// </summary>
            public override string ToString() {
                string retval = "";
                retval += "<OptionGroup type=\"" + type + "\" scope =\"local\">";
                retval += "<LocalOptionGroupID>" + GlobalOptionGroupID + "</LocalOptionGroupID>";
                retval += "<OptionGroupName>";
                foreach (KeyValuePair<string, string> pair in OptionGroupName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</OptionGroupName>";
                foreach (_Option option in Options) {
                    retval += "<Option>";
                    retval += "<OptionName>";
                    foreach (KeyValuePair<string, string> pair in option.OptionName) {
                        retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                    }
                    retval += "</OptionName>";
                    retval += "</Option>";
                }
                retval += "</OptionGroup>";
                return retval;
            }
        }

        /// <summary>
        /// Option values of a group or of a variant. ToString wraps them in a ProductVariantOptions
        /// element.
        /// </summary>
        public class _Options : List<_Option>, ICatalogItemList {
            /// <summary>
            /// Unions one query per enabled option over all stocked lots in GroupFilter. With no
            /// option enabled, a fallback query filtered on Store ID -2 runs instead. None of these
            /// columns is named name, so the resulting options carry no name.
            /// </summary>
            public void Fill() {
                string selectCommand = "";

                if (!string.IsNullOrEmpty(option1)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT DISTINCT store.ID AS ProductVariantId, ('option1' + Lot + CAST(GoodID AS varchar(10))) AS LocalOptionId FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                }
                if (!string.IsNullOrEmpty(option2)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT DISTINCT store.ID AS ProductVariantId, ('option2' + SerialNo + CAST(GoodID AS varchar(10))) AS LocalOptionId FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                }
                if (!string.IsNullOrEmpty(option3)) {
                    selectCommand = AddQuery(selectCommand,
                        " SELECT DISTINCT store.ID AS ProductVariantId, ('option3' + Location + CAST(GoodID AS varchar(10))) AS LocalOptionId FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                }
                if (string.IsNullOrEmpty(selectCommand)) {
                    selectCommand = "SELECT NULL AS ProductVariantId, NULL AS LocalOptionGroupId FROM Store WHERE ID = -2";
                }

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _Option(row));
                }
            }

            /// <summary>
            /// Returns the distinct lot, serial number or location values among stocked goods in
            /// GroupFilter, chosen by the bare group number. Each option refers back to that
            /// number.
            /// </summary>
            public void Fill(string optionGroupID) {
                string selectCommand = "";

                switch (optionGroupID) {
                    case "1000111":
                        if (!string.IsNullOrEmpty(option1)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT Lot AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                        }
                        break;
                    case "1000112":
                        if (!string.IsNullOrEmpty(option2)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT SerialNo AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                        }
                        break;
                    case "1000113":
                        if (!string.IsNullOrEmpty(option3)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT Location AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter);
                        }
                        break;
                }

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    _Option item = new _Option(row);
                    item.refGlobalOptionGroupId = optionGroupID;
                    Add(item);
                }
            }

            /// <summary>
            /// Same as the overload above, but limited to one good. Each option refers to the group
            /// number followed by the six-digit good ID.
            /// </summary>
            public void Fill(string optionGroupID, int goodID) {
                string selectCommand = "";

                switch (optionGroupID) {
                    case "1000111":
                        if (!string.IsNullOrEmpty(option1)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT Lot AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.Id = " + goodID.ToString());
                        }
                        break;
                    case "1000112":
                        if (!string.IsNullOrEmpty(option2)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT SerialNo AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.Id = " + goodID.ToString());
                        }
                        break;
                    case "1000113":
                        if (!string.IsNullOrEmpty(option3)) {
                            selectCommand = AddQuery(selectCommand,
                                " SELECT DISTINCT Location AS name FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.Id = " + goodID.ToString());
                        }
                        break;
                }

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    _Option item = new _Option(row);
                    item.refGlobalOptionGroupId = optionGroupID + goodID.ToString("000000");
                    Add(item);
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductVariantOptions>";
                foreach (_Option option in this) {
                    retval += option.ToString();
                }
                retval += "</ProductVariantOptions>";
                return retval;
            }
        }

        /// <summary>
        /// One option value, with its scope and the ID of the group it belongs to.
        /// </summary>
        public class _Option : CatalogItemBase {
            public DString OptionName;
            public string scope;
            public string refGlobalOptionGroupId;

            /// <summary>
            /// When a name column is present, its text becomes the option name under cultureName.
            /// </summary>
            public _Option(DataRow row) : base(row) {
                OptionName = new DString();
                scope = "local";
                if (row.Table.Columns.Contains("name")) OptionName.Add(cultureName, row["name"].ToString());
            }

            public _Option() {
                OptionName = new DString();
            }

            public override string ToString() {
                string retval = "";
                retval += "<Option scope=\"" + scope + "\" refLocalOptionGroupId=\"" + refGlobalOptionGroupId + "\">";
                retval += "<OptionName>";
                foreach (KeyValuePair<string, string> pair in OptionName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</OptionName>";
                retval += "</Option>";
                return retval;
            }
        }

        #endregion

        #region Attribute

        /// <summary>
        /// Declares the single Barcode attribute that every product's attribute values refer to.
        /// </summary>
        public class _Attributes : List<_Attribute>, ICatalogItemList {
            /// <summary>
            /// Returns one constant row when the Goods row with ID 1 exists. The Code column
            /// matches no field and is not read.
            /// </summary>
            public void Fill() {
                string selectCommand =
                    "SELECT DISTINCT " +
                        "'Barcode' AS AttributeCode, " +
                        "'Barcode' AS Code, " +
                        "'Баркод' AS name FROM Goods WHERE ID = 1";

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _Attribute(row));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<Attributes>";
                foreach (_Attribute item in this) {
                    retval += item.ToString();
                }
                retval += "</Attributes>";
                return retval;
            }
        }

        /// <summary>
        /// Attribute definition, written with a fixed type and fixed display and search flags.
        /// </summary>
        public class _Attribute : CatalogItemBase {
            public string AttributeCode;//DISTINCT 'Barcode'
            public DString AttributeName;//DISTINCT 'Баркод'
            public DString AttributeUnit;
            public string AttributeType;//"text"
            public string AttributeValidator;
            public string AttributeApplyToAllProducts;//"false"
            public string AttributeShowAfterDescription;//"true"
            public string AttributeShowInTab;//"true"
            public string AttributeIsSearchable;//"true"
            public string AttributeIsComparable;//"true"
            public string AttributeIsFilterable;//"true"
            public string AttributeFilterWidget;//"text"
            public string AttributeFilterWidgetHideIrrelevant;
            public string AttributeFilterWidgetShowCounts;


        

            /// <summary>
            /// AttributeCode comes from the row through the base constructor. The type and flags
            /// are fixed strings set here.
            /// </summary>
            public _Attribute(DataRow row) : base(row) {
                AttributeName= new DString();
                AttributeUnit = new DString();
                AttributeType = "text";
                AttributeApplyToAllProducts = "false";   
                AttributeShowAfterDescription = "true"; 
                AttributeShowInTab = "true";  
                AttributeIsSearchable = "true";  
                AttributeIsComparable = "true";  
                AttributeIsFilterable = "true";  
                AttributeFilterWidget = "text"; 

                if (row.Table.Columns.Contains("name")) AttributeName.Add(cultureName, row["name"].ToString());
            }

            public _Attribute() {
            }

            public override string ToString() {
                string retval = "";
                retval += "<Attribute>";
                retval += "<AttributeCode>" + AttributeCode + "</AttributeCode>";
                retval += "<AttributeType>" + AttributeType + "</AttributeType>";
                retval += "<AttributeApplyToAllProducts>" + AttributeApplyToAllProducts + "</AttributeApplyToAllProducts>";
                retval += "<AttributeShowAfterDescription>" + AttributeShowAfterDescription + "</AttributeShowAfterDescription>";
                retval += "<AttributeShowInTab>" + AttributeShowInTab + "</AttributeShowInTab>";
                retval += "<AttributeIsSearchable>" + AttributeIsSearchable + "</AttributeIsSearchable>";
                retval += "<AttributeIsComparable>" + AttributeIsComparable + "</AttributeIsComparable>";
                retval += "<AttributeIsFilterable>" + AttributeIsFilterable + "</AttributeIsFilterable>";
                retval += "<AttributeFilterWidget>" + AttributeFilterWidget + "</AttributeFilterWidget>";
                retval += "<AttributeName>";
                foreach (KeyValuePair<string, string> pair in AttributeName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</AttributeName>";
                retval += "</Attribute>";
                return retval;
            }
        }

        #endregion

        #region ProductClass

        /// <summary>
        /// Holds the distinct non-blank Catalog2 values of goods in GroupFilter. Each value serves
        /// as both class ID and name, so products refer to classes by that text.
        /// </summary>
        public class _ProductClasses : List<_ProductClass>, ICatalogItemList {
            public void Fill() {
                string selectCommand =
                    "SELECT DISTINCT " +
                        "[Catalog2] AS ProductClassID, " +
                        "[Catalog2] AS name " +
                    "FROM Goods WHERE [Catalog2] NOT IN ('',' ') AND LEN(Catalog2)>0 " + " AND Goods.GroupID in " + GroupFilter;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _ProductClass(row));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductClasses>";
                foreach (_ProductClass productClass in this) {
                    retval += productClass.ToString();
                }
                retval += "</ProductClasses>";
                return retval;
            }
        }

        public class _ProductClass : CatalogItemBase {
            public string ProductClassID;//Goods."Catalog2"
            public DString ProductClassName;//Goods."Catalog2"

            public _ProductClass(DataRow row) : base(row) {
                ProductClassName = new DString();
                if (row.Table.Columns.Contains("name")) ProductClassName.Add(cultureName, row["name"].ToString());
            }

            public _ProductClass() {
            }

            public override string ToString() {
                string retval = "";
                retval += "<ProductClass>";
                retval += "<ProductClassID>" + ProductClassID + "</ProductClassID>";
                retval += "<ProductClassName>";
                foreach (KeyValuePair<string, string> pair in ProductClassName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</ProductClassName>";
                retval += "</ProductClass>";
                return retval;
            }
        }

        #endregion

        #region Brand

        /// <summary>
        /// Holds the distinct non-blank values of the goodsIDField column among goods in
        /// GroupFilter.
        /// </summary>
        public class _Brands : List<_Brand>, ICatalogItemList {
            public void Fill() {
                string selectCommand =
                    "SELECT DISTINCT " +
                        goodsIDField.ToString() + " AS name " +
                    "FROM Goods WHERE " + goodsIDField.ToString() + " NOT IN ('',' ') AND LEN(" + goodsIDField.ToString() + ")>0 " + " AND Goods.GroupID in " + GroupFilter;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _Brand(row));
                }
            }

            /// <summary>
            /// Wraps the brands as Brands or Manufacturers according to boolOption0, matching how
            /// each product names its brand.
            /// </summary>
            public override string ToString() {
                if (!boolOption0) {
                    string retval = "";
                    retval += "<Brands>";
                    foreach (_Brand brand in this) {
                        retval += brand.ToString();
                    }
                    retval += "</Brands>";
                    return retval;
                }
                else {
                    string retval = "";
                    retval += "<Manufacturers>";
                    foreach (_Brand brand in this) {
                        retval += brand.ToString();
                    }
                    retval += "</Manufacturers>";
                    return retval;
                }
            }
        }

        public class _Brand : CatalogItemBase {
            public string BrandID;
            public string BrandWebsite;//NULL
            public DString BrandName;
            public DString BrandDescription;//NULL
            public string CustomUrls;//NULL

            /// <summary>
            /// The value becomes both the ID, passed through Escape like the products' BrandID
            /// column, and the name, escaped by DString. Product and brand IDs are therefore the
            /// same text.
            /// </summary>
            public _Brand(DataRow row) : base(row) {
                BrandName = new DString();
                BrandDescription = new DString();
                if (row.Table.Columns.Contains("name")) {
                    BrandID = Escape(row["name"].ToString());
                    BrandName.Add(cultureName, row["name"].ToString());
                }
            }

            public _Brand() {
            }

            public override string ToString() {
                if (!boolOption0) {
                    string retval = "";
                    retval += "<Brand>";
                    retval += "<BrandID>" + BrandID + "</BrandID>";
                    retval += "<BrandName>";
                    foreach (KeyValuePair<string, string> pair in BrandName) {
                        retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                    }
                    retval += "</BrandName>";
                    retval += "</Brand>";
                    return retval;
                } else {
                    string retval = "";
                    retval += "<Manufacturer>";
                    retval += "<ManufacturerID>" + BrandID + "</ManufacturerID>";
                    retval += "<ManufacturerName>";
                    foreach (KeyValuePair<string, string> pair in BrandName) {
                        retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                    }
                    retval += "</ManufacturerName>";
                    retval += "</Manufacturer>";
                    return retval;
                }
            }
        }

        #endregion

        #region Category

        public class _Categories : List<_Category>, ICatalogItemList {
            /// <summary>
            /// Selects the groups in GroupFilter whose codes are longer than two characters. The
            /// parent is the group whose code equals this code minus its last three characters, so
            /// 001002 points to 001 and a three-character code gets no parent. The top column
            /// matches no field and is not read.
            /// </summary>
            public void Fill() {
                string selectCommand =
                    "SELECT " +
                        "b.ID AS CategoryID, " +
                        "(SELECT a.ID FROM GoodsGroups a WHERE a.Code = Left(b.Code, LEN(b.Code) - 3) AND a.Code <> b.Code and LEN(b.Code) > 2) AS CategoryParentID, " +
                        "b.Name AS name, " +
                        "(SELECT '1' FROM goods WHERE b.Id = goods.GroupId  AND Catalog2 = 'top') AS [top] " +
                    "FROM GoodsGroups b WHERE LEN(b.Code)> 2 " +
                    " AND b.ID in " + GroupFilter;

                DataSet ds = db.ExecuteDataset(selectCommand);
                foreach (DataRow row in ds.Tables[0].Rows) {
                    Add(new _Category(row));
                }
            }

            public override string ToString() {
                string retval = "";
                retval += "<Categories>";
                foreach (_Category category in this) {
                    retval += category.ToString();
                }
                retval += "</Categories>";
                return retval;
            }
        }

        public class _Category : CatalogItemBase {
            public string CategoryID;
            public string CategoryParentID;
            public DString CategoryName;
            public DString CategoryDescription;//NULL
            public DString CategoryBranch;
            public string CategorySort;//NULL
            public string CustomUrls; //NULL

            /// <summary>
            /// Reads the path from groupCode by category ID, so FIllCategoryBranch must have run
            /// first. A group without ancestors gets its name alone, and others get path|name, for
            /// example Food|Drinks|Juice.
            /// </summary>
            public _Category(DataRow row) : base(row) {
                CategoryName = new DString();
                CategoryDescription = new DString();
                CategoryBranch = new DString();

                if (row.Table.Columns.Contains("name")) {
                    CategoryName.Add(cultureName, row["name"].ToString());
                }

                if (string.IsNullOrEmpty((groupCode[Convert.ToInt32(CategoryID)])[7])) {
                    CategoryBranch.Add(cultureName, (groupCode[Convert.ToInt32(CategoryID)])[6]);
                }
                else {
                    CategoryBranch.Add(cultureName, (groupCode[Convert.ToInt32(CategoryID)])[7] + "|" + (groupCode[Convert.ToInt32(CategoryID)])[6]);
                }
            }

            public _Category() {
            }

            public override string ToString() {
                string retval = "";
                retval += "<Category>";
                retval += "<CategoryID>" + CategoryID + "</CategoryID>";
                retval += "<CategoryParentID>" + CategoryParentID + "</CategoryParentID>";
                retval += "<CategoryName>";
                foreach (KeyValuePair<string, string> pair in CategoryName) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</CategoryName>";
                retval += "<CategoryBranch>";
                foreach (KeyValuePair<string, string> pair in CategoryBranch) {
                    retval += "<" + pair.Key + ">" + pair.Value + "</" + pair.Key + ">";
                }
                retval += "</CategoryBranch>";
                retval += "</Category>";
                return retval;
            }
        }
        #endregion


        #region __Order

        /// <summary>
        /// Text per language, keyed by language code. It starts with EN, BG, RU and RO all empty
        /// and is written as one child element per key.
        /// </summary>
        public class DString : Dictionary<string, string> {
            public DString() {
                Add("EN", "");
                Add("BG", "");
                Add("RU", "");
                Add("RO", "");
            }

            /// <summary>
            /// Hides Dictionary.Add instead of overriding it, so this logic runs only through a
            /// DString reference. The value is XML-escaped, replaces any earlier value for the key,
            /// and is copied into every key still holding empty text. After Add("EN", "Milk") on a
            /// new DString all four languages read Milk, while a later Add for BG changes BG alone.
            /// A key outside the four, such as DE, is added as a fifth entry.
            /// </summary>
            public new void Add(string key, string value) {
                value = System.Security.SecurityElement.Escape(value);
                if (this.ContainsKey(key)) {
                    this.Remove(key);
                }
                base.Add(key, value);
                // Keys are copied to an array first, because assigning through the indexer during
                // a foreach over Keys can invalidate the enumerator.
                string[] keys = new string[this.Keys.Count];
                this.Keys.CopyTo(keys, 0);
                foreach (var currentKey in keys) {
                    if (this[currentKey] == "") {
                        this[currentKey] = value;
                    }
                }

            }

        }

        /// <summary>
        /// Joins SELECT statements with UNION, which also removes duplicate rows. An empty starting
        /// string returns the addition unchanged.
        /// </summary>
        private static string AddQuery(string mainString, string stringToAdd) {
            if (string.IsNullOrEmpty(mainString)) {
                mainString = stringToAdd;
            } else {
                mainString += " UNION " + stringToAdd;
            }
            return mainString;
        }

        /// <summary>
        /// Saves the parsed orders one after another. For each saved order, it posts updateorder
        /// with status 5 and stores the order ID as the last order number, so the next download
        /// asks only for later orders. Orders that are not saved, including duplicates, neither
        /// update the store nor advance the number.
        /// </summary>
        private void GetOrdersData() {
            foreach (var order in Orders) {
                if (SaveOrder(order)) {
                    Uri address = new Uri(HTTPAddress + "/modules/extra/vendors/api.php");

                    using (WebClient wc = new WebClient()) {
                        NameValueCollection post_data = new NameValueCollection();
                        post_data["action"] = "updateorder";
                        post_data["username"] = UserLogin;
                        post_data["secret"] = UserPassword;
                        post_data["version"] = "1.0";
                        post_data["orderId"] = order.OrderID;
                        post_data["orderStatus"] = "5";
                        byte[] response = wc.UploadValues(address, "POST", post_data);
                        string response_string = Encoding.UTF8.GetString(response);
                        // The number is written after each order, so when a later order throws,
                        // the next download resumes after the last one that was saved.
                        GlobalData.UpdateProperty("SummercartLastOrderNumber", order.OrderID);
                    }
                }
            }
        }

        /// <summary>
        /// Finds a partner by the order's email and either updates it with the order's details or
        /// creates one when none is found. Shipping data fills the main fields, and billing data
        /// fills the display fields.
        /// </summary>
        public void SaveCustomer(_Order order) {
            // A missing email searches for an empty one. On MySQL the TOP query is followed by a
            // LIMIT query whose result replaces it. No match gives ID 0.
            object result = WHPro.dbApp.ExecuteScalar("SELECT TOP 1 ID FROM partners WHERE eMail = ?", new object[] { order.OrderCustomerEmail ?? "" });
            if (WHPro.config.DatabaseType == TDBAccessType.MySql) {
                result = WHPro.dbApp.ExecuteScalar("SELECT ID FROM partners WHERE eMail = ? LIMIT 1", new object[] { order.OrderCustomerEmail ?? "" });
            }
            int orderCustomerId = result == null ? 0 : Convert.ToInt32(result);

            // The edit branch works on WHPro.partners.Partner as this Find leaves it.
            if (WHPro.partners.Find(orderCustomerId) != INomenclature.SearchResultsType.Success) {
                TPartner partner = new TPartner();
                // Required text fields that the order does not supply get a single space.
                partner.Code = " ";
                // The company is the shipping company, or the shipping first and last name when no
                // company is given.
                partner.Company = string.IsNullOrEmpty(order.OrderShippingCompany) ? order.OrderShippingFirstName + " " + order.OrderShippingLastName : order.OrderShippingCompany;
                partner.Bulstat = " ";
                partner.Address = order.OrderShippingAddress1;
                partner.Phone = order.OrderShippingPhone;
                partner.Fax = order.OrderShippingFax;
                partner.email = order.OrderCustomerEmail;
                partner.TaxNo = " ";
                partner.MOL = order.OrderShippingFirstName + " " + order.OrderShippingLastName;
                partner.City = order.OrderShippingCity;
                partner.Search = partner.Company;
                partner.DisplayAddress = order.OrderBillingAddress1;
                partner.DisplayCompany = string.IsNullOrEmpty(order.OrderBillingCompany) ? order.OrderBillingFirstName + " " + order.OrderBillingLastName : order.OrderBillingCompany;
                partner.DisplayCity = order.OrderBillingCity;
                partner.DisplayPhone = order.OrderBillingPhone;
                partner.DisplayMOL = order.OrderShippingFirstName + " " + order.OrderShippingLastName;
                // New partners go into the group that GetSummerCartPartnerGroup finds or creates.
                partner.GroupID = GetSummerCartPartnerGroup();
                partner.PriceGroup = GoodPriceGroup.PriceOut1;
                partner.Discount = 0;
                partner.BankAcct = " ";
                partner.BankCode = " ";
                partner.BankName = " ";
                partner.BankVATAcct = " ";
                partner.Type = PartnerType.Customer;
                partner.Note1 = order.OrderCustomerInstructions;
                partner.Note2 = " ";
                partner.IsVeryUsed = true;
                partner.Disabled = false;
                partner.CardNumber = " ";
                WHPro.partners.Partner = partner;
                WHPro.partners.Add(false);
            }
            else {
                // Only contact, address, price group and note fields are overwritten. Code, tax,
                // bank data and group keep their existing values.
                TPartner partner = new TPartner();
                partner = WHPro.partners.Partner;
                partner.Company = string.IsNullOrEmpty(order.OrderShippingCompany) ? order.OrderShippingFirstName + " " + order.OrderShippingLastName : order.OrderShippingCompany;
                partner.Address = order.OrderShippingAddress1;
                partner.Phone = order.OrderShippingPhone;
                partner.Fax = order.OrderShippingFax;
                partner.email = order.OrderCustomerEmail;
                partner.MOL = order.OrderShippingFirstName + " " + order.OrderShippingLastName;
                partner.City = order.OrderShippingCity;
                partner.Search = partner.Company;
                partner.DisplayAddress = order.OrderBillingAddress1;
                partner.DisplayCompany = string.IsNullOrEmpty(order.OrderBillingCompany) ? order.OrderBillingFirstName + " " + order.OrderBillingLastName : order.OrderBillingCompany;
                partner.DisplayCity = order.OrderBillingCity;
                partner.DisplayPhone = order.OrderBillingPhone;
                partner.DisplayMOL = order.OrderShippingFirstName + " " + order.OrderShippingLastName;
                partner.PriceGroup = GoodPriceGroup.PriceOut1;
                partner.Note1 = order.OrderCustomerInstructions;
                WHPro.partners.Partner = partner;
                WHPro.partners.Edit();
            }
        }

        /// <summary>
        /// Turns one order into a sale or a customer-order document, depending on DocumentType. It
        /// returns true only when the document was saved, or in SUPTO mode printed and saved. The
        /// customer is saved first so GetPartner finds that partner, and orders already imported
        /// are skipped. It adds one line per item plus one per shipping, coupon, voucher or cod
        /// total line, then validates and saves.
        /// </summary>
        public bool SaveOrder(_Order order) {

            SaveCustomer(order);

            if (DocumentType == MIOperation.Sale) {
                // GetPartner makes the order's partner current for the Init call below.
                GetPartner(order);

                // Falls back to object 1 when ServerObject cannot be found.
                if (WHPro.objects.Find(ServerObject, false) != INomenclature.SearchResultsType.Success)
                    WHPro.objects.Find(1);

                // For order 123 the note Document123; is matched as a prefix with LIKE. The
                // closing semicolon keeps order 12, searched as Document12;, from matching
                // Document123;.
                string orderid = "Document" + order.OrderID + ";";
                if (SaleExist(orderid)) return false;
                operation = new SaleOperation(WHPro);
                ((SaleOperation)operation).Init(WHPro.partners.Partner, WHPro.objects.Object);
                operation.baseOperation.DocDate = DateTime.Now;
                operation.baseOperation.DocNote = "Document" + order.OrderID + ";";
                double orderTotal = Convert.ToDouble(order.OrderTotalPayAmount, CultureInfo.InvariantCulture);

                foreach (_Order._OrderItem item in order.OrderItems) {
                    // Cuts the code at its first hyphen, so A100-1000042 gives A100, which undoes
                    // the suffix added to variant codes. An unknown code maps to good 1.
                    int goodID = GetGoodID(item.OrderItemProductCode.Split('-')[0]);
                    WHPro.goods.Find(goodID);

                    // Amounts are parsed with the invariant culture, so 12.50 reads as 12.5
                    // whatever the local culture is.
                    double itemPrice = Convert.ToDouble(item.OrderItemPrice, CultureInfo.InvariantCulture);
                    double itemQty = Convert.ToDouble(item.OrderItemQty, CultureInfo.InvariantCulture);

                    string itemOption1 = "";
                    string itemOption2 = "";
                    string itemOption3 = "";

                    // Options are found by a group name equal to the configured option name. When
                    // an item lacks one, Find returns null, the resulting exception is swallowed,
                    // and the option stays empty.
                    if (!string.IsNullOrEmpty(Option1) || !string.IsNullOrEmpty(Option2) || !string.IsNullOrEmpty(Option3)) {
                        try {
                            if (!string.IsNullOrEmpty(Option1)) itemOption1 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option1).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                        try {
                            if (!string.IsNullOrEmpty(Option2)) itemOption2 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option2).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                        try {
                            if (!string.IsNullOrEmpty(Option3)) itemOption3 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option3).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                    }
                    // Under the work method checked here, a missing first option becomes NA, the
                    // same lot that GetGoodID uses when it delivers new service goods.
                    if (WHPro.config.WorkMethod == TWorkMethod.ExcelrisColet && string.IsNullOrEmpty(itemOption1)) itemOption1 = "NA";

                    operation.AddByID(goodID, itemQty, itemPrice, itemOption1, itemOption2, itemOption3);
                }
                // Only total lines of these four types, compared in lower case, become document
                // lines, each with quantity 1 at its amount.
                foreach (_Order._OrderTotalLine line in order.OrderTotalLines) {
                    string lowerType = line.OrderTotalLineType.ToLower();
                    if (lowerType == "shipping" || lowerType == "coupon" || lowerType == "voucher" || lowerType == "cod") {
                        // The type is passed on in the store's spelling. When the returned ID
                        // cannot be found, good 1 is used.
                        int goodId = GetGoodID(line.OrderTotalLineType);
                        if (WHPro.goods.Find(goodId) != INomenclature.SearchResultsType.Success)
                            WHPro.goods.Find(1);
                        double lineAmount = Convert.ToDouble(line.OrderTotalLineAmount, CultureInfo.InvariantCulture);
                        double qty = 1;
                        string option1 = "";
                        string option2 = "";
                        string option3 = "";

                        if (WHPro.config.WorkMethod == TWorkMethod.ExcelrisColet) option1 = "NA";

                        operation.AddByID(goodId, qty, lineAmount, option1, option2, option3);
                    }
                }
            } else {
                // The customer-order branch follows the same steps, except that it sets no
                // document date and adds its total lines without options.
                GetPartner(order);

                if (WHPro.objects.Find(ServerObject, false) != INomenclature.SearchResultsType.Success)
                    WHPro.objects.Find(1);

                string orderid = "Document" + order.OrderID + ";";
                if (OrderExist(orderid)) return false;
                operation = new OrderOperation(WHPro);
                ((OrderOperation)operation).Init(WHPro.partners.Partner, WHPro.objects.Object);
                operation.baseOperation.DocNote = "Document" + order.OrderID + ";";
                double orderTotal = Convert.ToDouble(order.OrderTotalPayAmount, CultureInfo.InvariantCulture);

                foreach (_Order._OrderItem item in order.OrderItems) {
                    int goodID = GetGoodID(item.OrderItemProductCode.Split('-')[0]);
                    WHPro.goods.Find(goodID);

                    double itemPrice = Convert.ToDouble(item.OrderItemPrice, CultureInfo.InvariantCulture);
                    double itemQty = Convert.ToDouble(item.OrderItemQty, CultureInfo.InvariantCulture);

                    string itemOption1 = "";
                    string itemOption2 = "";
                    string itemOption3 = "";

                    if (!string.IsNullOrEmpty(Option1) || !string.IsNullOrEmpty(Option2) || !string.IsNullOrEmpty(Option3)) {
                        try {
                            if (!string.IsNullOrEmpty(Option1)) itemOption1 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option1).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                        try {
                            if (!string.IsNullOrEmpty(Option2)) itemOption2 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option2).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                        try {
                            if (!string.IsNullOrEmpty(Option3)) itemOption3 = item.OrderItemLocalOptions.Find(option => option.OrderItemLocalOptionGroupName == Option3).OrderItemLocalOptionName;
                        }
                        catch (Exception) {

                        }
                    }
                    if (WHPro.config.WorkMethod == TWorkMethod.ExcelrisColet && string.IsNullOrEmpty(itemOption1)) itemOption1 = "NA";

                    operation.AddByID(goodID, itemQty, itemPrice, itemOption1, itemOption2, itemOption3);
                }
                foreach (_Order._OrderTotalLine line in order.OrderTotalLines) {
                    string lowerType = line.OrderTotalLineType.ToLower();
                    if (lowerType == "shipping" || lowerType == "coupon" || lowerType == "voucher" || lowerType == "cod") {
                        int goodId = GetGoodID(line.OrderTotalLineType);
                        if (WHPro.goods.Find(goodId) != INomenclature.SearchResultsType.Success)
                            WHPro.goods.Find(1);
                        double lineAmount = Convert.ToDouble(line.OrderTotalLineAmount, CultureInfo.InvariantCulture);
                        double qty = 1;
                        operation.AddByID(goodId, qty, lineAmount);
                    }
                }
            }

            // Outside SUPTO mode the document is validated and saved. Any InvalidData afterwards
            // is shown by column name and makes the result false, even after a successful save.
            bool result = false;

            if (!IsSUPTOModeEnabled) {
                if (operation.baseOperation.Validate() && operation.Save()) {
                    result = true;
                }
                if (operation.InvalidData != null) {
                    MessageBox.Show(operation.InvalidData.Value.ColumnName);
                    result = false;
                }
            } else {
                // In SUPTO mode a validated document is saved only through the receipt flow.
                if (operation.baseOperation.Validate()) {
                    result = SUPTOReceiptPrinted(operation);
                }
            }

            return result;
        }

        /// <summary>
        /// Queues a receipt for the document, then asks GlobalData whether a receipt for this
        /// server was printed, and saves the document only in that case. If the save then fails,
        /// the same receipt is passed back as a pending reversal. If nothing was printed, the
        /// document is cleared and the server goes to the alarm state and stops; the exception then
        /// propagates to the timer.
        /// </summary>
        private bool SUPTOReceiptPrinted(WarehouseProOperation operation0) {
            bool result = false;
            CreateReceipt(operation0);
            Receipt receipt1 = new Receipt() {
                CreatorID = ServerName,
            };

            if (GlobalData.ReceiptIsPrinted(ref receipt1)) {
                if (operation0.Save()) {
                    // The unique sale number is recorded twice: in the internal log and against
                    // the saved operation.
                    receipt1.USN.SaveUniqueSaleNumberIntoInternalLog(receipt1.USN.USNString);
                    receipt1.USN.SaveUniqueSaleNumberIntoECRReceipts(operation0);
                    result = true;
                } else {
                    receipt1.ReceiptType = MIReceiptType.Reversal;
                    receipt1.Status = ReceiptStatus.Pending;
                    GlobalData.ReceiptIsPrinted(ref receipt1);
                }
                receipt1.Status = ReceiptStatus.Done;
                // InvalidData after the save throws with the column name. The timer handler logs
                // that exception and stops the server.
                if (operation0.InvalidData != null) {
                    throw new Exception(GlobalData.TranslateManager.Localize("OperationSavingError") + ": " + operation0.InvalidData.Value.ColumnName);
                }
            } else {
                operation0.Clear();
                ServerMessage = GlobalData.TranslateManager.Localize("ErrorPrintingReceipt");
                ServerActiveState = ServerActiveState.Alarm;
                StopWorking();
                throw new Exception(ServerMessage);
            }
            return result;
        }

        /// <summary>
        /// Builds a pending sale receipt from the document's lines and adds it to
        /// GlobalData.Receipts, unless the printer device for this server is not connected.
        /// MarkForDelete runs before that check, so it runs in both cases.
        /// </summary>
        private void CreateReceipt(WarehouseProOperation operation) {
            bool printerIsReady = GlobalData.CheckPrinterDeviceIsConnected(ServerName);
            GlobalData.MarkForDelete(ServerName);
            if (!printerIsReady) return;

            Receipt receipt1 = new Receipt();
            receipt1.Status = ReceiptStatus.Pending;
            receipt1.ReceiptType = MIReceiptType.Sale;
            receipt1.CreatorID = ServerName;

            foreach (DataRow itemRow in operation.baseOperation.OperationTable.Rows) {
                if (Convert.ToDecimal(itemRow["Quantity"]) != 0) { // if quantity is zero item is NOT send to the printer.
                    // Every line uses tax number 1 with tax value 0, and its PriceOut as the
                    // price.
                    receipt1.ReceiptItems.Add(new ReceiptItem() {
                        Name = Convert.ToString(itemRow["Name"]),
                        Price = Convert.ToDecimal(itemRow["PriceOut"]),
                        Quantity = Convert.ToDecimal(itemRow["Quantity"]),
                        TaxNumber = 1,
                        TaxValue = 0
                    });
                }
            }
            // A document whose lines all have zero quantity queues no receipt.
            if (receipt1.ReceiptItems.Count > 0) {
                GlobalData.Receipts.Add(receipt1);
            }
        }

        /// <summary>
        /// Repeats SaveCustomer's email lookup and makes the resulting partner current. ID 0 is
        /// passed when no partner matches.
        /// </summary>
        private void GetPartner(_Order order) {
            object result = WHPro.dbApp.ExecuteScalar("SELECT TOP 1 ID FROM partners WHERE eMail = ?", new object[] { order.OrderCustomerEmail ?? "" });
            if (WHPro.config.DatabaseType == TDBAccessType.MySql) {
                result = WHPro.dbApp.ExecuteScalar("SELECT ID FROM partners WHERE eMail = ? LIMIT 1", new object[] { order.OrderCustomerEmail ?? "" });
            }
            int orderCustomerId = result == null ? 0 : Convert.ToInt32(result);
            WHPro.partners.Find(orderCustomerId);
        }

        /// <summary>
        /// Returns the lowest ID among partner groups with the name in the query, creating the
        /// group when it is missing. The new code is AAA when the highest code reads -1; otherwise
        /// it is the highest code with its third character moved up by one, so AAB gives AAC.
        /// Errors fall back to group 1 and are logged.
        /// </summary>
        private int GetSummerCartPartnerGroup() {
            string groupID = "1";
            string groupCodeValue = "";
            try {
                object result = WHPro.dbApp.ExecuteScalar("SELECT MIN(ID) FROM PartnersGroups WHERE Name = 'SummerCart'");
                if (result == null || result is DBNull) {
                    groupCodeValue = WHPro.dbApp.ExecuteScalar("SELECT MAX(Code) FROM PartnersGroups").ToString();
                    if (groupCodeValue == "-1") {
                        WHPro.dbApp.ExecuteNonQuery("INSERT INTO PartnersGroups(Code, Name) VALUES('AAA', 'SummerCart')");
                    } else {
                        // Only the first three characters are kept, so a longer code is shortened.
                        // A code shorter than three characters throws into the catch.
                        groupCodeValue = new string(new char[] { groupCodeValue[0], groupCodeValue[1], (char)((byte)groupCodeValue[2] + 1) });
                        WHPro.dbApp.ExecuteNonQuery("INSERT INTO PartnersGroups(Code, Name) VALUES(?, 'SummerCart')", new object[] { groupCodeValue });
                    }
                    groupID = WHPro.dbApp.ExecuteScalar("SELECT MIN(ID) FROM PartnersGroups WHERE Name = 'SummerCart'").ToString();
                } else {
                    groupID = result.ToString();
                }
            } catch (Exception ex) {
                groupID = "1";
                Logger.RegisterMessage(this, "Group Select Error:" + ex.Message);
            }
            return Convert.ToInt32(groupID);
        }

        /// <summary>
        /// True when any operation of type 19 has a note starting with the given text.
        /// </summary>
        private bool OrderExist(string id) {
            string selectCommand = "SELECT a.Acct FROM operations a WHERE a.OperType = 19 AND a.Note LIKE ?";
            DataSet ds = WHPro.dbApp.ExecuteDataset(selectCommand, new object[] { id + "%" });
            return ds.Tables[0].Rows.Count > 0;
        }

        /// <summary>
        /// True when any operation of type 2 has a note starting with the given text.
        /// </summary>
        private bool SaleExist(string id) {
            string selectCommand = "SELECT a.Acct FROM operations a WHERE a.OperType = 2 AND a.Note LIKE ?";
            DataSet ds = WHPro.dbApp.ExecuteDataset(selectCommand, new object[] { id + "%" });
            return ds.Tables[0].Rows.Count > 0;
        }

        /// <summary>
        /// Finds a good whose code or first two barcodes equal the text, or whose third barcode
        /// contains it, and takes the first row. Otherwise it returns 1, except for the four
        /// service names shipping, coupon, voucher and cod, which create a new good and return its
        /// ID.
        /// </summary>
        private int GetGoodID(string parameter) {
            int goodId = 1;

            // Barcode3 is matched with wildcards on both sides, so A10 also matches a Barcode3 of
            // XA100.
            DataSet ds = WHPro.dbApp.ExecuteDataset("SELECT goods.ID as ID FROM goods WHERE Code = ? OR Barcode1 = ? OR  Barcode2 = ? OR Barcode3 LIKE ? ", new object[] { parameter, parameter, parameter, "%" + parameter + "%" });
            if (ds.Tables[0].Rows.Count > 0) {
                if (ds.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull)) {
                    return 1;
                }
                goodId = Convert.ToInt32(ds.Tables[0].Rows[0]["ID"]);
            }
            else {
                // Only the exact lower-case names create goods. Any other spelling falls through
                // to good 1.
                if (parameter == "shipping" || parameter == "coupon" || parameter == "voucher" || parameter == "cod") {
                    TGood newGood = new TGood();
                    newGood.Name = parameter;
                    newGood.Code = parameter;
                    newGood.DisplayName = parameter;
                    // New service goods get group -1, zero prices, pcs as both units, single-space
                    // placeholders and VAT group 1.
                    newGood.GroupID = -1;

                    newGood.IsRecipe = false;
                    newGood.IsVeryUsed = false;
                    newGood.Measure1 = "pcs";
                    newGood.Measure2 = "pcs";
                    newGood.MinQtty = 0;
                    newGood.NominalQtty = 0;
                    newGood.PriceIn = 0;
                    newGood.PriceOut = 0;
                    newGood.PriceOut1 = 0;
                    newGood.PriceOut2 = 0;
                    newGood.PriceOut3 = 0;
                    newGood.PriceOut4 = 0;
                    newGood.PriceOut5 = 0;
                    newGood.PriceOut6 = 0;
                    newGood.PriceOut7 = 0;
                    newGood.PriceOut8 = 0;
                    newGood.PriceOut9 = 0;
                    newGood.PriceOut10 = 0;
                    newGood.Ratio = 1;
                    newGood.BarCode1 = " ";
                    newGood.BarCode2 = " ";
                    newGood.BarCode3 = " ";
                    newGood.Catalog1 = " ";
                    newGood.Catalog2 = " ";
                    newGood.Catalog3 = " ";
                    newGood.Type = GoodType.Normal;
                    newGood.VATGroupID = 1;
                    GlobalData.WHPro.goods.Good = newGood;
                    GlobalData.WHPro.goods.Add(false);

                    // The ID is read back through WHPro, the same engine instance that
                    // StartWorking copied from GlobalData.
                    goodId = WHPro.goods.Good.ID;

                    // Under this work method the new good also receives a delivery of 1000000
                    // units at price 0, with lot NA, from partner 1. The delivery goes into the
                    // server's object, or into object 1 when that object is not found.
                    if (WHPro.config.WorkMethod == TWorkMethod.ExcelrisColet) {
                        DeliveryOperation deliveryOperation = new DeliveryOperation(WHPro);
                        WHPro.partners.Find(1);
                        if (WHPro.objects.Find(ServerObject, false) != INomenclature.SearchResultsType.Success)
                            WHPro.objects.Find(1);
                        deliveryOperation.Init(WHPro.partners.Partner, WHPro.objects.Object);
                        deliveryOperation.AddByID(goodId, 1000000, 0, "NA", "", "");
                        deliveryOperation.Save();
                        deliveryOperation.Clear();
                    }
                }
            }
            return goodId;
        }

        #endregion

        #region Xml Handle

        /// <summary>
        /// Nested order classes and their lists have names starting with an underscore. ParseNode
        /// uses this to tell them apart from string fields.
        /// </summary>
        bool IsMyType(Type type) {
            if (type.Name.Substring(0, 1) == "_") {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Two underscores mark a list class. IsMyType is also true for these classes, so ParseNode
        /// checks this inside that branch.
        /// </summary>
        bool IsMyTypeList(Type type) {
            if (type.Name.Substring(0, 2) == "__") {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Maps the XML children onto the public fields of baseObject by element name, and the
        /// match is case-sensitive. String fields get the element's inner text. List classes get
        /// one new item per child element, which is then parsed recursively. Other underscore
        /// classes are parsed into the instance the field already holds. An element without a
        /// matching field makes GetField return null, and the resulting exception is logged and the
        /// element skipped.
        /// </summary>
        private void ParseNode(object baseObject, XmlNode xmlNode) {
            foreach (XmlNode node in xmlNode.ChildNodes) {
                try {
                    // Skips the XML declaration, which appears as a child named xml, and the
                    // OrderItemOptions element.
                    if (node.Name == "xml") continue;
                    if (node.Name == "OrderItemOptions") continue;
                    FieldInfo[] fieldsBase = baseObject.GetType().GetFields();
                    Type nodeType = baseObject.GetType().GetField(node.Name).FieldType;
                    if (IsMyType(nodeType)) {
                        try {
                            if (IsMyTypeList(nodeType)) {
                                // List<T> exposes its indexer as the property Item, and that
                                // property's type is the element type to construct.
                                Type itemType = nodeType.GetProperty("Item").PropertyType;
                                Type[] types = new Type[] { };
                                // Items need a public parameterless constructor. _Order and
                                // _OrderItem create their child lists there, so the recursion
                                // finds those lists.
                                ConstructorInfo itemInfo = itemType.GetConstructor(types);
                                foreach (XmlNode item in node.ChildNodes) {
                                    object itemObject = itemInfo.Invoke(null);
                                    // The item is added first and then parsed through the list's
                                    // own reference, so it is filled in place.
                                    int pos = ((IList)baseObject.GetType().GetField(node.Name).GetValue(baseObject)).Add(itemObject);
                                    object itemCallObject = ((IList)baseObject.GetType().GetField(node.Name).GetValue(baseObject))[pos];
                                    ParseNode(itemCallObject, item);
                                }
                            }
                            else {
                                // The field must already hold an instance. A null field makes the
                                // recursive call fail, and the failure is logged.
                                ParseNode(baseObject.GetType().GetField(node.Name).GetValue(baseObject), node);
                            }
                        }
                        catch (Exception ex) {
                            Logger.RegisterMessage(this, ex.Message);
                        }
                    } else {
                        try {
                            baseObject.GetType().GetField(node.Name).SetValue(baseObject, node.InnerText);
                        }
                        catch (Exception ex) {
                            Logger.RegisterMessage(this, ex.Message);
                        }                              
                    }
                }
                catch (Exception ex) {
                    Logger.RegisterMessage(this, ex.Message);
                }
            }

        }

        #endregion

        #region Export classes

        /// <summary>
        /// The double underscore in the name makes ParseNode fill this list one item at a time.
        /// </summary>
        public class __Orders : List<_Order> {

        }

        /// <summary>
        /// One downloaded order. Field names equal the reply's element names, and elements that
        /// match no field are dropped.
        /// </summary>
        public class _Order {
            public string OrderTimestamp;
            public string OrderID;
            public string OrderCustomerInstructions;
            public string OrderCustomerEmail;
            public string OrderIPAddress;
            public string OrderCheckoutModuleName;
            public string OrderCustomerLanguageCheckoutModuleName;
            public string OrderShippingModuleName;
            public string OrderCustomerLanguageShippingModuleName;
            public string OrderShippingMethodName;
            public string OrderCustomerLanguageShippingMethodName;
            public string OrderShippingTrackingNo;
            public string OrderShippingNotes;
            public string OrderPaymentModuleName;
            public string OrderCustomerLanguagePaymentModuleName;
            public string OrderPaymentModuleIntegration;
            public string OrderPaymentNotes;
            public string OrderPaymentTransactionNo;
            public string OrderBillingFirstName;
            public string OrderBillingLastName;
            public string OrderBillingCompany;
            public string OrderBillingPhone;
            public string OrderBillingFax;
            public string OrderBillingAddress1;
            public string OrderBillingAddress2;
            public string OrderBillingCity;
            public string OrderBillingState;
            public string OrderBillingStateCode;
            public string OrderBillingCountry;
            public string OrderBillingCountryCode2;
            public string OrderBillingZip;
            public string OrderShipToBillingAddress;
            public string OrderShippingFirstName;
            public string OrderShippingLastName;
            public string OrderShippingCompany;
            public string OrderShippingPhone;
            public string OrderShippingFax;
            public string OrderShippingAddress1;
            public string OrderShippingAddress2;
            public string OrderShippingCity;
            public string OrderShippingState;
            public string OrderShippingStateCode;
            public string OrderShippingCountry;
            public string OrderShippingCountryCode2;
            public string OrderShippingZip;
            public string OrderTotal;
            public string OrderCurrencyCode;
            public string OrderTotalPayAmount;
            public string OrderTotalPayCurrencyCode;
            public __OrderItems OrderItems;
            public __OrderTotalLines OrderTotalLines;

            /// <summary>
            /// The child lists are created here because ParseNode adds items to existing lists and
            /// never creates the lists itself.
            /// </summary>
            public _Order() {
                OrderItems = new __OrderItems();
                OrderTotalLines = new __OrderTotalLines();

            }

            public class __OrderItems : List<_OrderItem> {

            }

            /// <summary>
            /// One order line. Its product code may carry a variant suffix after a hyphen.
            /// </summary>
            public class _OrderItem {
                public string OrderItemProductCode;
                public string OrderItemProductName;
                public string OrderItemCustomerLanguageProductName;
                public string OrderItemQty;
                public string OrderItemDiscount;
                public string OrderItemCustomerCurrencyDiscount;
                public string OrderItemPrice;
                public string OrderItemCustomerCurrencyPrice;
                public string OrderItemTotal;
                public string OrderItemCustomerCurrencyTotal;
                /// <summary>
                /// Filled only when the reply contains an OrderItemLocalOptions element.
                /// </summary>
                public __OrderItemLocalOptions OrderItemLocalOptions;
                public class __OrderItemLocalOptions : List<_OrderItemLocalOption> {

                }

                /// <summary>
                /// SaveOrder matches OrderItemLocalOptionGroupName against the configured option
                /// names and takes OrderItemLocalOptionName as the value.
                /// </summary>
                public class _OrderItemLocalOption {
                    public string OrderItemLocalOptionPriceModValue;
                    public string OrderItemLocalOptionPrice;
                    public string OrderItemLocalOptionCustomerCurrencyPrice;
                    public string OrderItemLocalOptionGroupName;
                    public string OrderItemCustomerLanguageLocalOptionGroupName;
                    public string OrderItemLocalOptionName;
                    public string OrderItemCustomerLanguageLocalOptionName;
                    public string OrderItemLocalOptionUserText;
                }

                public _OrderItem() {
                    OrderItemLocalOptions = new __OrderItemLocalOptions();
                }
            }

            public class __OrderTotalLines : List<_OrderTotalLine> {

            }

            /// <summary>
            /// SaveOrder turns lines typed shipping, coupon, voucher or cod into document lines
            /// priced at OrderTotalLineAmount.
            /// </summary>
            public class _OrderTotalLine {
                public string OrderTotalLineType;
                public string OrderTotalLineName;
                public string OrderTotalLineCustomerLanguageName;
                public string OrderTotalLineAmount;
                public string OrderTotalLineCustomerCurrencyAmount;
            }

        }

        #endregion

        #endregion

        #endregion

        /// <summary>
        /// Returns the server type name, which Initialize also uses as the key for its translation
        /// entries.
        /// </summary>
        public override string ToString() {
            return SERVER_TYPE_NAME;
        }
    }
}
