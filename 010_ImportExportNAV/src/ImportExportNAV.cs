/*
 * Runs a timer-driven exchange between the local warehouse database and an ERP, through a shared
 * exchange folder and optionally FTP. StartWorking prepares the IN and OUT folders, opens the
 * warehouse connection and starts three WinForms timers. One timer calls SendDataToERP, one calls
 * GetDataFromERP, and a one-second watchdog stops the server once both have finished. The send and
 * get ticks share the deviceBusy flag, so only one exchange runs at a time. Each sets its timer's
 * Tag to true when it will not run again. StopWorking tears down the FTP client and timers and is
 * also the error path of both exchange ticks.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.Data;
using System.Text;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;
using TelbebexUtilityCenter.Operations;

namespace ImportExportNAV
{
    public partial class ImportExportNAV : DeviceServer
    {
        /// <summary>
        /// Set to code page 1251 in the constructor; the CSV reader and writer elsewhere in this
        /// class build the same encoding themselves.
        /// </summary>
        private Encoding defaultEncoding;
        public const string SERVER_TYPE_NAME = "Import/Export ERP NAV Ext";
        public const string COMPANY_CODE = "BG10";

        /// <summary>
        /// Paths of the CSV files written during one run; it is replaced with an empty list at the
        /// start of each send and get run and read by FTPUpload.
        /// </summary>
        List<string> filesList;
        private OrderOperation Operation;

        /// <summary>
        /// Each tick handler stops its own timer before working. Tag holds a bool that becomes true
        /// once that timer will not run again, which ThreadTimer watches.
        /// </summary>
        private System.Windows.Forms.Timer SendDataTimer;
        private System.Windows.Forms.Timer GetDataTimer;
        private System.Windows.Forms.Timer ThreadTimer;
        /// <summary>
        /// Shared by both tick handlers so a send and a get never overlap, including when
        /// Application.DoEvents inside a run lets another tick fire.
        /// </summary>
        private bool deviceBusy;
        /// <summary>
        /// Sub-folder of GlobalExchangeFolder under which MakeArchive writes its zip files.
        /// </summary>
        private string ArchiveDirectory = "Archive";
        /// <summary>
        /// Per-run caches, filled lazily by GetQtty and GetRatio and cleared by SendDataToERP.
        /// </summary>
        private DataSet dsStock;
        private DataSet dsRatio;

        /// <summary>
        /// Each underscore flag set to true turns on a property of the DeviceServer base. The rest
        /// sets up a single-device server reachable by FTP client or global exchange folder, with
        /// port 21 as the default.
        /// </summary>
        public ImportExportNAV()
        {
            this.ServerTypeID = 257;
            this._AutoStart = true;
            this._Clients = true;
            this._Enabled = true;
            this._Interface = true;
            this._MultiDevice = true;
            this._ServerId = true;
            this._ServerName = true;
            this._ServerType = true;
            this._Started = true;
            this._StartTypeSendData = true;
            this._StartTypeGetData = true;
            this._TimeToGetData = true;
            this._TimeToSendData = true;
            this._SendDataInterval = true;
            this._GetDataInterval = true;
            this._GlobalExchangeFolder = true;
            this._FTPServerAddress = true;
            this._FTPServerPort = true;
            this._UserLogin = true;
            this._UserPassword = true;
            this._GoodsIDField = true;
            this._PartnerIDField = true;
            this._GoodsGroupList = true;
            this._KIDField = true;
            this._OnlyTimeToGetData = true;
            this._OnlyTimeToSendData = true;
            this._ServerObject = true;
            this._PartnersGroupsList = true;
            this._ObjectsGroupsList = true;
            this._BoolOption0 = true;
            this.LicenseRequired = true;
            this.ExtendedLicenseRequired = true;

            this.MultiDevice = false;
            this.SupportedInterfaces.Add(Interfaces.FTPClient);
            this.SupportedInterfaces.Add(Interfaces.GlobalExchange);
            this.DefaultPort = "21";
            this.defaultEncoding = Encoding.GetEncoding(1251);
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        /// <summary>
        /// Relabels the two boolean options in the four translation tables and registers grid
        /// attributes for the date range, KIDField and BoolOption1. Each key is removed before it
        /// is added, so the new text replaces any earlier one. BoolOption0 gets new text only in bg
        /// and is left with no entry in ru, en and ro.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();

            GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption0", "Изписване");

            GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("BoolOption1");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption1");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("BoolOption1");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("BoolOption1");
            GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("BoolOption1", "Автоматический режим");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption1", "Автоматичен режим");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Add("BoolOption1", "Automatic mode");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("BoolOption1", "Automatic mode");

            TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes gidattrs = new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("KIDField");
            gidattrs.Order = 2004;
            gidattrs.IsBrowsable = true;
            gidattrs.IsReadOnly = false;
            AttributesList.Add(gidattrs);
            // StartDate and EndDate are shown only when automatic mode (BoolOption1) is off,
            // matching SelectSales, which uses the date range only then. The choice is made once,
            // from BoolOption1's value at this call.
            TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes attrs = new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StartDate");
            attrs.Order = 2000;
            attrs.IsBrowsable = !BoolOption1;
            attrs.IsReadOnly = false;
            AttributesList.Add(attrs);
            TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes attrs2 = new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("EndDate");
            attrs2.Order = 2001;
            attrs2.IsBrowsable = !BoolOption1;
            attrs2.IsReadOnly = false;
            AttributesList.Add(attrs2);

            TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes attrs3 = new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption1");
            // Order 1999 puts the mode switch ahead of StartDate (2000) and EndDate (2001).
            attrs3.Order = 1999;
            attrs3.IsBrowsable = true;
            attrs3.IsReadOnly = false;
            AttributesList.Add(attrs3);
        }

        /// <summary>
        /// Does its work only when the server is not already started. The exchange folder gets IN,
        /// where outgoing CSV files are written, and OUT, where incoming files are read; both are
        /// created if absent.
        /// </summary>
        public override void StartWorking()
        {
            base.StartWorking();

            try
            {
                if (this.Started == false)
                {
                    folderToWrite = Path.Combine(this.GlobalExchangeFolder, "IN");
                    folderToWatch = Path.Combine(this.GlobalExchangeFolder, "OUT");

                    if (!Directory.Exists(folderToWrite))
                    {
                        Directory.CreateDirectory(folderToWrite);
                    }
                    if (!Directory.Exists(folderToWatch))
                    {
                        Directory.CreateDirectory(folderToWatch);
                    }

                    // If the warehouse connection cannot be opened, the method returns with
                    // Started still false and no timers created, so a later call tries again.
                    GlobalData.WHProInit(true);

                    if (GlobalData.WHPro == null)
                    {
                        return;
                    }

                    // Started is set before the timers are built, so StopWorking, called from the
                    // catch below or from a tick, finds the server started and tears it down.
                    this.Started = true;
                    this.ThreadTimer = new System.Windows.Forms.Timer { Interval = 1000 };
                    this.ThreadTimer.Tick += new System.EventHandler(this.ThreadTimerTick);
                    this.ThreadTimer.Start();

                    this.InitializeConnection();
                    this.InitializeGetTimer();
                    // Leaves about 100 ms between starting the get timer and the send timer, so
                    // their first ticks are offset.
                    System.Threading.Thread.Sleep(100);
                    this.InitializeSendTimer();

                    Logger.RegisterMessage(this, "Started");
                }
            }
            catch (Exception ex)
            {
                // Any failure during start-up is logged and followed by StopWorking, which acts
                // only if Started was already set.
                Logger.RegisterMessage(this, ex);
                this.StopWorking();
            }

            GC.Collect();
        }

        /// <summary>
        /// Acts only while Started is true. deviceBusy is cleared so a later start is not blocked
        /// by a run that ended in an exception. The FTP connection is closed and dropped so
        /// CheckFTP builds a fresh one, and the three timers are stopped and released. Errors are
        /// logged, not rethrown.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (this.Started)
                {
                    this.Started = false;
                    this.deviceBusy = false;
                    base.StopWorking();
                    if (this.ftp != null)
                    {
                        this.ftp.Close();
                        this.ftp = null;
                    }
                    this.ThreadTimer.Stop();
                    this.SendDataTimer.Stop();
                    this.GetDataTimer.Stop();
                    this.ThreadTimer = null;
                    this.SendDataTimer = null;
                    this.GetDataTimer = null;
                    this.Started = false;
                    Logger.RegisterMessage(this, "Stopped");
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }

            GC.Collect();
        }

        public override void Init()
        {
            base.Init();
        }

        /// <summary>
        /// Repeats the warehouse initialisation that StartWorking has just performed.
        /// </summary>
        private void InitializeConnection()
        {
            GlobalData.WHProInit(true);
        }

        /// <summary>
        /// Picks the tick period from the start type. Interval uses SendDataInterval in minutes, so
        /// 5 gives 5 × 1000 × 60 = 300000 ms. StartProgram ticks once after 1 s, and Time and Once
        /// poll every 60 s so they can match the set minute. With None the timer never starts and
        /// its Tag is set true at once, so the watchdog counts it as finished.
        /// </summary>
        private void InitializeSendTimer()
        {
            this.SendDataTimer = new System.Windows.Forms.Timer
            {
                Interval = ((StartTypeSendData == StartTypes.Interval) ? (SendDataInterval * 1000 * 60) : 60000),
                Tag = false
            };
            if (StartTypeSendData == StartTypes.StartProgram)
            {
                SendDataTimer.Interval = 1000;
            }
            SendDataTimer.Tick += new System.EventHandler(SendDataTimerTick);

            if (StartTypeSendData != StartTypes.None)
            {
                SendDataTimer.Start();
            }
            else
            {
                this.SendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Same scheme as InitializeSendTimer, driven by StartTypeGetData and GetDataInterval.
        /// </summary>
        private void InitializeGetTimer()
        {
            this.GetDataTimer = new System.Windows.Forms.Timer
            {
                Interval = ((StartTypeGetData == StartTypes.Interval) ? (GetDataInterval * 1000 * 60) : 60000),
                Tag = false
            };
            if (StartTypeGetData == StartTypes.StartProgram)
            {
                GetDataTimer.Interval = 1000;
            }
            this.GetDataTimer.Tick += new System.EventHandler(this.GetDataTimerTick);

            if (StartTypeGetData != StartTypes.None)
            {
                GetDataTimer.Start();
            }
            else
            {
                this.GetDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// A tick that finds the device busy leaves without doing anything; the timer keeps running
        /// and tries again on its next tick. Otherwise the timer is stopped for the length of the
        /// run and restarted only by modes that repeat, so a slow run never stacks ticks.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                if (deviceBusy)
                    return;

                deviceBusy = true;
                SendDataTimer.Stop();

                switch (StartTypeSendData)
                {
                    case StartTypes.StartProgram: //at start
                        SendDataToERP();

                        // StartProgram runs once; Tag true tells ThreadTimer this timer is done.
                        SendDataTimer.Tag = true;
                        break;
                    case StartTypes.Interval://on interval 
                        SendDataToERP();

                        SendDataTimer.Start();
                        break;
                    case StartTypes.Time: //on this time
                        // Time mode compares hours and minutes only, so with the 60 s poll the
                        // send fires on the poll that falls within that minute of each day.
                        if (DateTime.Now.ToString("HH:mm") == TimeToSendData.ToString("HH:mm"))
                        {
                            SendDataToERP();
                        }

                        SendDataTimer.Start();
                        break;
                    // Once mode checks every minute until the exact date and minute match, then
                    // marks the timer finished.
                    case StartTypes.Once: //once, at this date and time
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToSendData.ToString("dd/MM/yyyy HH:mm"))
                        {
                            SendDataToERP();

                            SendDataTimer.Tag = true;
                        }
                        else SendDataTimer.Start();
                        break;
                    default:
                        break;
                }

                // deviceBusy is cleared here only on success; after an exception, StopWorking
                // clears it instead.
                deviceBusy = false;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                this.StopWorking();
            }
        }

        /// <summary>
        /// Mirrors SendDataTimerTick for the import direction, using TimeToGetData and
        /// GetDataFromERP. It shares deviceBusy, so a get waits while a send runs and vice versa.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                if (deviceBusy)
                    return;

                deviceBusy = true;
                GetDataTimer.Stop();

                switch (StartTypeGetData)
                {
                    case StartTypes.StartProgram: //at start
                        GetDataFromERP();

                        GetDataTimer.Tag = true;
                        break;
                    case StartTypes.Interval://on interval 
                        GetDataFromERP();

                        GetDataTimer.Start();
                        break;
                    case StartTypes.Time: //on this time
                        if (DateTime.Now.ToString("HH:mm") == TimeToGetData.ToString("HH:mm"))
                        {
                            GetDataFromERP();
                        }

                        GetDataTimer.Start();
                        break;
                    case StartTypes.Once: //once, at this date and time
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                        {
                            GetDataFromERP();

                            GetDataTimer.Tag = true;
                        }
                        else GetDataTimer.Start();
                        break;
                    default:
                        break;
                }

                deviceBusy = false;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                this.StopWorking();
            }
        }

        /// <summary>
        /// Watchdog that runs every second. Once both Tags are true, meaning neither timer will run
        /// again (StartProgram done, Once done, or None), the server stops itself. Interval and
        /// Time modes never set Tag, so in those modes it keeps polling.
        /// </summary>
        private void ThreadTimerTick(object sender, EventArgs e)
        {
            this.ThreadTimer.Stop();
            if ((bool)this.SendDataTimer.Tag && (bool)this.GetDataTimer.Tag)
            {
                this.StopWorking();
            }
            else
            {
                this.ThreadTimer.Start();
            }
        }

        /// <summary>
        /// This name is also the key into the translation tables in Initialize and the company name
        /// that DistributorNo looks up in the registration table.
        /// </summary>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
    }
}
