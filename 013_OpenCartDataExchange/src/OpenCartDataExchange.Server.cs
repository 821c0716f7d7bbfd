using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Globalization;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;

namespace OpenCartDataExchange
{
    /// <summary>
    /// Sends the lot, serial number and location options of the goods, with their stock, to an
    /// OpenCart shop. The shop's database is reached through its bridge script (HTTPAddress, key
    /// UserPassword), which runs the SQL it is posted and answers {"result":[rows]}.
    /// Settings: StringOption0 the shop's table prefix, StringOption1 its OpenCart version,
    /// BoolOption0 one shop option for each of Option1-3, BoolOption1 only update, BoolOption2
    /// only new products; GoodsGroupsIDList and ObjectsGroupsIDList as ",1,2,".
    /// </summary>
    public partial class OpenCartDataExchange : DeviceServer
    {
        public const string SERVER_TYPE_NAME = "OpenCart Data Exchange";

        private static Catalog catalog;
        private static Dictionary<int, string> langDict;
        private List<int> langList;
        private bool IsOptions, IsIndependentOptions, IsOnlyUpdate, IsOnlyNewProducts;
        private int optionID;
        private string OCVersion, GroupFilter, usability = "", objectsGroupsList, objectsGroupsIDList;
        private List<int> ignoreProductID;
        private OCAnswer ocAnswer;
        private DataTable dt = new DataTable();
        private readonly List<string> queries = new List<string>();
        private System.Timers.Timer sendTimer;

        public OpenCartDataExchange()
        {
            _AutoStart = _Enabled = _ServerName = _ServerType = _Started = true;
            _StartTypeSendData = _SendDataInterval = _HTTPAddress = _UserPassword = _DocumentTypesList = true;
            _StringOption0 = _StringOption1 = _BoolOption0 = _BoolOption1 = _BoolOption2 = _Option1 = _Option2 = _Option3 = _ObjectsGroupsList = true;
            SupportedInterfaces = new List<Interfaces> { Interfaces.HTTP };
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        public override void Initialize()
        {
            base.Initialize();
            string[,] captions =
            {
                { "Options", "Options", "Опции" }, { "DocumentTypesList", "Data to send", "Данни за изпращане" },
                { "StringOption0", "Table prefix", "Префикс на таблиците" }, { "StringOption1", "OpenCart version", "Версия на OpenCart" },
                { "BoolOption0", "Independent options", "Независими опции" }, { "BoolOption1", "Only update", "Само обновяване" },
                { "BoolOption2", "Only new products", "Само нови продукти" }, { "Option1", "Lot option", "Опция за партида" },
                { "Option2", "Serial number option", "Опция за сериен номер" }, { "Option3", "Location option", "Опция за местоположение" },
                { "GoodsGroupsIDList", "Goods groups (,1,2,)", "Групи стоки (,1,2,)" }, { "ObjectsGroupsIDList", "Object groups (,1,2,)", "Групи обекти (,1,2,)" },
            };
            SetPropertyAttribute("GoodsGroupsIDList", 0, true);
            SetPropertyAttribute("ObjectsGroupsIDList", 0, true);
            for (int i = 0; i < captions.GetLength(0); i++)
            {
                GlobalData.GlobalTranslateManager[ToString()].en[captions[i, 0]] = captions[i, 1];
                GlobalData.GlobalTranslateManager[ToString()].bg[captions[i, 0]] = captions[i, 2];
            }
        }

        /// <summary>Opens the warehouse and sends the options now (OnlyOnce) or every SendDataInterval minutes (ByTimer).</summary>
        public override void StartWorking()
        {
            try
            {
                base.StartWorking();
                if (Started) return;
                GlobalData.WHProInit(true);
                if (GlobalData.WHPro.Init() != WhProInitResult.Success) return;
                Started = true;
                ServerActiveState = ServerActiveState.Running;
                Logger.RegisterMessage(this, "Started");
                switch (StartTypeSendData)
                {
                    case StartTypes.OnlyOnce:
                        SendData();
                        StopWorking();
                        break;
                    case StartTypes.ByTimer:
                        sendTimer = new System.Timers.Timer(SendDataInterval * 60000.0);
                        sendTimer.Elapsed += (sender, e) => SendData();
                        sendTimer.Start();
                        break;
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                StopWorking();
                ServerActiveState = ServerActiveState.Error;
            }
        }

        public override void StopWorking()
        {
            if (!Started) return;
            Started = false;
            sendTimer?.Stop();
            sendTimer = null;
            base.StopWorking();
            ServerActiveState = ServerActiveState.Stopped;
            Logger.RegisterMessage(this, "Stopped");
        }

        /// <summary>One run: the settings are read, the shop's languages and the goods' stock loaded, then the options sent.</summary>
        private void SendData()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // The SQL is written with String.Format: numbers go in the invariant form.
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                catalog = new Catalog();
                ignoreProductID = new List<int>();
                queries.Clear();
                OCVersion = StringOption1;
                IsIndependentOptions = BoolOption0;
                IsOnlyUpdate = BoolOption1;
                IsOnlyNewProducts = BoolOption2;
                GroupFilter = "(0" + GoodsGroupsIDList + "0)";
                objectsGroupsList = ObjectsGroupsList;
                objectsGroupsIDList = ObjectsGroupsIDList;

                // langList[0] stands for the warehouse, whose names are written in the shop's languages that follow.
                langList = new List<int> { 0 };
                langDict = new Dictionary<int, string>();
                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect("SELECT language_id, code FROM " + StringOption0 + "language ORDER BY language_id"));
                foreach (DataRow row in JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString()).Rows)
                {
                    langList.Add(Convert.ToInt32(row["language_id"]));
                    langDict[Convert.ToInt32(row["language_id"])] = Convert.ToString(row["code"]);
                }
                foreach (DataRow row in GlobalData.ExecuteDataset("SELECT Goods.ID AS product_id, SUM(Store.Qtty) AS quantity FROM Goods, Store WHERE Store.GoodID = Goods.ID AND Store.Qtty > 0 AND Goods.GroupID IN " + GroupFilter + usability + " GROUP BY Goods.ID").Tables[0].Rows)
                    catalog.products.Add(new Product(row));

                SelectOptions();
                SendQuery();
                ServerMessage = string.Format("Options sent: {0} values, {1} product values", catalog.option_values.Count, catalog.product_option_values.Count);
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        /// <summary>Runs a SELECT on the shop and gives the bridge's answer, {"result":[rows]}.</summary>
        private string OCSelect(string sql)
        {
            return Post(new NameValueCollection { { "query", sql } });
        }

        /// <summary>Queues a statement for the shop; SendQuery sends the queue.</summary>
        private void OCQuery(string sql)
        {
            OCQuery(sql, false);
        }

        /// <summary>Queues a statement for the shop; with sendNow the queue goes at once.</summary>
        private void OCQuery(string sql, bool sendNow)
        {
            queries.Add(sql);
            if (sendNow) SendQuery();
        }

        /// <summary>Sends the queued statements to the shop, which runs them in their order.</summary>
        private void SendQuery()
        {
            if (queries.Count == 0) return;
            Post(new NameValueCollection { { "queries", JsonConvert.SerializeObject(queries) } });
            queries.Clear();
        }

        private string Post(NameValueCollection values)
        {
            values.Add("key", UserPassword);
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
                return Encoding.UTF8.GetString(client.UploadValues(HTTPAddress, values));
        }

        /// <summary>Joins the parts of a query with UNION.</summary>
        private static string AddQuery(string mainString, string stringToAdd)
        {
            return string.IsNullOrEmpty(mainString) ? stringToAdd : mainString + " UNION " + stringToAdd;
        }
    }
}
