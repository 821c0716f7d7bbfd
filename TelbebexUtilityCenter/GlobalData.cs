using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using Telbebex.Common;
using Telbebex.Data;
using Telbebex.Nomenclatures;
using Telbebex.Setup;
using Telbebex.WarehousePro;

namespace TelbebexUtilityCenter
{
    /// <summary>
    /// What the program shares with its servers: the warehouse, the settings file, translations
    /// and the lists that the settings grid offers for the OptionList settings.
    /// </summary>
    public static partial class GlobalData
    {
        public static WarehousePro WHPro { get; set; }

        /// <summary>The program's version, as the servers name it to the services they call.</summary>
        public static string Version { get; } = typeof(GlobalData).Assembly.GetName().Version.ToString();

        /// <summary>The program's settings file: one section per server and the program's properties.</summary>
        public static UtilityCenterConfig Config { get; set; } = new UtilityCenterConfig(Path.Combine(CommonModule.GetApplicationDataPath(), "UtilityCenter.config"));

        public static UtilityCenterConfig SectionManager { get { return Config; } }

        /// <summary>Each server's captions, by its type name.</summary>
        public static TranslationTable GlobalTranslateManager { get; } = new TranslationTable();

        /// <summary>The program's own captions.</summary>
        public static Translation TranslateManager { get; } = new Translation
        {
            en = { { "InfoExchangeRules", "Exchange rules" }, { "General", "General" } },
            bg = { { "InfoExchangeRules", "Правила за обмен" }, { "General", "Общи" } },
            ru = { { "InfoExchangeRules", "Правила обмена" }, { "General", "Общие" } },
        };

        // The choices that the grid offers for OptionList, OptionList1 … OptionList5 of the server
        // that filled them last (its Initialize).
        public static ListView ListViewOption { get; set; }
        public static ListView ListViewOption1 { get; set; }
        public static ListView ListViewOption2 { get; set; }
        public static ListView ListViewOption3 { get; set; }
        public static ListView ListViewOption4 { get; set; }
        public static ListView ListViewOption5 { get; set; }

        /// <summary>The application data folder, ending with a separator so that a name can follow it.</summary>
        public static string AppWorkingFolder => CommonModule.GetApplicationDataPath() + Path.DirectorySeparatorChar;

        /// <summary>The receipts that servers have queued for the fiscal printer (SUPTO mode).</summary>
        public static List<Receipt> Receipts { get; } = new List<Receipt>();

        /// <summary>The names of the warehouse's goods groups by ID.</summary>
        public static Dictionary<int, string> WHGroups =>
            WHPro.dbApp.ExecuteDataset("SELECT ID, Name FROM goodsgroups").Tables[0].AsEnumerable().ToDictionary(r => Convert.ToInt32(r["ID"]), r => r["Name"] as string);

        /// <summary>The device drivers that servers found, by server type (each a list of driver ID → name).</summary>
        public static Dictionary<string, object> GlobalDriverList { get; } = new Dictionary<string, object>();

        /// <summary>The driver devices that servers found, indexed by driver ID (an object[]).</summary>
        public static object DeviceArray { get; set; }

        /// <summary>Payment types as a server last read them.</summary>
        public static DataTable dtPTypes { get; set; }

        /// <summary>
        /// Opens the warehouse that the settings name; with reload, the open one reads its settings
        /// again and reopens its database (servers that keep WHPro keep the same warehouse).
        /// </summary>
        public static void WHProInit(bool reload)
        {
            if (WHPro == null)
                WHPro = new WarehousePro();
            else if (reload)
                WHPro.Open();
        }

        public static void AddReceipt(Receipt receipt)
        {
            lock (Receipts) Receipts.Add(receipt);
        }

        /// <summary>Drops the receipts that a server queued before.</summary>
        public static void MarkForDelete(string creatorID)
        {
            lock (Receipts) Receipts.RemoveAll(r => r.CreatorID == creatorID);
        }

        /// <summary>Whether the warehouse's fiscal printer (the Device Test Tool's) answers.</summary>
        public static bool CheckPrinterDeviceIsConnected(string creatorID)
        {
            return new HardwareWrapper(WHPro.config).IsConnectedFP();
        }

        /// <summary>
        /// Prints a receipt on the warehouse's fiscal printer: the given one when it has lines, else
        /// the last one its server (CreatorID) queued, which receipt then is. A Reversal refunds
        /// the lines. True when the printer printed it; its USN then holds the unique sale number.
        /// </summary>
        public static bool ReceiptIsPrinted(ref Receipt receipt)
        {
            string creator = receipt.CreatorID;
            Receipt queued;
            lock (Receipts) queued = receipt.ReceiptItems.Count > 0 ? receipt : Receipts.LastOrDefault(r => r.CreatorID == creator);
            if (queued == null) return false;
            receipt = queued;
            var cash = new CashReceipt();
            foreach (ReceiptItem item in queued.ReceiptItems)
                cash.ReceiptLines.Add(new ReceiptLine { Name = item.Name, Price = (double)item.Price, Quantity = (double)item.Quantity, VATCode = item.TaxNumber.ToString(), VATValue = (double)item.TaxValue / 100 });
            cash.Total = cash.PaidCash = CommonModule.MIRound(cash.ReceiptLines.Sum(l => l.Price * l.Quantity), 2);
            var data = new ECRReceipt();
            data.SourceDocs.Add(new ReceiptSource { OperType = queued.ReceiptType == MIReceiptType.Reversal ? CommonModule.TOperType.otReturn : CommonModule.TOperType.Sale });
            if (new HardwareWrapper(WHPro.dbApp, WHPro.config).PrintReceipt(cash, data, false) != CommonModule.PrintResult.OK) return false;
            queued.USN = data.Description is string usn && usn.Length > 0 ? new UniqueSaleNumber(data) : queued.USN ?? GenerateUSN(creator);
            queued.Status = ReceiptStatus.Printed;
            return true;
        }

        public static DataSet ExecuteDataset(string sql)
        {
            return WHPro.dbApp.ExecuteDataset(sql, new object[0]);
        }

        public static DataSet ExecuteDataset(string sql, object[] parameters)
        {
            return WHPro.dbApp.ExecuteDataset(sql, parameters);
        }

        public static int ExecuteNonQuery(string sql, params object[] parameters)
        {
            return WHPro.dbApp.ExecuteNonQuery(sql, parameters);
        }

        public static object ExecuteScalar(string sql, params object[] parameters)
        {
            return WHPro.dbApp.ExecuteScalar(sql, parameters);
        }

        public static string GetApplicationProperty(string name, string defaultValue)
        {
            return Config.GetProperty(name) ?? defaultValue;
        }

        public static void UpdateProperty(string name, object value)
        {
            Config.SetProperty(name, Convert.ToString(value, CultureInfo.InvariantCulture));
            Config.Save();
        }
    }

    /// <summary>
    /// The warehouse: Warehouse Pro's settings (App.config in the application data folder) and the
    /// database they name.
    /// </summary>
    public class WarehousePro
    {
        public Configuration config;
        public Database dbApp;
        public Goods goods;
        public Partners partners;
        public Objects objects;
        public Users users;
        public VATGroups vatgroups;
        public Groups groups;
        /// <summary>The order an OrderOperation fills, from its creation on.</summary>
        public Telbebex.Operations.Order order;

        public WarehousePro()
        {
            Open();
        }

        /// <summary>Reads Warehouse Pro's settings and opens the database they name, with its nomenclatures.</summary>
        public void Open()
        {
            config = new Configuration();
            dbApp = DatabaseFactory.OpenDatabase(config);
            goods = new Goods(dbApp);
            partners = new Partners(dbApp);
            objects = new Objects(dbApp);
            users = new Users(dbApp);
            vatgroups = new VATGroups(dbApp);
            groups = new Groups(dbApp);
        }

        /// <summary>The user the warehouse is worked as (ActiveUserID of the settings).</summary>
        public CommonModule.TUser activeUser => new CommonModule.TUser { ID = config.ActiveUserID };

        /// <summary>Opens the database; Success when it answers.</summary>
        public WhProInitResult Init()
        {
            try
            {
                dbApp.ExecuteScalar("SELECT COUNT(*) FROM users", new object[0]);
                return WhProInitResult.Success;
            }
            catch (Exception ex)
            {
                Managers.Logger.RegisterMessage(this, ex);
                return WhProInitResult.DatabaseError;
            }
        }

        public void LoadGoods(bool reload = true)
        {
            goods.Load(reload);
        }

        /// <summary>Makes the goods' PriceOut the price of this location's price group.</summary>
        public void SetDisplayPriceOut(ref CommonModule.TObject location)
        {
            goods.DisplayPriceGroup = location.PriceGroup;
        }

        /// <summary>Loads the nomenclatures; false when one can't be read.</summary>
        public bool LoadNomenclatures(bool reload)
        {
            try
            {
                goods.Load(reload);
                partners.Load(reload);
                objects.Load(reload);
                users.Load(reload);
                vatgroups.Load(reload);
                return true;
            }
            catch (Exception ex)
            {
                Managers.Logger.RegisterMessage(this, ex);
                return false;
            }
        }

        public override string ToString()
        {
            return "Warehouse Pro";
        }
    }

    /// <summary>
    /// Captions by language (two-letter ISO names). Localize gives the caption of the thread's UI
    /// language, else the English one, else the key itself.
    /// </summary>
    public class Translation
    {
        public Dictionary<string, string> bg = new Dictionary<string, string>();
        public Dictionary<string, string> ru = new Dictionary<string, string>();
        public Dictionary<string, string> en = new Dictionary<string, string>();
        public Dictionary<string, string> ro = new Dictionary<string, string>();
        public Dictionary<string, string> de = new Dictionary<string, string>();

        public bool TryLocalize(string key, out string text)
        {
            Dictionary<string, string> language;
            switch (Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName)
            {
                case "bg": language = bg; break;
                case "ru": language = ru; break;
                case "ro": language = ro; break;
                case "de": language = de; break;
                default: language = en; break;
            }
            return language.TryGetValue(key, out text) || en.TryGetValue(key, out text);
        }

        public string Localize(string key)
        {
            string text;
            return TryLocalize(key, out text) ? text : key;
        }

        /// <summary>The caption with its {0}, {1} … filled in.</summary>
        public string Localize(string key, string[] arguments)
        {
            return string.Format(Localize(key), arguments);
        }
    }

    /// <summary>Translations by server type name, made on first use.</summary>
    public class TranslationTable
    {
        private readonly Dictionary<string, Translation> tables = new Dictionary<string, Translation>();

        public Translation this[string serverType]
        {
            get
            {
                lock (tables)
                {
                    Translation table;
                    if (!tables.TryGetValue(serverType, out table))
                        tables.Add(serverType, table = new Translation());
                    return table;
                }
            }
        }
    }

    /// <summary>
    /// The program's settings file: a Server element per configured server (its type and
    /// settings) and a Property element per program property.
    /// </summary>
    public class UtilityCenterConfig
    {
        private readonly Dictionary<string, string> properties = new Dictionary<string, string>();

        public string FileName { get; }
        public List<ServerSectionConfig> Sections { get; } = new List<ServerSectionConfig>();

        public UtilityCenterConfig(string fileName)
        {
            FileName = fileName;
            if (!File.Exists(fileName))
                return;
            XElement root = XDocument.Load(fileName).Root;
            foreach (XElement p in root.Elements("Property"))
                properties[(string)p.Attribute("Name")] = (string)p.Attribute("Value");
            foreach (XElement s in root.Elements("Server"))
            {
                var section = new ServerSectionConfig((string)s.Attribute("Id"), (string)s.Attribute("Type"));
                foreach (XElement v in s.Elements("Setting"))
                    section.Values[(string)v.Attribute("Name")] = (string)v.Attribute("Value");
                Sections.Add(section);
            }
        }

        public ServerSectionConfig GetSection(string serverId)
        {
            return Sections.FirstOrDefault(s => s.ServerId == serverId);
        }

        public string GetProperty(string name)
        {
            string value;
            return properties.TryGetValue(name, out value) ? value : null;
        }

        public void SetProperty(string name, string value)
        {
            properties[name] = value;
        }

        public void Save()
        {
            lock (this)
            {
                new XDocument(new XElement("UtilityCenter",
                    properties.Select(p => new XElement("Property", new XAttribute("Name", p.Key), new XAttribute("Value", p.Value ?? ""))),
                    Sections.Select(s => new XElement("Server", new XAttribute("Id", s.ServerId), new XAttribute("Type", s.TypeName),
                        s.Values.Select(v => new XElement("Setting", new XAttribute("Name", v.Key), new XAttribute("Value", v.Value ?? "")))))))
                    .Save(FileName);
            }
        }
    }

    /// <summary>One server's saved settings, by setting name.</summary>
    public class ServerSectionConfig
    {
        public Interfaces Interface { get { Interfaces value; Enum.TryParse(this["Interface"], out value); return value; } set { this["Interface"] = value.ToString(); } }
        public string IPAddress { get { return this["IPAddress"]; } set { this["IPAddress"] = value; } }
        public string IPPort { get { return this["IPPort"]; } set { this["IPPort"] = value; } }
        public string OptionList1 { get { return this["OptionList1"]; } set { this["OptionList1"] = value; } }
        public string Password0 { get { return this["Password0"]; } set { this["Password0"] = value; } }
        public string Password1 { get { return this["Password1"]; } set { this["Password1"] = value; } }
        public string Password2 { get { return this["Password2"]; } set { this["Password2"] = value; } }
        public string StringOption1 { get { return this["StringOption1"]; } set { this["StringOption1"] = value; } }
        public string StringOption2 { get { return this["StringOption2"]; } set { this["StringOption2"] = value; } }
        public string StringOption3 { get { return this["StringOption3"]; } set { this["StringOption3"] = value; } }
        public string StringOption4 { get { return this["StringOption4"]; } set { this["StringOption4"] = value; } }
        public string UserLogin { get { return this["UserLogin"]; } set { this["UserLogin"] = value; } }
        public string UserPassword { get { return this["UserPassword"]; } set { this["UserPassword"] = value; } }

        private string this[string name]
        {
            get { string value; return Values.TryGetValue(name, out value) ? value : ""; }
            set { Values[name] = value; }
        }

        public string ServerId { get; }
        public string TypeName { get; }
        public Dictionary<string, string> Values { get; } = new Dictionary<string, string>();

        public ServerSectionConfig(string serverId, string typeName)
        {
            ServerId = serverId;
            TypeName = typeName;
        }
    }
}
