using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;
using static Telbebex.Common.CommonModule;

namespace TelbebexUtilityCenter
{
    /// <summary>
    /// How a server's job is started. Each server offers its own set of these names; one enum holds
    /// every spelling, each with its own value, so that a server's switch over its set stays valid.
    /// </summary>
    public enum StartTypes
    {
        OnlyOnce, ByTimer, ByTime, ByDateTime,
        Disabled, OnStart, Interval, Hourly, Scheduled,
        Immediately, Timer, OnlyDaily, Manual,
        OnServerStart, Time, DateTime,
        ImmediateyAfterStarting, IntervalInMinutes, TimeDaily, TimeOnce, TimeOfDay, TimeStamp, OnApplicationStart, DontStart, Manually,
        OnDemand, EveryTimeInterval, OnlyOnTime, OnlyOnceAtTime, OnlyOnceAtDateAndTime,
        OnlyTime, ExpectDay, Changes,
        EveryDay, EveryHour, OnChange,
        AutoStart, OnSet,
        Once, Date, DateAndTime,
        None, PartTime, RegularTime,
        StartProgram,
    }

    /// <summary>
    /// The state a server shows in the list. Spellings that differ only in case, and Error/InError,
    /// share one value.
    /// </summary>
    public enum ServerActiveState
    {
        NotDefined, NONE = NotDefined, Default, Unknown,
        Running, RUNNING = Running, Started, Active, ActiveImport, Working, Processing, Importing, Task, DataTransfer, CPU_DISK,
        Getting, Sending, Receiving, Read, Writing, Connecting, Switching,
        Stopped, STOPPED = Stopped, Stopping, Suspended, Inactive, InactiveBecauseChangedSettings, HidePanel,
        Idle, IDLE = Idle, Ready, Standby, Normal, OK, BUSY,
        Warning, Alarm, Error, ERROR = Error, InError = Error, assSWFMError,
    }

    /// <summary>The connection kinds a server offers (SupportedInterfaces, Interface).</summary>
    public enum Interfaces
    {
        None, Default, RS, ComPort, Serial, Ethernet, ComPortAndIP, TCPIP, HTTP, FilesAccess, FTPClient, GlobalExchange,
        Database, MICROINVOICE_2, MegaSoftConnection, WHPro, EldaZo,
    }

    /// <summary>Input file types a server reads.</summary>
    public enum FileTypes { Undefined, None = Undefined, XML, xls }

    /// <summary>The document kinds a server exchanges (DocumentTypes).</summary>
    public enum MIOperation
    {
        Sale, Order, CustomerOrder = Order, Receipt, Despatch, CreditNote, CompoundDoc, GETEXCHANGERATES, SETEXCHANGERATES,
        mioOutput, mioInvoice,
    }

    /// <summary>A goods price column: PriceOut1 … PriceOut10 of the goods table.</summary>
    public enum MIPrices
    {
        PriceOut1 = 1, PriceOut2, PriceOut3, PriceOut4, PriceOut5, PriceOut6, PriceOut7, PriceOut8, PriceOut9, PriceOut10, PriceIn,
    }

    /// <summary>Goods columns that identify a good (GoodsIDField…); NoValue is "no column".</summary>
    public enum GoodIDFields
    {
        NoValue, ID, GoodID = ID, HandID, Code, BarCode1, Barcode1 = BarCode1, BarCode2, Barcode2 = BarCode2, Barcode3,
        StringID, StringHandID, StringCode, AlternativeCode, StringBarCode1, StringBarCode2, StringAlternativeCode,
        Catalog1, Catalog2, Catalog3, Description,
    }

    /// <summary>The countries whose national bank rates a server reads, as the warehouse numbers them (TCountry).</summary>
    public enum CountryTypes
    {
        Bulgaria = TCountry.Bulgaria, Russian = TCountry.Russia, Romania = TCountry.Romania, Moldova = TCountry.Moldova, Belarus = TCountry.Belarus,
    }

    /// <summary>Which goods an export takes by goods.IsVeryUsed: 0 (not used), -1 (used) or both.</summary>
    public enum Usability : byte
    {
        False = 0, NotUsedOnly = 0, Editable = 1, UsedOnly = 1, True = 2, All = 2,
        NotUsed = 0, VeryUsed = 1, NotUsedAndVeryUsed = 2, NotUsedItems = 0, VeryUsedItems = 1, AndNonUsedAndVeryUsed = 2,
    }

    /// <summary>A client of a server (a device or program that it serves).</summary>
    public class Client { }

    /// <summary>Result of opening the warehouse (WarehousePro.Init).</summary>
    public enum WhProInitResult { Success, ConfigurationError, DatabaseError }

    /// <summary>
    /// The base of every device server. The host creates a server, restores its settings, calls
    /// Init and Initialize, and starts it with StartWorking. Every setting X has a flag _X that
    /// the server's constructor sets to show X in the settings grid.
    /// </summary>
    public abstract class DeviceServer
    {
        // Visibility flags of the settings grid.
        public bool _AlternativeUnload, _AutoStart, _BaudRate, _BoolOption0, _BoolOption00, _BoolOption01, _BoolOption02,
            _BoolOption03, _BoolOption1, _BoolOption2, _BoolOption3, _BoolOption4, _BoolOption5, _BoolOption6, _BoolOption7,
            _BoolOption9, _Clients, _Company, _DataBits, _DatabasePath, _DecimalPlaces, _DocumentType, _DocumentTypesList,
            _ECRSerialNumber, _Enabled, _EndDate, _FileType, _GetDataInterval, _GlobalExchangeFolder, _GoodsGroup,
            _GoodsGroupList, _GoodsIDField, _GoodsIDField1, _Interface, _IPAddress, _IPPort, _Liter, _Object,
            _OnlyTimeToGetData, _OnlyTimeToSendData, _OptionList, _OptionList1, _OptionList2, _OptionList3, _Parity,
            _Partner, _Permission, _PortNumber, _RecordId, _RequestInterval, _SendDataInterval, _ServerEncoding, _ServerId,
            _ServerName, _ServerObject, _ServerPartner, _ServerType, _StartDate, _Started, _StartTime, _StartTypeGetData,
            _StartTypeSendData, _StopBit, _StringOption0, _StringOption1, _StringOption2, _StringOption3, _StringOption4,
            _StringOption5, _StringOption6, _StringOption7, _StringOption8, _StringOption9, _SupportedInterfaces,
            _TimeToGetData, _TimeToSendData;
        public bool _FTPServerAddress, _FTPServerPort, _HTTPAddress, _KIDField, _PartnerIDField, _ImageFolder, _MIPrice, _ObjectsGroupsList, _Option1, _Option2, _Option3, _PartnersGroupsList, _Prefix,
            _UsePricesWithVAT, _UserLogin, _UserPassword, _Usability, _DriverID, _IDString, _MultiDevice, _StringOption00, _HTTPPort, _MailTo, _MailFrom;

        /// <summary>SUPTO (sales under Regulation N-18) mode and its printer module, as the server reads them from its settings.</summary>
        public bool IsSUPTOModeEnabled;
        public string SUPTOPrinterModule = "";

        private string serverMessage = "";
        private string serverName;
        private string ftpServerPort = "";

        /// <summary>Code pages by the names that ServerEncoding takes.</summary>
        public static readonly Dictionary<string, int> EncodingDictionary = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase)
        {
            { "windows-1251", 1251 }, { "utf-8", 65001 }, { "cp866", 866 }, { "windows-1252", 1252 },
        };

        // What the server is; set by its constructor, not saved.
        public int ServerTypeID { get; set; }
        public string AssemblyVersion { get; set; }
        public bool LicenseRequired { get; set; }
        public bool WarehouseRequired { get; set; }
        public bool ExtendedLicenseRequired { get; set; }
        public List<Interfaces> SupportedInterfaces { get; set; } = new List<Interfaces>();
        public List<MIOperation> DocumentTypes { get; set; } = new List<MIOperation>();
        public List<GoodIDFields> SupportedDatabaseIDFields { get; set; } = new List<GoodIDFields>();
        public List<FileTypes> FileTypes { get; set; } = new List<FileTypes>();
        public List<PropertyAttributes> AttributesList { get; set; } = new List<PropertyAttributes>();
        /// <summary>The port FTPServerPort stands for while it is empty.</summary>
        public string DefaultPort { get; set; } = "";

        // State.
        public bool Started { get; set; }

        /// <summary>Whether the warehouse, once open, sells under Regulation N-18, so that SUPTO mode can be set.</summary>
        public bool IsSUPTOAvailable => GlobalData.WHPro != null && GlobalData.WHPro.config.isRegulation18;
        public bool Active { get; set; }
        public ServerActiveState ServerActiveState { get; set; }

        /// <summary>The server's last message; each one goes to the log.</summary>
        public string ServerMessage
        {
            get { return serverMessage; }
            set { serverMessage = value ?? ""; Logger.RegisterMessage(this, serverMessage); }
        }

        // Settings, saved by the host in the server's section.
        public string ServerId { get; set; } = "";
        public string ServerName { get { return string.IsNullOrEmpty(serverName) ? ToString() : serverName; } set { serverName = value; } }
        public string ServerType { get { return ToString(); } }
        public bool AutoStart { get; set; }
        public bool Enabled { get; set; } = true;
        public Interfaces Interface { get; set; }
        public string ServerObject { get; set; } = "";
        public string ServerPartner { get; set; } = "";
        public string ServerEncoding { get; set; } = "windows-1251";
        public string GlobalExchangeFolder { get; set; } = "";
        public string HTTPAddress { get; set; } = "";
        public string IPAddress { get; set; } = "";
        public string IPPort { get; set; } = "";
        public int PortNumber { get; set; }
        public int BaudRate { get; set; }
        /// <summary>The device driver chosen among DriversList (driver ID → name), which the server fills.</summary>
        public int DriverID { get; set; }
        public Dictionary<int, string> DriversList { get; set; }
        /// <summary>Whether several servers of this type may run, one per device.</summary>
        public bool MultiDevice { get; set; }
        public string IDString { get; set; } = "";
        public string UserLogin { get; set; } = "";
        public string UserPassword { get; set; } = "";
        /// <summary>The partner groups a server works with, as IDs between commas: ",1,2,".</summary>
        public string PartnersGroupsIDList { get; set; } = "";
        public string FTPServerAddress { get; set; } = "";
        public string FTPServerPort { get { return string.IsNullOrEmpty(ftpServerPort) ? DefaultPort : ftpServerPort; } set { ftpServerPort = value; } }
        public DateTime StartDate { get; set; } = System.DateTime.Today;
        public DateTime EndDate { get; set; } = System.DateTime.Today;
        public StartTypes StartTypeGetData { get; set; }
        public StartTypes StartTypeSendData { get; set; }
        public int GetDataInterval { get; set; } = 60;
        public int SendDataInterval { get; set; } = 60;
        public DateTime TimeToGetData { get; set; } = System.DateTime.Today;
        public DateTime TimeToSendData { get; set; } = System.DateTime.Today;
        public DateTime OnlyTimeToGetData { get; set; } = System.DateTime.Today;
        public DateTime OnlyTimeToSendData { get; set; } = System.DateTime.Today;
        public string GoodsGroup { get; set; } = "";
        public string GoodsGroupsIDList { get; set; } = "";
        public string GoodsGroupList { get; set; } = "";
        public string ObjectsGroupsList { get; set; } = "";
        public MIPrices MIPrice { get; set; } = MIPrices.PriceOut1;
        public MIPrices MIPrice1 { get; set; } = MIPrices.PriceOut1;
        public MIOperation DocumentType { get; set; }
        /// <summary>Columns of partners and goods that a server reads: the partner's code, a good's pack ratio.</summary>
        public string PartnerIDField { get; set; } = "";
        public string KIDField { get; set; } = "";
        public bool UseEnter { get; set; }
        public bool AlternativeUnload { get; set; }
        public string SelectedDocuments { get; set; } = "";
        public string OptionList { get; set; } = "";
        public string OptionList1 { get; set; } = "";
        public string OptionList2 { get; set; } = "";
        public string OptionList3 { get; set; } = "";
        public string OptionList4 { get; set; } = "";
        public string OptionList5 { get; set; } = "";
        public string Option1 { get; set; } = "";
        public string Option2 { get; set; } = "";
        public string Option3 { get; set; } = "";
        public string ObjectsGroupsIDList { get; set; } = "";
        public string DocumentTypesList { get; set; } = "";
        public Usability Usability { get; set; }
        public string Company { get; set; } = "";
        public bool UsePrefixes { get; set; }
        public string Prefix { get; set; } = "";
        public bool UseSuffixes { get; set; }
        public string Suffix { get; set; } = "";
        public GoodIDFields GoodsIDField { get; set; }
        public GoodIDFields GoodsIDField1 { get; set; }
        public GoodIDFields GoodsIDField2 { get; set; }
        public GoodIDFields GoodsIDField3 { get; set; }
        public bool BoolOption0 { get; set; }
        public bool BoolOption1 { get; set; }
        public bool BoolOption2 { get; set; }
        public bool BoolOption3 { get; set; }
        public bool BoolOption4 { get; set; }
        public bool BoolOption5 { get; set; }
        public bool BoolOption6 { get; set; }
        public bool BoolOption7 { get; set; }
        public bool BoolOption8 { get; set; }
        public bool BoolOption9 { get; set; }
        public bool BoolOption00 { get; set; }
        public bool BoolOption01 { get; set; }
        public bool BoolOption02 { get; set; }
        public bool BoolOption03 { get; set; }
        public string StringOption0 { get; set; } = "";
        public string StringOption1 { get; set; } = "";
        public string StringOption2 { get; set; } = "";
        public string StringOption3 { get; set; } = "";
        public string StringOption4 { get; set; } = "";
        public string StringOption5 { get; set; } = "";
        public string StringOption6 { get; set; } = "";
        public string StringOption7 { get; set; } = "";
        public string StringOption8 { get; set; } = "";
        public string StringOption9 { get; set; } = "";
        public string StringOption00 { get; set; } = "";
        public string StringOption01 { get; set; } = "";
        public string StringOption02 { get; set; } = "";
        public string StringOption03 { get; set; } = "";
        public string StringOption04 { get; set; } = "";
        public string StringOption05 { get; set; } = "";
        public string StringOption06 { get; set; } = "";
        public string StringOption07 { get; set; } = "";
        public string StringOption08 { get; set; } = "";
        public string StringOption09 { get; set; } = "";
        public string StringOption10 { get; set; } = "";
        public string StringOption11 { get; set; } = "";
        public string StringOption12 { get; set; } = "";
        public string StringOption13 { get; set; } = "";
        public string StringOption14 { get; set; } = "";
        public string StringOption15 { get; set; } = "";
        public string StringOption16 { get; set; } = "";
        public string StringOption17 { get; set; } = "";
        public string StringOption18 { get; set; } = "";
        public string StringOption19 { get; set; } = "";
        public string StringOption20 { get; set; } = "";
        public string StringOption21 { get; set; } = "";
        public string StringOption22 { get; set; } = "";
        public string StringOption23 { get; set; } = "";

        /// <summary>Called by the host once the saved settings are restored.</summary>
        public virtual void Init() { }

        /// <summary>Registers the server's captions, lists and grid attributes; called after Init.</summary>
        public virtual void Initialize() { }

        public virtual void StartWorking() { }

        public virtual void StopWorking() { }

        /// <summary>Sets the thread's UI culture to the program's ("Culture" property).</summary>
        public void SetCulture()
        {
            string culture = GlobalData.GetApplicationProperty("Culture", "");
            if (culture.Length > 0)
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(culture);
        }

        /// <summary>The caption of a key in the server's translations (the key itself when it has none).</summary>
        public string LocaleString(string key)
        {
            return GlobalData.GlobalTranslateManager[ToString()].Localize(key);
        }

        /// <summary>Shows or hides a setting in the grid, in the given order.</summary>
        protected void SetPropertyAttribute(string propertyName, int order, bool isBrowsable, bool isReadOnly = false)
        {
            AttributesList.RemoveAll(a => a.PropertyName == propertyName);
            AttributesList.Add(new PropertyAttributes(propertyName) { Order = order, IsBrowsable = isBrowsable, IsReadOnly = isReadOnly });
        }
    }
}
