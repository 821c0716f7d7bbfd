/*
 * Runs as a device server that reads goods from the GlobalData.WHPro database, writes them to
 * tab-separated temporary files and uploads them to the scale at IPAddress through the AclasSDK
 * wrapper. StartWorking picks the trigger from StartTypeSendData. It either runs one export at
 * once or starts SendTimer, whose ticks call ProcessExport on an interval or at a matching clock
 * time. ProcessExport checks the address and then calls PrepareItemData, which returns the item
 * rows and refills the shared listDescriptions field. It writes one item file and four note files
 * from them and then runs the SDK tasks one after another. Progress callbacks store their outcome
 * in LastMessage, which becomes ServerMessage when the export ends.
 */
using Telbebex.Data;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;
using Microsoft.Extensions.DependencyInjection;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Timers;
using System.Windows.Forms;
using WarehouseProExportToDatecsScales.SDK;
using WarehouseProExportToDatecsScales.Properties;

namespace WarehouseProExportToDatecsScales
{
    /// <summary>
    /// Settings such as IPAddress, StartTypeSendData, BoolOption1, GoodsGroupsIDList and Usability
    /// are not declared here and come from the DeviceServer base; this class adds the export logic
    /// and the timer that triggers it.
    /// </summary>
    public class WarehouseProExportToAclasScales : DeviceServer
    {
        public const string SERVER_TYPE_NAME = "WarehousePro Export To Aclas Scales";
        /// <summary>
        /// Every value Append writes is followed by this tab, so each line of every export file,
        /// header included, ends with a trailing tab.
        /// </summary>
        const char delimiter = '\t';
        /// <summary>
        /// Created once in the constructor with SendTimer_Tick as its Elapsed handler; StartWorking
        /// sets its interval for the chosen mode and StopWorking stops it.
        /// </summary>
        private System.Timers.Timer SendTimer;

        private readonly ITranslateManager _translateManager;
        private readonly IServerLogManager _serverLogManager;
        /// <summary>
        /// Replaced, not appended to, on each PrepareItemData call and read by ProcessExport when
        /// it writes the note files, so PrepareItemData must run first in every export.
        /// </summary>
        private List<Descriptions> listDescriptions;

        #region Constructors

        public WarehouseProExportToAclasScales()
        {
            listDescriptions = new List<Descriptions>();
            ServerTypeID = 318;

            SendTimer = new System.Timers.Timer();
            SendTimer.Elapsed += SendTimer_Tick;

            LicenseRequired = false;
            ExtendedLicenseRequired = false;

            GlobalData.WHProInit(true);

            _Interface = true;
            SupportedInterfaces = new List<Interfaces>() { Interfaces.Database };

            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();

            // The wrapper services are registered against this server and handed to
            // ServiceProviderFactory before the two GetService calls below, because the factory
            // builds its provider from that collection on first use.
            ServiceCollection serviceCollection = new ServiceCollection();
            ServiceProviderFactory.CreateServiceProvider(serviceCollection.AddWrapperServices(this));

            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();

            // Runs after _translateManager is resolved, because it registers this server's message
            // keys with that manager.
            Translate();
        }

        #endregion

        public override void Initialize()
        {
            base.Initialize();

            // Runs after base initialization, so the positions set here apply to the properties
            // the base has set up.
            SetPropertiesPositions();
        }

        private void SetPropertiesPositions()
        {
            // Position is post-incremented on each call, so the call order alone sets the
            // positions: ServerName gets 1 and Usability gets 12.
            int Position = 1;

            SetPropertyAttribute("ServerName", Position++, true, true);
            SetPropertyAttribute("ServerType", Position++, true, false);
            SetPropertyAttribute("AutoStart", Position++, true, false);
            SetPropertyAttribute("Enabled", Position++, true, false);
            SetPropertyAttribute("StartTypeSendData", Position++, true, false);
            // The third argument is true only for the setting that belongs to the current
            // StartTypeSendData: SendDataInterval for EveryTimeInterval, OnlyTimeToSendData for
            // OnlyOnTime and TimeToSendData for OnlyOnceAtTime.
            SetPropertyAttribute("SendDataInterval", Position++, StartTypeSendData == StartTypes.EveryTimeInterval, false);
            SetPropertyAttribute("OnlyTimeToSendData", Position++, StartTypeSendData == StartTypes.OnlyOnTime, false);
            SetPropertyAttribute("TimeToSendData", Position++, StartTypeSendData == StartTypes.OnlyOnceAtTime, false);
            SetPropertyAttribute("IPAddress", Position++, true, false);
            SetPropertyAttribute("BoolOption1", Position++, true, false);
            // Registers the display texts for BoolOption1. When it is true, ProcessExport runs a
            // task over all PLU data before the upload.
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1", "Delete items", "Изтриване на стоки", "Обнуление товаров", "Delete items", "Delete items");
            SetPropertyAttribute("GoodsGroupsIDList", Position++, true, false);
            SetPropertyAttribute("Usability", Position++, true, false);
        }

        /// <summary>
        /// Calls the base first and then acts only if Started was false, so a second call while the
        /// server runs does nothing more. Exceptions from the mode setup are handled by the inner
        /// catch; any other exception is logged and the server is stopped.
        /// </summary>
        public override void StartWorking()
        {
            try
            {
                base.StartWorking();
                if (!Started)
                {
                    Started = true;
                    GlobalData.WHProInit(true);
                    // Without a database connection no export can run, so the method returns
                    // before any timer is set.
                    if (GlobalData.WHPro == null)
                        return;

                    try
                    {
                        switch (StartTypeSendData)
                        {
                            // The Disabled mode stops the timer and the server at once, without
                            // exporting.
                            case StartTypes.Disabled:
                                SendTimer.Stop();
                                base.StopWorking();
                                StopWorking();
                                ServerActiveState = ServerActiveState.Stopped;
                                return;

                            // Runs a single export synchronously on the caller's thread and then
                            // stops the server; an exception from ProcessExport goes to the inner
                            // catch below.
                            case StartTypes.OnDemand:
                                SendTimer.Stop();
                                ProcessExport();
                                base.StopWorking();
                                StopWorking();
                                ServerActiveState = ServerActiveState.Stopped;
                                return;

                            case StartTypes.EveryTimeInterval:
                                // The interval is in minutes, so SendDataInterval = 5 gives 5 * 60
                                // * 1000 = 300000 ms, and each tick runs a full export.
                                SendTimer.Interval = StartTypeSendData == StartTypes.EveryTimeInterval ? SendDataInterval * 60 * 1000 : 1000 * 60;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            case StartTypes.OnlyOnTime:
                                // Polls once a second; SendTimer_Tick compares the clock with
                                // OnlyTimeToSendData to the second.
                                SendTimer.Interval = 1000;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            case StartTypes.OnlyOnceAtTime:
                                // Same one-second polling, but the tick compares the full date and
                                // time with TimeToSendData.
                                SendTimer.Interval = 1000;
                                SendTimer.Enabled = true;
                                SendTimer.Start();
                                break;

                            // Any other mode leaves the timer stopped but still logs Started.
                            default:
                                SendTimer.Stop();
                                break;
                        }

                        Logger.RegisterMessage(this, "Started");
                    }
                    catch (Exception ex)
                    {
                        // Shows the error, stores the translated unknown-error text plus the
                        // details in ServerMessage, and resets Started so a later StartWorking
                        // call can try again.
                        SendTimer.Stop();
                        MessageBox.Show(ex.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        ServerMessage = _translateManager.GetTranslate("strUnknownError", null) + "\r\n" + ex.ToString();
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
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
            GC.Collect();
        }

        #region Export

        /// <summary>
        /// Each key gets five texts; GetTranslate later picks the text by key for ServerMessage and
        /// LastMessage.
        /// </summary>
        private void Translate()
        {
            _translateManager.AddTranslate("strUnknownError", "Unknown error!", "Неопределена грешка!", "Неизвестная ошибка!", "Unknown error!", "Unknown error!");
            _translateManager.AddTranslate("strSuccessfulExport", "Succesful export!", "Успешен експорт!", "Успешный экспорт!", "Succesful export!", "Succesful export!");
            _translateManager.AddTranslate("strUnSuccessfulExport", "Unsuccesful export!", "Неуспешен експорт!", "Ошибка при экспорте!", "Unsuccesful export!", "Unsuccesful export!");
            _translateManager.AddTranslate("strInvalidIPAddress", "Invalid IP address!", "Невалиден IP адрес!", "Невалидный IP адрес!", "Invalid IP address!", "Invalid IP address!");
            _translateManager.AddTranslate("strNoConnection", "No connection to scales!", "Няма връзка към везната!", "Нет связи с весами!", "No connection to scales!", "No connection to scales!");
            _translateManager.AddTranslate("strClearingPLU", "Clearing PLUs", "Изчистване на PLU", "Очистка PLU", "Clearing PLUs", "Clearing PLUs");
        }

        /// <summary>
        /// Returns early, with an invalid-address message already in ServerMessage, when PreCheck
        /// fails. Otherwise it gathers the data, writes five temp files and sends them; the finally
        /// block deletes the files whatever the outcome, and any exception is logged and rethrown
        /// to the caller.
        /// </summary>
        private void ProcessExport()
        {
            if (!PreCheck())
            {
                return;
            }

            // Must come before the note files are written, because this call also rebuilds
            // listDescriptions.
            List<Item> listItems = PrepareItemData();
            // GetTempFileName creates each empty file now; the writers below open them with append
            // set to false and overwrite them.
            var tmpItemsExport = Path.GetTempFileName();
            var tmpDescriptionNote1Path = Path.GetTempFileName();
            var tmpDescriptionNote2Path = Path.GetTempFileName();
            var tmpDescriptionNote3Path = Path.GetTempFileName();
            var tmpDescriptionNote4Path = Path.GetTempFileName();

            try
            {
                // Every file is written in Windows code page 1251, so characters outside that code
                // page are not written as they are.
                using (StreamWriter item = new StreamWriter(tmpItemsExport, false, Encoding.GetEncoding(1251)))
                {
                    //header
                    StringBuilder sb = new StringBuilder();
                    // The header names the columns in the same order as the values appended for
                    // each item below; the two lists must be changed together.
                    Append(ref sb, "ID");
                    Append(ref sb, "ItemCode");
                    Append(ref sb, "DepartmentID");
                    Append(ref sb, "GroupID");
                    Append(ref sb, "Name1");
                    Append(ref sb, "Name2");
                    Append(ref sb, "Name3");
                    Append(ref sb, "Price");
                    Append(ref sb, "UnitID");
                    Append(ref sb, "BarcodeType1");
                    Append(ref sb, "Label1ID");
                    Append(ref sb, "ProducedDate");
                    Append(ref sb, "FreshnessDate");
                    Append(ref sb, "ValidDate");
                    Append(ref sb, "Flag1");
                    Append(ref sb, "Flag2");
                    Append(ref sb, "Flag3");
                    item.WriteLine(sb.ToString());

                    // Writes one line per item from PrepareItemData. Values pass through Append,
                    // so a Price of 3.5 is written as "3.5" whatever the machine's culture is.
                    foreach (Item itemInfo in listItems)
                    {
                        sb = new StringBuilder();
                        Append(ref sb, itemInfo.ID);
                        Append(ref sb, itemInfo.ItemCode);
                        Append(ref sb, itemInfo.DepartmentID);
                        Append(ref sb, itemInfo.GroupID);
                        Append(ref sb, itemInfo.Name1);
                        Append(ref sb, itemInfo.Name2);
                        Append(ref sb, itemInfo.Name3);
                        Append(ref sb, itemInfo.Price);
                        Append(ref sb, itemInfo.UnitID);
                        Append(ref sb, itemInfo.BarcodeType1);
                        Append(ref sb, itemInfo.Label1ID);
                        Append(ref sb, itemInfo.ProducedDate);
                        Append(ref sb, itemInfo.FreshnessDate);
                        Append(ref sb, itemInfo.ValidDate);
                        Append(ref sb, itemInfo.Flag1);
                        Append(ref sb, itemInfo.Flag2);
                        Append(ref sb, itemInfo.Flag3);
                        item.WriteLine(sb.ToString());
                    }

                    item.Flush();
                    item.Close();
                }
                // Each note file has a PLUID and a Value column. An item whose note is null or
                // only one character long still writes a line, but an empty one, so every file has
                // one line per item after the header.
                using (StreamWriter note1Stream = new StreamWriter(tmpDescriptionNote1Path, false, Encoding.GetEncoding(1251)))
                {
                    //header
                    StringBuilder sb = new StringBuilder();
                    Append(ref sb, "PLUID");
                    Append(ref sb, "Value");
                    note1Stream.WriteLine(sb.ToString());

                    foreach (var descriptionNote1 in this.listDescriptions)
                    {
                        sb = new StringBuilder();

                        // The null-conditional comparison is false for a null note, so that item
                        // gets the empty line.
                        if (descriptionNote1.Note1?.Length > 1)
                        {
                            Append(ref sb, descriptionNote1.PLUID);
                            Append(ref sb, descriptionNote1.Note1);
                        }
                        note1Stream.WriteLine(sb.ToString());
                    }

                    note1Stream.Flush();
                    note1Stream.Close();
                }

                // Same layout as the Note1 file, filled from Note2.
                using (StreamWriter note2Stream = new StreamWriter(tmpDescriptionNote2Path, false, Encoding.GetEncoding(1251)))
                {
                    //header
                    StringBuilder sb = new StringBuilder();
                    Append(ref sb, "PLUID");
                    Append(ref sb, "Value");
                    note2Stream.WriteLine(sb.ToString());

                    foreach (var descriptionNote2 in this.listDescriptions)
                    {
                        sb = new StringBuilder();

                        if (descriptionNote2.Note2?.Length > 1)
                        {
                            Append(ref sb, descriptionNote2.PLUID);
                            Append(ref sb, descriptionNote2.Note2);
                        }
                        note2Stream.WriteLine(sb.ToString());
                    }

                    note2Stream.Flush();
                    note2Stream.Close();
                }

                // Same layout, filled from Note3.
                using (StreamWriter note3Stream = new StreamWriter(tmpDescriptionNote3Path, false, Encoding.GetEncoding(1251)))
                {
                    //header
                    StringBuilder sb = new StringBuilder();
                    Append(ref sb, "PLUID");
                    Append(ref sb, "Value");
                    note3Stream.WriteLine(sb.ToString());

                    foreach (var descriptionNote3 in this.listDescriptions)
                    {
                        sb = new StringBuilder();

                        if (descriptionNote3.Note3?.Length > 1)
                        {
                            Append(ref sb, descriptionNote3.PLUID);
                            Append(ref sb, descriptionNote3.Note3);
                        }
                        note3Stream.WriteLine(sb.ToString());
                    }

                    note3Stream.Flush();
                    note3Stream.Close();
                }

                // Same layout, filled from Note4.
                using (StreamWriter note4Stream = new StreamWriter(tmpDescriptionNote4Path, false, Encoding.GetEncoding(1251)))
                {
                    //header
                    StringBuilder sb = new StringBuilder();
                    Append(ref sb, "PLUID");
                    Append(ref sb, "Value");
                    note4Stream.WriteLine(sb.ToString());

                    foreach (var descriptionNote4 in this.listDescriptions)
                    {
                        sb = new StringBuilder();

                        if (descriptionNote4.Note4?.Length > 1)
                        {
                            Append(ref sb, descriptionNote4.PLUID);
                            Append(ref sb, descriptionNote4.Note4);
                        }
                        note4Stream.WriteLine(sb.ToString());
                    }

                    note4Stream.Flush();
                    note4Stream.Close();
                }

                // Pauses 300 ms and processes pending window messages before the state switches to
                // Running and the scale is contacted.
                Thread.Sleep(300);
                Application.DoEvents();

                ServerActiveState = ServerActiveState.Running;

                // The SDK's native library is stored as a resource and extracted to the temp
                // folder the first time; an existing file there is reused as it is.
                if (!File.Exists(Path.Combine(Path.GetTempPath(), "AclasSDK.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Path.GetTempPath(), "AclasSDK.dll"), Resources.AclasSDK);
                }

                // The address is converted again after PreCheck; MakeHostToDWord describes how the
                // parts are packed.
                uint dwTargetIP = MakeHostToDWord(IPAddress);

                // The temp folder, which holds the extracted library, becomes the process's
                // current directory before initialization; this changes the working directory for
                // the whole process.
                Directory.SetCurrentDirectory(Path.GetTempPath());
                AclasSDK.AclasSDK_Initialize(null);

                AclasSDK.TASSDKDeviceInfo DeviceInfo = new AclasSDK.TASSDKDeviceInfo();

                // When no device answers at that address, no task runs. Finalize still runs, and
                // ServerMessage gets whatever LastMessage already held, possibly from an earlier
                // run.
                if (AclasSDK.AclasSDK_GetDevicesInfo(dwTargetIP, 0, 0, ref DeviceInfo) == true)
                {
                    // Every task reports through this delegate to OnProgressEvent, so LastMessage
                    // ends up holding the result of the last callback of the last task.
                    AclasSDK.TASSDKOnProgressEvent OnProgress = new AclasSDK.TASSDKOnProgressEvent(OnProgressEvent);

                    if (BoolOption1 == true)
                    {
                        // With BoolOption1 on, a task over all PLU records ("*") runs and is
                        // awaited before the upload starts.
                        AclasSDK.AclasSDK_WaitForTask(AclasSDK.AclasSDK_ExecTaskA(DeviceInfo.Addr, DeviceInfo.Port, DeviceInfo.ProtocolType, 3, (int)DataType.PLU, "*", OnProgress, null));
                    }

                    // Uploads the item file. Each task here is awaited before the next one starts,
                    // so the items go first and the four note files follow in order.
                    int nTaskID = AclasSDK.AclasSDK_ExecTaskA(
                        DeviceInfo.Addr,
                        DeviceInfo.Port,
                        DeviceInfo.ProtocolType,
                        0,
                        (int)DataType.PLU,
                        tmpItemsExport,
                        OnProgress, null);

                    AclasSDK.AclasSDK_WaitForTask(nTaskID);

                    AclasSDK.AclasSDK_WaitForTask(AclasSDK.AclasSDK_ExecTaskA(DeviceInfo.Addr, DeviceInfo.Port, DeviceInfo.ProtocolType, 0, (int)DataType.Note1, tmpDescriptionNote1Path, OnProgress, null));
                    AclasSDK.AclasSDK_WaitForTask(AclasSDK.AclasSDK_ExecTaskA(DeviceInfo.Addr, DeviceInfo.Port, DeviceInfo.ProtocolType, 0, (int)DataType.Note2, tmpDescriptionNote2Path, OnProgress, null));
                    AclasSDK.AclasSDK_WaitForTask(AclasSDK.AclasSDK_ExecTaskA(DeviceInfo.Addr, DeviceInfo.Port, DeviceInfo.ProtocolType, 0, (int)DataType.Note3, tmpDescriptionNote3Path, OnProgress, null));
                    AclasSDK.AclasSDK_WaitForTask(AclasSDK.AclasSDK_ExecTaskA(DeviceInfo.Addr, DeviceInfo.Port, DeviceInfo.ProtocolType, 0, (int)DataType.Note4, tmpDescriptionNote4Path, OnProgress, null));
                }

                // Runs whether or not a device was found.
                AclasSDK.AclasSDK_Finalize();
                ServerMessage = LastMessage;
            }
            catch (Exception ex)
            {
                // Logs and rethrows; the finally block still removes the temp files.
                Logger.RegisterMessage(this, ex);
                throw ex;
            }
            finally
            {
                // The files are sent by now, or the export has failed; each run makes new ones.
                foreach (string tmpFile in new[] { tmpItemsExport, tmpDescriptionNote1Path, tmpDescriptionNote2Path, tmpDescriptionNote3Path, tmpDescriptionNote4Path })
                    File.Delete(tmpFile);
            }
        }

        /// <summary>
        /// Maps each SDK callback to LastMessage. Code 0 stores the success text formatted with
        /// Total, code 1 leaves LastMessage unchanged, and code 2 or any other code stores the
        /// failure text. Each later callback overwrites the earlier one.
        /// </summary>
        public void OnProgressEvent(uint nErrorCode, uint Index, uint Total, IntPtr lpUserData)
        {
            switch (nErrorCode)
            {
                case 0:
                    {
                        LastMessage = String.Format(_translateManager.GetTranslate("strSuccessfulExport", null), Total);
                        return;
                    }
                case 2:
                    {
                        LastMessage = _translateManager.GetTranslate("strUnSuccessfulExport", null);
                        break;
                    }
                case 1:
                    {
                        break;
                    }
                default:
                    {
                        LastMessage = _translateManager.GetTranslate("strUnSuccessfulExport", null);
                        break;
                    }
            }
        }

        /// <summary>
        /// Only an exception from MakeHostToDWord fails the check, for example a non-numeric part
        /// as in "192.168.a.1" or a negative part. A string without four parts returns 0 without
        /// throwing and passes the check.
        /// </summary>
        private bool PreCheck()
        {
            try
            {
                MakeHostToDWord(IPAddress);
            }
            catch (Exception ex)
            {
                ServerMessage = _translateManager.GetTranslate("strInvalidIPAddress", null);
                return false;
            }

            return true;
        }

        public uint MakeHostToDWord(string sHost)
        {
            ////Converts an (IP) address in a string to a host (stored left-to-right) 32-bit value

            uint KeppHost = 0;
            string[] ip_address_tokens = sHost.Split('.');
            if (ip_address_tokens.Length != 4)
            {
                return KeppHost;
            }

            for (int i = 0; i < ip_address_tokens.Length; ++i)
            {
                if ((Convert.ToUInt32(ip_address_tokens[i]) >= 0 && Convert.ToUInt32(ip_address_tokens[i]) <= 255))
                {
                    KeppHost += Convert.ToUInt32(Convert.ToUInt32(ip_address_tokens[i]) << (3 - i) * 8);
                }
                else
                {
                    return KeppHost;
                }
            }
            return KeppHost;
        }

        /// <summary>
        /// Clears attributes such as read-only on the extracted library before deleting it; any
        /// failure is ignored and the file stays.
        /// </summary>
        private void DeleteAclasSDK()
        {
            if (File.Exists(Path.Combine(Path.GetTempPath(), "AclasSDK.dll")))
            {
                try
                {
                    File.SetAttributes(Path.Combine(Path.GetTempPath(), "AclasSDK.dll"), FileAttributes.Normal);
                    File.Delete(Path.Combine(Path.GetTempPath(), "AclasSDK.dll"));
                }
                catch (Exception) { }
            }
        }
        #endregion

        /// <summary>
        /// Formats the value with the invariant culture and adds the tab after it. A null value
        /// becomes an empty string, so only the tab is added and the field is left empty.
        /// </summary>
        private void Append(ref StringBuilder sb, object value)
        {
            sb.Append(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            sb.Append(delimiter);
        }
        /// <summary>
        /// Builds one Item and one Descriptions per database row in the query's order. It replaces
        /// listDescriptions with the new descriptions, so both lists line up by index and share
        /// PLUID equal to the item ID.
        /// </summary>
        private List<Item> PrepareItemData()
        {
            List<Item> listItems = new List<Item>();
            listDescriptions = new List<Descriptions>();

            Descriptions description = new Descriptions();
            string filter = string.Empty;

            // Usability adds the usage and deleted-flag conditions; any other value leaves filter
            // empty, so neither condition is applied.
            switch (Usability)
            {
                case Usability.NotUsed:
                    filter = " AND g.IsVeryUsed = 0 AND g.Deleted = 0";
                    break;
                case Usability.VeryUsed:
                    filter = " AND g.IsVeryUsed = -1 AND g.Deleted = 0";
                    break;
                case Usability.NotUsedAndVeryUsed:
                    filter = " AND g.IsVeryUsed IN (0,-1) AND g.Deleted = 0";
                    break;
            }

            // Selects goods whose Barcode1 contains w and whose group code is at least three
            // characters long and whose group ID is in the list. Placeholder {0} takes the
            // usability filter and {1} takes the group list. Groups are matched on absolute IDs,
            // and rows are sorted by group code length and then by group code.
            var sql = @"SELECT
                    g.ID AS [ID],
                    g.Code AS [ItemCode],
                    g.Measure1 AS [Measure],
                    g.Name2 AS [ItemName],
                    g.PriceOut2 AS [Price],
                    g.PriceOut10 AS [PriceOut10],
                    g.Description AS [Description],
                    g.Catalog1 AS [Catalog1],
                    g.Catalog2 AS [Catalog2],
                    g.Catalog3 AS [Catalog3]
                FROM
                    (goods g LEFT JOIN goodsgroups gg ON ABS(gg.ID) = ABS(g.GroupID))
                WHERE 1=1
                    AND g.Barcode1 LIKE '%w%'
                    AND LEN(gg.Code) >= 3
                    {0}
                    AND gg.ID IN (0{1})
                ORDER BY LEN(gg.Code) ASC, gg.Code ASC";

            // Builds the IN list from GoodsGroupsIDList and skips parts that are not integers. "3,
            // 7,x" becomes ",3,7", which gives IN (0,3,7); an empty or unparsable list gives IN
            // (0).
            StringBuilder groupIds = new StringBuilder();
            foreach (string groupId in GoodsGroupsIDList.Split(','))
            {
                int id;
                if (int.TryParse(groupId.Trim(), out id))
                {
                    groupIds.Append(',').Append(id);
                }
            }

            // Only parsed integers and the fixed filter strings are inserted into the SQL text.
            sql = String.Format(sql, filter, groupIds.ToString());
            var dataSet = GlobalData.WHPro.dbApp.ExecuteDataset(sql);

            // Iterates over a copy of the first result table.
            foreach (DataRow row in dataSet.Tables[0].Copy().Rows)
            {
                Item itemInfo = new Item();
                // The ID is parsed from the item code, so every selected code must be an integer.
                // "00123" gives ID 123; a non-numeric code throws and ends the export.
                itemInfo.ID = int.Parse(row["ItemCode"].ToString());
                itemInfo.ItemCode = row["ItemCode"].ToString();

                // ItemName is split on '|' into up to three names: "Apple|Green|1kg" fills Name1,
                // Name2 and Name3. Parts after the third are dropped, and missing parts leave
                // Name2 and Name3 as empty strings.
                string itemName = row["ItemName"].ToString();
                if (itemName.Split('|').Length != 0)
                {
                    itemInfo.Name1 = itemName.Split('|')[0];
                    if (itemName.Split('|').Length > 1)
                    {
                        itemInfo.Name2 = itemName.Split('|')[1];
                        if (itemName.Split('|').Length > 2)
                        {
                            itemInfo.Name3 = itemName.Split('|')[2];
                        }
                    }
                }
                else
                {
                    itemInfo.Name1 = itemName;
                }

                itemInfo.Name1 = itemInfo.Name1.Substring(0, Math.Max(0, itemInfo.Name1.Length));
                itemInfo.Name2 = itemInfo.Name2.Substring(0, Math.Max(0, itemInfo.Name2.Length));
                itemInfo.Name3 = itemInfo.Name3.Substring(0, Math.Max(0, itemInfo.Name3.Length));

                // Price is parsed with the current culture and rounded to two decimals, so 3.456
                // becomes 3.46.
                itemInfo.Price = double.Parse(row["Price"].ToString());
                itemInfo.Price = Math.Round(itemInfo.Price, 2);
                // PriceOut10 sets Label1ID only when it is positive; otherwise the item keeps the
                // default Label1ID of 1. A non-integer value throws.
                if (int.Parse(row["PriceOut10"].ToString()) > 0)
                {
                    itemInfo.Label1ID = int.Parse(row["PriceOut10"].ToString());
                }

                // Each note is set only when its trimmed text is longer than one character.
                // Shorter text leaves the note null, and that note file then gets an empty line
                // for this item.
                description = new Descriptions();
                description.PLUID = itemInfo.ID;
                if (row["Description"].ToString().Trim().Length > 1)
                {
                    description.Note1 = row["Description"].ToString().Trim();
                }

                if (row["Catalog1"].ToString().Trim().Length > 1)
                {
                    description.Note2 = row["Catalog1"].ToString().Trim();
                }
                if (row["Catalog2"].ToString().Trim().Length > 1)
                {
                    description.Note3 = row["Catalog2"].ToString().Trim();
                }
                if(row["Catalog3"].ToString().Trim().Length > 1)
                {
                    description.Note4 = row["Catalog3"].ToString().Trim();
                }
                

                if (description != null)
                    listDescriptions.Add(description);

                listItems.Add(itemInfo);
            }

            return listItems;
        }

        /// <summary>
        /// Calls the base first and runs the stop steps only if Started is true, so a repeated call
        /// only reaches the base and GC.Collect. Exceptions are logged and not rethrown.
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

        //event handlers
        private void SendTimer_Tick(object sender, EventArgs e)
        {
            // Called for each tick of SendTimer. Without a synchronizing object,
            // System.Timers.Timer raises Elapsed on a thread-pool thread, so ProcessExport runs
            // here away from the thread that called StartWorking.
            switch (StartTypeSendData)
            {
                case StartTypes.OnlyOnTime:
                    // Only the time of day is compared, so this fires every day at OnlyTimeToSendData.
                    if (DateTime.Now.ToString("HH:mm:ss") == OnlyTimeToSendData.ToString("HH:mm:ss"))
                    {
                        ProcessExport();
                    }
                    break;

                case StartTypes.EveryTimeInterval:
                    ProcessExport();
                    break;

                case StartTypes.OnlyOnceAtTime:
                    // Matches date and time to the second, so the export runs only if a tick falls
                    // in that exact second.
                    if (DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") == TimeToSendData.ToString("dd.MM.yyyy HH:mm:ss"))
                    {
                        ProcessExport();
                    }
                    break;

                // On-demand exports run from StartWorking, not from the timer.
                case StartTypes.OnDemand:
                    break;

                // Compares only the date part of TimeToSendData, so every tick on that day starts
                // an export.
                case StartTypes.OnlyOnceAtDateAndTime:
                    if (DateTime.Now.ToString("dd.MM.yyyy") == TimeToSendData.ToString("dd.MM.yyyy"))
                    {
                        ProcessExport();
                    }
                    break;
            }
        }

        /// <summary>
        /// Gives the fixed server type name, for example wherever the server is shown as text.
        /// </summary>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        /// <summary>
        /// One row of the item file. PrepareItemData sets ID, ItemCode, the names, Price and
        /// sometimes Label1ID; every other written column keeps the defaults below. ProcessExport
        /// writes seventeen of these properties, in header order.
        /// </summary>
        public class Item
        {
            public int ID { get; set; }
            public string ItemCode { get; set; }
            public int DepartmentID { get; set; } = 28;
            public int GroupID { get; set; } = 1;
            public string Name1 { get; set; }
            public string Name2 { get; set; } = string.Empty;
            public string Name3 { get; set; } = string.Empty;
            public double Price { get; set; }
            public int UnitID { get; set; } = 4;
            public int BarcodeType1 { get; set; } = 7;
            public int BarcodeType2 { get; set; }
            public int Label1ID { get; set; } = 1;
            public int Label2ID { get; set; }
            /// <summary>
            /// Set when the Item is created in PrepareItemData, so all items of one export carry
            /// nearly the same time, formatted with the invariant culture.
            /// </summary>
            public string ProducedDate { set; get; } = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
            public int FreshnessDateFrom { get; set; } = 1;
            public int FreshnessDate { set; get; }
            public int ValidDateFrom { get; set; } = 2;
            public int ValidDate { set; get; }
            public byte Flag1 { set; get; } = 60;
            public byte Flag2 { set; get; } = 240;
            public WarehouseProExportToAclasScales.PackageType PackageType { get; set; }
            public int PackageDateFrom { get; set; } = 1;
            public float PackageWeight { set; get; }
            public float PackagePrice { set; get; }
            public int PackageRange { set; get; }
            public int PackageDays { set; get; }
            public int PackageHours { set; get; }
            public int DiscountID { set; get; }
            public float DiscountRate { set; get; }
            public int TareID { set; get; }
            public float TareValue { set; get; }
            public float LimitPrice { set; get; }
            public byte Flag3 { set; get; }
            public int ProducedDataRule { set; get; }
            public int Message1 { set; get; }
        }

        /// <summary>
        /// Up to four text notes for one item, linked to it by PLUID; each note goes into its own
        /// file.
        /// </summary>
        public class Descriptions
        {
            public int PLUID { get; set; }
            public string Note1 { get; set; }

            public string Note2 { get; set; }

            public string Note3 { get; set; }

            public string Note4 { get; set; }
        }

        /// <summary>
        /// Data-type codes passed to the SDK task for each file; PLU goes with the item file and
        /// Note1 to Note4 with the matching note files.
        /// </summary>
        enum DataType
        {
            PLU = 0,
            Note1 = 12,
            Note2 = 13,
            Note3 = 14,
            Note4 = 28
        }

        /// <summary>
        /// Type of Item.PackageType; PrepareItemData never sets that property, so it keeps the
        /// default, Normal.
        /// </summary>
        public enum PackageType
        {
            Normal = 0,
            FixedWeight = 1,
            FixedPrice = 2,
            FixedWeightAndPrice = 3,
            GiftBasket = 5
        }

        #region
        /// <summary>
        /// Written only by OnProgressEvent and read at the end of ProcessExport; it is not cleared
        /// between exports.
        /// </summary>
        private string LastMessage { get; set; }
        #endregion
    }
}
