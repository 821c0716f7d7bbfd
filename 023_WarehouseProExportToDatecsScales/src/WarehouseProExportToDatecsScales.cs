/*
 * Runs as a device server that exports goods from the WarehousePro database to a networked scale
 * through the native elsdk library. StartWorking either exports once or starts SendTimer, whose
 * ticks call ProcessExport at an interval or a set time. ProcessExport checks the IP, extracts the
 * library into the temp folder and pings the scale. It then takes items from PrepareItemData,
 * which also refills listDescriptions, writes them to tab-separated temp files and uploads them
 * with the PLU and extra-message commands, optionally clearing PLUs first. Messages go through the
 * log and translate managers resolved in the constructor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Timers;
using System.Windows.Forms;
using System.Collections.Concurrent;
using static WarehouseProExportToDatecsScales.SDK.ElSDK;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using Microsoft.Extensions.DependencyInjection;
using TelbebexUtilityCenter.Managers.Wrappers;

namespace WarehouseProExportToDatecsScales
{
	public class WarehouseProExportToDatecsScales : TelbebexUtilityCenter.DeviceServer
	{
		#region Declarations

		/// <summary>
		/// Returned by ToString.
		/// </summary>
		public const string SERVER_TYPE_NAME = "WarehousePro Export To Datecs Scales";

		#region Interfaces

		private readonly ITranslateManager _translateManager;
		private readonly IServerLogManager _serverLogManager;
        /// <summary>
        /// Drives scheduled exports. It is created here and configured in StartWorking. As a
        /// System.Timers.Timer with no SynchronizingObject, it raises Elapsed on a thread-pool
        /// thread.
        /// </summary>
        private readonly System.Timers.Timer SendTimer;
        /// <summary>
        /// PrepareItemData fills this with one entry per exported item, and ProcessExport reads it
        /// when writing the description file. It therefore holds only the latest export's data.
        /// </summary>
        private List<Descriptions> listDescriptions;

        #endregion

        #endregion

        #region Constructor

		/// <summary>
		/// Конструктор за клас WarehouseProExportToDatecsScales.
		/// </summary>
		public WarehouseProExportToDatecsScales()
		{
            listDescriptions = new List<Descriptions>();
            ServerTypeID = 394;
            SendTimer = new System.Timers.Timer();
            SendTimer.Elapsed += SendTimer_Tick;
            LicenseRequired = false;
            ExtendedLicenseRequired = false;
            GlobalData.WHProInit(true);
            _Interface = true;
            SupportedInterfaces = new List<TelbebexUtilityCenter.Interfaces> { Interfaces.MICROINVOICE_2 };
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
            // The wrapper services are registered for this server and stored in the factory, and
            // both managers are resolved from it. Translate has to come after that, since it
            // registers its strings through _translateManager.
            var serviceCollection = new ServiceCollection().AddWrapperServices(this);
            ServiceProviderFactory.CreateServiceProvider(serviceCollection);
            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();
            Translate();
        }

        #endregion

        #region Initialize and propertties

        public override void Initialize()
        {
            base.Initialize();
            SetPropertiesPositions();
        }

        private void SetPropertiesPositions()
        {
            // Positions run from 1 to 12 in call order, so inserting a property shifts every later
            // one. The third argument is true except for the three schedule settings. For those it
            // is true only for the one matching StartTypeSendData at the time Initialize runs.
            int PropertyPosition = 1;
            SetPropertyAttribute("ServerName", PropertyPosition++, true, true);
            SetPropertyAttribute("ServerType", PropertyPosition++, true, false);
            SetPropertyAttribute("AutoStart", PropertyPosition++, true, false);
            SetPropertyAttribute("Enabled", PropertyPosition++, true, false);
            SetPropertyAttribute("StartTypeSendData", PropertyPosition++, true, false);
            SetPropertyAttribute("SendDataInterval", PropertyPosition++, StartTypeSendData == StartTypes.Interval, false);
            SetPropertyAttribute("OnlyTimeToSendData", PropertyPosition++, StartTypeSendData == StartTypes.OnlyTime, false);
            SetPropertyAttribute("TimeToSendData", PropertyPosition++, StartTypeSendData == StartTypes.ExpectDay, false);
            SetPropertyAttribute("IPAddress", PropertyPosition++, true, false);
            SetPropertyAttribute("BoolOption1", PropertyPosition++, true, false);
            // Relabels BoolOption1. When it is set, ProcessExport sends a PLU clean command before
            // uploading.
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1", "Delete items", "Изтриване на стоки", "Обнуление товаров", "Delete items", "Delete items");
            SetPropertyAttribute("GoodsGroupsIDList", PropertyPosition++, true, false);
            SetPropertyAttribute("Usability", PropertyPosition++, true, false);
        }

        #endregion

        #region Start Stop Methods

        public override void StartWorking()
        {
            try
            {
                base.StartWorking();
                // The Started flag turns a second StartWorking call into a no-op until StopWorking
                // clears it.
                if (!Started)
                {
                    Started = true;
                    GlobalData.WHProInit(true);
                    // Without a WHPro instance there is no database to query, so the method
                    // returns before the timer is configured.
                    if (GlobalData.WHPro == null)
                        return;
                    try
                    {
                        switch (StartTypeSendData)
                        {
                            case StartTypes.Disabled:
                                SendTimer.Stop();
                                base.StopWorking();
                                StopWorking();
                                ServerActiveState = ServerActiveState.Stopped;
                                return;

                            // Manual mode exports once, synchronously on the calling thread, and
                            // then stops the server again.
                            case StartTypes.Manually:
                                SendTimer.Stop();
                                ProcessExport();
                                base.StopWorking();
                                StopWorking();
                                ServerActiveState = ServerActiveState.Stopped;
                                return;

                            case StartTypes.Interval:
                                // SendDataInterval is in minutes. For example, 5 becomes 300000 ms
                                // between exports.
                                SendTimer.Interval = (StartTypeSendData == StartTypes.Interval) ? SendDataInterval * 60000 : 60000;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            case StartTypes.OnlyTime:
                                // The time-based modes poll once a second, and SendTimer_Tick
                                // compares the clock with the configured time at that resolution.
                                SendTimer.Interval = 1000;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            case StartTypes.ExpectDay:
                                SendTimer.Interval = 1000;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            default:
                                SendTimer.Stop();
                                break;
                        }


                        Logger.RegisterMessage(this, "Started");
                    }
                    catch (Exception ex)
                    {
                        // This catches failures while scheduling, including an exception rethrown
                        // by a manual ProcessExport. The error is shown in a message box, stored
                        // in ServerMessage and logged. The server is then stopped with Started
                        // reset, so it can be started again.
                        SendTimer.Stop();
                        MessageBox.Show(ex.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        ServerMessage = _translateManager.GetTranslate("strUnknownError") + "\r\n" + ex.ToString();
                        Logger.RegisterMessage(this, ex.Message);
                        StopWorking();
                        ServerActiveState = ServerActiveState.Stopped;
                        Started = false;
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures outside the scheduling block, such as those from
                // base.StartWorking or WHProInit.
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
            GC.Collect();
        }

        #endregion

        private void Translate()
        {
            // Each key is registered with five language variants. The keys are read back with
            // GetTranslate in ProcessExport and PreCheck, so renaming one means changing both
            // places.
            _translateManager.AddTranslate("strUnknownError", "Unknown error!", "Неопределена грешка!", "Неизвестная ошибка!" , "Unknown error!", "Unknown error!");
            _translateManager.AddTranslate("strSuccessfulExport", "Succesful export!", "Успешен експорт!", "Успешный экспорт!", "Succesful export!", "Succesful export!");
            _translateManager.AddTranslate("strUnSuccessfulExport", "Unsuccesful export!", "Неуспешен експорт!", "Ошибка при экспорте!" , "Unsuccesful export!", "Unsuccesful export!");
            _translateManager.AddTranslate("strInvalidIPAddress", "Invalid IP address!", "Невалиден IP адрес!", "Невалидный IP адрес!", "Invalid IP address!", "Invalid IP address!");
            _translateManager.AddTranslate("strNoConnection", "No connection to scales!", "Няма връзка към везната!", "Нет связи с весами!", "No connection to scales!", "No connection to scales!");
            _translateManager.AddTranslate("strClearingPLU", "Clearing PLUs", "Изчистване на PLU", "Очистка PLU", "Clearing PLUs", "Clearing PLUs");
        }


        #region Private methods
        private void ProcessExport()
        {
            if(!PreCheck())
                return;
            // Pumps pending window messages before the blocking SDK calls start.
            Application.DoEvents();
            ServerActiveState = ServerActiveState.Active;
            // The native library is extracted from the embedded resource once, then reused by
            // later exports for as long as the file exists.
            if (!File.Exists(Path.Combine(Path.GetTempPath(), "elsdk.dll")))
            {
                File.WriteAllBytes(Path.Combine(Path.GetTempPath(), "elsdk.dll"), Properties.Resources.elsdk);
            }

            // Makes the temp folder the current directory. The relative ehe.log created by
            // RefreshSDKLog then lands next to the extracted elsdk.dll, and the current-directory
            // step of the Windows DLL search can find the library.
            Directory.SetCurrentDirectory(Path.GetTempPath());

            RefreshSDKLog();

            elsdk_cmd_ret elsdk_Ret;

            // The first ping decides the outcome. Success sets countTries to 10, which leaves the
            // loop. Any other result sends a no-connection notification and ends the export, so no
            // second ping is ever made.
            var countTries = 0;
            while (countTries <= 5)
            {
                countTries++;
                elsdk_Ret = elsdk_write(IPAddress, elsdk_cmd_type_t.ELS_CMD_PING, null);
                if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_SUCCESS)
                {
                    countTries = 10;
                }
                else
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strNoConnection"));
                    return;
                }
            }

            // This must run before the description file is written, because it replaces
            // listDescriptions with the rows for this export. A parsing exception here propagates
            // before the temp files exist.
            List<Item> ite = PrepareItemData();

            // GetTempFileName creates both files empty. The finally block removes them whatever
            // the outcome.
            var tFilePath = Path.GetTempFileName();
            var tFileDescPath = Path.GetTempFileName();
            try
            {
                // The item file is UTF-8, with one tab-separated header line followed by one line
                // per item in query order.
                using (StreamWriter sw = new StreamWriter(tFilePath, false, Encoding.UTF8))
                {				
                    var sb = new StringBuilder();
                    sb.AppendField("id");
                    sb.AppendField("plu");
                    sb.AppendField("code");
                    sb.AppendField("dept");
                    sb.AppendField("group");
                    sb.AppendField("name1");
                    sb.AppendField("name2");
                    sb.AppendField("price");
                    sb.AppendField("barcode");
                    sb.AppendField("vaildDate");
                    sb.AppendField("label");
                    sb.AppendField("isPCSSale");
                    sb.AppendField("tareWeight");
                    sb.AppendField("allowChangePrice");
                    sb.AppendField("allowDiscount");
                    sw.WriteLine(sb.ToString());

                    foreach (Item row in ite)
                    {
                        sb = new StringBuilder();
                        // The same item code fills the id, plu and code columns.
                        sb.AppendField(row.ItemCode);
                        sb.AppendField(row.ItemCode);
                        sb.AppendField(row.ItemCode);
                        sb.AppendField(row.DepartmentID);
                        sb.AppendField(row.GroupID);
                        sb.AppendField(row.Name1);
                        sb.AppendField(row.Name2);
                        sb.AppendField(row.Price);
                        sb.AppendField(row.BarcodeType1);
                        sb.AppendField(row.ValidDate);
                        sb.AppendField(row.Label1ID);
                        sb.AppendField(row.IsPCSSale);
                        sb.AppendField(row.TareWeight);
                        sb.AppendField(row.AllowChangePrice);
                        sb.AppendField(row.AllowDiscount);

                        sw.WriteLine(sb.ToString());
                    }
                    sw.Flush();
                    sw.Close();
                }
                // The description file has no header. Each line is the item code followed by eight
                // notes, and unset notes are written as empty fields.
                using (StreamWriter swDesc = new StreamWriter(tFileDescPath, false, Encoding.UTF8))
                {
					var sb_ = new StringBuilder();
					foreach (var desc in listDescriptions)
					{
						sb_ = new StringBuilder();
						sb_.AppendField(desc.ItemCode);
						sb_.AppendField(desc.Note1);
						sb_.AppendField(desc.Note2);
						sb_.AppendField(desc.Note3);
						sb_.AppendField(desc.Note4);
						sb_.AppendField(desc.Note5);
						sb_.AppendField(desc.Note6);
						sb_.AppendField(desc.Note7);
						sb_.AppendField(desc.Note8);
						swDesc.WriteLine(sb_.ToString());
					}
					swDesc.Flush();
					swDesc.Close();
                }

                System.Threading.Thread.Sleep(300);

                Application.DoEvents();

                ServerActiveState = ServerActiveState.Writing;

                // With BoolOption1 set, existing PLUs are cleared first. If the clean command
                // succeeds, a ping every 300 ms waits until the scale answers success again. Any
                // other clean result skips the wait and goes on to the upload.
                if (BoolOption1)
                {
                    _serverLogManager.WriteMessageWithColor(MessageType.Normal, _translateManager.GetTranslate("strClearingPLU"));
                    if (elsdk_write(IPAddress, elsdk_cmd_type_t.ELS_CMD_PLU_CLEAN, null) == elsdk_cmd_ret.ELS_ERR_SUCCESS)
                    {
                        while (true)
                        {
                            System.Threading.Thread.Sleep(300);
                            elsdk_Ret = elsdk_write(IPAddress, elsdk_cmd_type_t.ELS_CMD_PING, null);
                            if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_SUCCESS)
                            {
                                break;
                            }
                            Application.DoEvents();
                        }
                    }
                }

                // Allows up to 10 upload attempts. ELS_ERR_START_TRANSFERING_PLU means the
                // transfer started: countTries becomes 11, which ends the loop after pinging until
                // the scale reports success. If the 10th attempt fails too, countTries equals 10,
                // the export is reported unsuccessful and the description upload never runs.
                countTries = 0;
                var cmd = elsdk_cmd_type_t.ELS_CMD_PLU_UNICODE;
                while (countTries <= 10)
                {
                    countTries++;
                    elsdk_Ret = elsdk_write(IPAddress, cmd, tFilePath);
                    if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_START_TRANSFERING_PLU)
                    {
                        countTries = 11;
                        while (true)
                        {
                            System.Threading.Thread.Sleep(300);
                            elsdk_Ret = elsdk_write(IPAddress, elsdk_cmd_type_t.ELS_CMD_PING, null);
                            if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_SUCCESS)
                            {
                                break;
                            }
                            Application.DoEvents();
                        }
                    }
                    if (countTries == 10)
                    {
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strUnSuccessfulExport"));
                        return;
                    }
                }
                countTries = 0;
                // The description file uses the same retry scheme with the extra-message command
                // and waits for ELS_ERR_START_TRANSFERING_EX. The success notification is given
                // only here, after both files have been sent.
                cmd = elsdk_cmd_type_t.ELS_CMD_EXMSG;
                while (countTries <= 10)
                {
                    countTries++;
                    elsdk_Ret = elsdk_write(IPAddress, cmd, tFileDescPath);
                    if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_START_TRANSFERING_EX)
                    {
                        countTries = 11;
                        while (true)
                        {
                            System.Threading.Thread.Sleep(300);
                            elsdk_Ret = elsdk_write(IPAddress, elsdk_cmd_type_t.ELS_CMD_PING, null);
                            if (elsdk_Ret == elsdk_cmd_ret.ELS_ERR_SUCCESS)
                            {
                                break;
                            }
                            Application.DoEvents();
                        }
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.OK, _translateManager.GetTranslate("strSuccessfulExport"));
                    }
                    if (countTries == 10)
                    {
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strUnSuccessfulExport"));
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and rethrown, so the caller (StartWorking's handler or
                // the timer handler) receives it.
                Logger.RegisterMessage(this, ex);
                throw ex;
            }
            finally
            {
                // Deletion failures are ignored, so they never replace the export's own result or
                // exception.
                try
                {
                    File.Delete(tFilePath);
                    File.Delete(tFileDescPath);
                }
                catch
                {
                }
            }
        }
        /// <summary>
        /// Only an exception from MakeHostToDWord counts as invalid: a null host, a non-numeric
        /// part, or a part outside UInt32 such as "-1". A host without four parts, or with a part
        /// above 255, returns a value and passes.
        /// </summary>
        private bool PreCheck()
        {
            try
            {
                MakeHostToDWord(IPAddress);
            }
            catch (Exception)
            {
                ServerMessage = _translateManager.GetTranslate("strInvalidIPAddress");
                return false;
            }
            return true;
        }
        public uint MakeHostToDWord(string sHost)
        {
            int i;
            string[] s;
            uint ret;

            ret = 0;
            s = sHost.Split('.');
            if (s.Length != 4)
            {
                return ret;
            }

            for (i = 0; i < s.Length; i++)
            {
                if (Convert.ToUInt32(s[i]) >= 0 && Convert.ToUInt32(s[i]) <= 255)
                {
                    ret += Convert.ToUInt32(Convert.ToUInt32(s[i]) << (3 - i) * 8);
                }
                else
                {
                    return ret;
                }
            }

            return ret;
        }

        /// <summary>
        /// Gives each export an empty SDK log. The old ehe.log in the temp folder is set to Normal
        /// first, so a read-only copy can still be deleted, and any delete failure is ignored. The
        /// new file is created by relative path, which relies on ProcessExport having made the temp
        /// folder current. The using block closes the handle at once.
        /// </summary>
        private void RefreshSDKLog()
        {
            if (File.Exists(Path.Combine(Path.GetTempPath(), "ehe.log")))
            {
                try
                {
                    System.IO.File.SetAttributes(Path.Combine(Path.GetTempPath(), "ehe.log"), System.IO.FileAttributes.Normal);
                    File.Delete(Path.Combine(Path.GetTempPath(), "ehe.log"));
                }
                catch
                {
                }
            }

            using (File.Create("ehe.log"))
            {
                File.SetAttributes("ehe.log", FileAttributes.Normal);
            }
        }

        /// <summary>
        /// Removes the extracted library from the temp folder, clearing its attributes first. Any
        /// failure is ignored.
        /// </summary>
        private void DeleteSDK()
        {
            if (File.Exists(Path.Combine(Path.GetTempPath(), "elsdk.dll")))
            {
                try
                {
                    System.IO.File.SetAttributes(Path.Combine(Path.GetTempPath(), "elsdk.dll"), System.IO.FileAttributes.Normal);
                    File.Delete(Path.Combine(Path.GetTempPath(), "elsdk.dll"));
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Queries goods for the export and maps each row to an Item plus a Descriptions entry,
        /// after resetting listDescriptions.
        /// </summary>
        private List<Item> PrepareItemData()
        {
            var items = new List<Item>();

            Descriptions desc = new Descriptions();
            listDescriptions = new List<Descriptions>();

            var usabilityCondition = string.Empty;
            // Usability adds a filter on IsVeryUsed and Deleted. Any other value adds no filter,
            // so deleted goods are included too.
            switch (Usability)
            {
                case TelbebexUtilityCenter.Usability.NotUsedItems:
                    usabilityCondition = " AND g.IsVeryUsed = 0 AND g.Deleted = 0";
                    break;
                case TelbebexUtilityCenter.Usability.VeryUsedItems:
                    usabilityCondition = " AND g.IsVeryUsed = -1 AND g.Deleted = 0";
                    break;
                case TelbebexUtilityCenter.Usability.AndNonUsedAndVeryUsed:
                    usabilityCondition = " AND g.IsVeryUsed IN (0,-1) AND g.Deleted = 0";
                    break;
                default:
                    break;
            }

            // Selects only goods whose Barcode1 contains 'w' and whose group code has at least
            // three characters, ordered by group code length and then by code. {0} takes the
            // usability filter and {1} the group list.
            string queryGoods = @"SELECT
                    g.ID AS [ID],
                    g.Code AS [ItemCode],
                    g.Measure1 AS [Measure],
                    g.Name2 AS [ItemName],
                    g.PriceOut2 AS [Price],
                    g.PriceOut10 AS [PriceOut10],
                    g.Description AS [Description],
                    g.Barcode1 AS [Barcode1],
                    g.Catalog1 AS [Catalog1],
                    g.Catalog2 AS [Catalog2],
                    g.Catalog3 AS [Catalog3],
                    gg.ID AS [GroupID]
                FROM
                    (goods g LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID))
                WHERE 1=1
                    AND g.Barcode1 LIKE '%w%'
                    AND LEN(gg.Code) >= 3
                    {0}
                    AND gg.ID IN (0{1})
                ORDER BY LEN(gg.Code) ASC, gg.Code ASC";
            // Only digits, commas and minus signs from the setting reach the SQL text. The result
            // follows a literal 0, with trailing commas trimmed: ",12,15," gives IN (0,12,15), and
            // an empty setting gives IN (0).
            var goodsGroupsIDList = new string(this.GoodsGroupsIDList.Where(ch => char.IsDigit(ch) || ch == ',' || ch == '-').ToArray());
            queryGoods = string.Format(queryGoods, usabilityCondition, goodsGroupsIDList.TrimEnd(','));

			DataTable table = GlobalData.WHPro.dbApp.ExecuteDataset(queryGoods).Tables[0].Copy();

			foreach (DataRow row in table.Rows)
            {
                var item = new Item();
                item.ItemCode = row["ItemCode"].ToString();

                string itemName = row["ItemName"].ToString();
                // The text before the first '|' becomes Name1, and the next part, if there is one,
                // becomes Name2. For example, "Cheese|Sliced" gives "Cheese" and "Sliced".
                // Otherwise Name2 keeps its empty default.
                if (itemName.Split('|').Count() > 0)
                {
                    item.Name1 = itemName.Split('|')[0];
                    if (itemName.Split('|').Count() > 1)
                    {
                        item.Name2 = itemName.Split('|')[1];
                    }
                }
                else
                {
                    item.Name1 = itemName;
                }
                item.Name1 = item.Name1.Substring(0, Math.Max(0, item.Name1.Length));
                item.Name2 = item.Name2.Substring(0, Math.Max(0, item.Name2.Length));

                // Parsed with the current culture and then rounded to two decimals, so 3.456
                // becomes 3.46.
                item.Price = double.Parse(row["Price"].ToString());
                item.Price = Math.Round(item.Price, 2);
                item.TareWeight = 0;
                item.ValidDate = 0;
                // The department is the first two characters of Barcode1, so a barcode starting
                // "21" gives 21. A barcode shorter than two characters, or one starting with
                // non-digits, throws.
                item.DepartmentID = int.Parse(row["Barcode1"].ToString().Substring(0, 2));
                item.GroupID = int.Parse(row["GroupID"].ToString());
                // A '.' anywhere in Barcode1 gives IsPCSSale 0 and barcode type 7. Otherwise
                // IsPCSSale is 1 and the type is 12.
                item.IsPCSSale = row["Barcode1"].ToString().Contains(".") ? 0 : 1;
                item.BarcodeType1 = item.IsPCSSale == 1 ? 12 : 7;
                // A positive PriceOut10 becomes the label number. Zero or a negative value keeps
                // the default of 1.
                if (int.Parse(row["PriceOut10"].ToString()) > 0)
                    item.Label1ID = int.Parse(row["PriceOut10"].ToString());
                desc = new Descriptions();
                // Description and Catalog1-3 become notes 1-4 only when their trimmed text is
                // longer than one character. One-character values stay null and are written as
                // empty fields.
                if (row["Description"].ToString().Trim().Length > 1)
                    desc.Note1 = row["Description"].ToString().Trim();
                if (row["Catalog1"].ToString().Trim().Length > 1)
                    desc.Note2 = row["Catalog1"].ToString().Trim();
                if (row["Catalog2"].ToString().Trim().Length > 1)
                    desc.Note3 = row["Catalog2"].ToString().Trim();
                if (row["Catalog3"].ToString().Trim().Length > 1)
                    desc.Note4 = row["Catalog3"].ToString().Trim();
                // desc is always a fresh object here, so every item gets a description row
                // carrying its code, even when all its notes are empty.
                if (desc != null)
                {
                    desc.ItemCode = item.ItemCode;
                    listDescriptions.Add(desc);
                }
                items.Add(item);
            }
            return items;
        }
        #endregion
        #region Public methods

        /// <summary>
        /// Only the first call after a start stops the timer, logs and sets the Stopped state.
        /// base.StopWorking and GC.Collect run on every call.
        /// </summary>
        public override void StopWorking()
        {
            try
            {

                base.StopWorking();
                if (Started)
                {
                    Started = false;
                    SendTimer.Stop();
                    GC.Collect();
                    Logger.RegisterMessage(this, "Stopped");
                    ServerActiveState = ServerActiveState.Stopped;
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }
            GC.Collect();
        }

        /// <summary>
        /// One row of the item file. The defaults apply where PrepareItemData sets no value; for
        /// example, Label1ID stays 1 without a positive PriceOut10.
        /// </summary>
        public class Item
        {
            public string ItemCode { get; set; }
            public string Name1 { get; set; }
            public int DepartmentID { get; set; } = 28;
            public int GroupID { get; set; } = 1;
            public string Name2 { get; set; } = string.Empty;
            public double Price { get; set; }
            public int BarcodeType1 { get; set; } = 7;
            public int IsPCSSale { get; set; }
            public int ValidDate { get; set; }
            public int Label1ID { get; set; } = 1;
            public double TareWeight { get; set; }
            public short AllowChangePrice { get; set; }
            public short AllowDiscount { get; set; }

        }
        /// <summary>
        /// One row of the description file. PrepareItemData fills only ItemCode and Note1 to Note4.
        /// </summary>
        public class Descriptions {

            public string ItemCode { get; set; }
            public string Note1 { get; set; }
            public string Note2 { get; set; }
            public string Note3 { get; set; }
            public string Note4 { get; set; }
            public string Note5 { get; set; }
            public string Note6 { get; set; }
            public string Note7 { get; set; }
            public string Note8 { get; set; }

        }



        #endregion

        #region SendTimer
        /// <summary>
        /// Handles each Elapsed event. Interval mode exports on every tick. OnlyTime exports when
        /// the clock's HH:mm:ss equals the setting, which gives one match per day. ExpectDay needs
        /// the full date and time to match, so it matches a single second. Changes compares only
        /// the date.
        /// </summary>
        private void SendTimer_Tick(object sender, EventArgs e)
        {
            switch (StartTypeSendData)
            {
                case StartTypes.OnlyTime:
                    if (DateTime.Now.ToString("HH:mm:ss") == OnlyTimeToSendData.ToString("HH:mm:ss"))
                    {
                        ProcessExport();
                    }
                    break;
                case StartTypes.Interval:
                    ProcessExport();
                    break;
                case StartTypes.ExpectDay:
                    if (DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") == TimeToSendData.ToString("dd.MM.yyyy HH:mm:ss"))
                    {
                        ProcessExport();
                    }
                    break;
                case StartTypes.Changes:
                    if (DateTime.Now.ToString("dd.MM.yyyy") == TimeToSendData.ToString("dd.MM.yyyy"))
                    {
                        ProcessExport();
                    }
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region Overrides

        /// <summary>
        /// Преопдределя ToString() на общия клас.
        /// Връща името на типа сървър.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        #endregion
    }
}
