/*
 * Runs a scales server that sends goods data to a scale through the DeviceManager COM driver.
 * Initialize calls InitDriverInterface, which finds the driver devices, picks the one matching
 * DriverID and works out the connection interface. StartWorking opens the WHPro connection and
 * starts three WinForms timers, whose ticks run on the UI thread. The send timer calls
 * SendDataToERP, which configures FPMain, queries goods and programs each one into the scale,
 * while the get timer calls GetDataFromERP, and a shared deviceBusy flag keeps the two from
 * overlapping. Each work timer marks itself finished in its Tag, the third timer stops the server
 * once both are finished, and selectedDevice, the cached FPMain instance and
 * GlobalData.DeviceArray carry state from discovery into sending.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Net;
using System.Diagnostics;
using System.Net.Sockets;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using static TelbebexUtilityCenter.GlobalData;
using PropertyGridExt = TelbebexUtilityCenter.PropertyGridExt;

namespace ScalesModule
{
    public class ScalesModule : DeviceServer
    {
        /// <summary>
        /// ToString also returns this text, so it is the key for this module's entries in
        /// GlobalTranslateManager and GlobalDriverList, and every instance of the module shares
        /// those entries.
        /// </summary>
        public const string SERVER_TYPE_NAME = "Device Manager Scales";
        /// <summary>
        /// Runs SendDataToERP. Its Tag holds a bool that turns true once the timer will fire no
        /// more, and ThreadTimerTick reads it.
        /// </summary>
        System.Windows.Forms.Timer SendDataTimer;
        /// <summary>
        /// Runs GetDataFromERP, with the same Tag convention as SendDataTimer.
        /// </summary>
        System.Windows.Forms.Timer GetDataTimer;
        /// <summary>
        /// Checks once a second whether both work timers are finished, and stops the server when
        /// they are.
        /// </summary>
        System.Windows.Forms.Timer ThreadTimer;
        /// <summary>
        /// Shared by both tick handlers: whichever sets it first runs its work. A tick that finds
        /// it set returns at once, before stopping its timer, so that timer keeps running and tries
        /// again at its next interval.
        /// </summary>
        bool deviceBusy = false;
        /// <summary>
        /// The driver object whose ID equals DriverID, set by InitDriverInterface and handed to the
        /// driver as Device in SendDataToERP. It stays null when no such device was found.
        /// </summary>
        object selectedDevice = null;
        /// <summary>
        /// Cached DeviceManager.FPMain instance, created on demand by FPMain(). SendDataToERP sets
        /// it back to null after saving settings, so the next use builds a fresh one.
        /// </summary>
        object _fpMain=null;
        /// <summary>
        /// Cache for DMPath, filled on its first call.
        /// </summary>
        string dmPath;

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        public ScalesModule()
        {
            // ServerTypeID and the underscore-prefixed members are base-class members. This
            // constructor switches on every flag listed and accepts the RS, COM port and Ethernet
            // interfaces.
            ServerTypeID = 221;
            _AutoStart=true;
            _Enabled=true;
            _Object =true;
            _ServerId=true;
            _ServerName =true;
            _ServerType=true;
            _Started=true;
            _StartTypeSendData =true;
            _TimeToSendData=true;
            _SendDataInterval=true;
            _GoodsGroupList=true;
            _OnlyTimeToSendData =true;
            _DriverID=true;
            _PortNumber=true;
            _BaudRate=true;
            _DataBits=true;
            _Parity=true;
            _StopBit=true;
            _Interface=true;
            _SupportedInterfaces=true;
            _IPAddress =true;
            _IPPort=true;
            _GoodsIDField=true;
            _BoolOption0 =true;
            _Usability=true;
            _StringOption00 =true;
            LicenseRequired = true;
            _MIPrice=true;
            SupportedInterfaces = new List<Interfaces> { Interfaces.RS, Interfaces.ComPort, Interfaces.Ethernet };

            Encoding encWin1251 = Encoding.GetEncoding(866);

            // GetName().ToString() gives the full assembly display name, with name, version,
            // culture and public key token, not only the version number.
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        /// <summary>
        /// Задава преводите на допълнителните настройки и ги записва в PropertyGridExt
        /// </summary>
        public override void Initialize()
        {
            // A failure in driver discovery is only logged, so the translated labels and property
            // attributes below are still registered.
            try
            {
                InitDriverInterface();
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, "Initialize: " + ex.Message);
            }
            // Each label is removed from every language before it is added again, so calling
            // Initialize a second time replaces the text instead of colliding with the existing
            // key.
            GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("GoodsIDField");
            GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("GoodsIDField", "Дополнительное описание");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("GoodsIDField", "Допълнително описание");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Add("GoodsIDField", "Additional description");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("GoodsIDField", "Additional description");
            GlobalData.GlobalTranslateManager[this.ToString()].de.Add("GoodsIDField", "Zusätzliche Beschreibung");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("BoolOption0", "Использовать дополнительное описание");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption0", "Използване допълнително описание");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Add("BoolOption0", "Use additional description");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("BoolOption0", "Use additional description");
            GlobalData.GlobalTranslateManager[this.ToString()].de.Add("BoolOption0", "Verwende zusätzliche Beschreibung");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("StringOption00");
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("StringOption00");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("StringOption00");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("StringOption00");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("StringOption00");
            GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("StringOption00", "Параметры");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption00", "Параметри");
            GlobalData.GlobalTranslateManager[this.ToString()].en.Add("StringOption00", "Parameters");
            GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("StringOption00", "Parameters");
            GlobalData.GlobalTranslateManager[this.ToString()].de.Add("StringOption00", "Rahmenbedingungen");
            // BoolOption0 is read only once, here. The additional-description field is shown only
            // if that option was already on when Initialize ran, and changing the option later has
            // no effect until Initialize runs again.
            PropertyGridExt.PropertyAttributes pa = new PropertyGridExt.PropertyAttributes("GoodsIDField");
            pa.Order = 1000;
            pa.IsBrowsable = BoolOption0;
            pa.IsReadOnly = false;
            this.AttributesList.Add(pa);

            // SelectedDocuments is always shown, ordered after the additional-description field.
            // SendDataToERP turns its value into a document filter.
            PropertyGridExt.PropertyAttributes sd = new PropertyGridExt.PropertyAttributes("SelectedDocuments");
            sd.Order = 2000;
            sd.IsBrowsable = true;
            sd.IsReadOnly = false;
            this.AttributesList.Add(sd);
        }

        /// <summary>
        /// Fills DriversList and selectedDevice from the DeviceManager driver, then derives
        /// Interface and the default connection fields from the selected device's ActiveProperties.
        /// Enumeration runs only when no non-empty list is cached under the module name; otherwise
        /// the cached DeviceArray supplies the device. Any exception is logged and leaves in place
        /// whatever was assigned before it.
        /// </summary>
        void InitDriverInterface()
        {
            try
            {
                // Reused as the one-argument array for every reflective call below; its single
                // slot is overwritten before each call.
                object[] parameters = new object[1];
                if (GlobalData.GlobalDriverList.ContainsKey(this.ToString()))
                {
                    this.DriversList = (Dictionary<int,string>)GlobalData.GlobalDriverList[this.ToString()];
                // Takes the device cached by an earlier enumeration. DeviceArray is indexed by
                // device ID, so DriverID has to fall inside the array.
                selectedDevice = ((object[])GlobalData.DeviceArray)[DriverID];
                }

                if ((this.DriversList == null) || (DriversList.Count == 0))
                {
                    if (((object[])GlobalData.DeviceArray) == null)
                    {
                        // Device IDs are used directly as indices, so only IDs from 0 to 99999
                        // fit. A larger ID throws, and the outer catch ends the method.
                        GlobalData.DeviceArray = new object[100000];
                    }
                    this.DriversList = new Dictionary<int, string>();
                    if (_fpMain == null)
                    {
                        _fpMain = FPMain();
                    }
                    // DevicesCount, AvailableDevices, Device and DeviceName are late-bound members
                    // of the COM object, so a misspelled or missing member fails only at run time.
                    int devicesCount = Convert.ToInt32(_fpMain.GetType().InvokeMember("DevicesCount", BindingFlags.GetProperty, null, _fpMain, null));
                    for (int i = 0; i < devicesCount; i++)
                    {
                        parameters[0] = i;
                        object device = _fpMain.GetType().InvokeMember("AvailableDevices", BindingFlags.InvokeMethod, null, _fpMain, parameters);
                        parameters[0] = device;//device is an object of type IDevice, not a property
                        _fpMain.GetType().InvokeMember("Device", BindingFlags.SetProperty, null, _fpMain, parameters);//first, set object with this id to current driver
                        // DeviceName is read after Device is set, so it describes the device just
                        // selected. Devices reporting an empty name are neither cached nor listed.
                        string driverTypeName = Convert.ToString(_fpMain.GetType().InvokeMember("DeviceName", BindingFlags.GetProperty, null, _fpMain, null));
                        if (!String.IsNullOrEmpty(driverTypeName))
                        {
                            int id = Convert.ToInt32(device.GetType().InvokeMember("ID", BindingFlags.GetProperty, null, device, null));
                            ((object[])GlobalData.DeviceArray)[id] = device;//save type of driver device with id in list after it
                            if (id == DriverID)
                            {
                                selectedDevice = device;
                            }
                            // Only devices whose DeviceType equals 3 enter DriversList. Every
                            // named device is still cached in DeviceArray and can still become
                            // selectedDevice.
                            if (Convert.ToInt32(device.GetType().InvokeMember("DeviceType", BindingFlags.GetProperty, null, device, null)) == 3)
                            {
                                try
                                {
                                    string value = "";
                                    // An ID already present keeps its name unless that name is
                                    // empty, in which case the name is replaced. A failing add is
                                    // swallowed, so one device cannot stop the loop.
                                    if (DriversList.TryGetValue(id, out value))
                                    {
                                        if (String.IsNullOrEmpty(value))
                                        {
                                            this.DriversList.Remove(id);
                                            this.DriversList.Add(id, driverTypeName);
                                        }
                                    }
                                    else
                                    {
                                        this.DriversList.Add(id, driverTypeName);
                                    }
                                }
                                catch { }
                            }
                        }
                    }
                    // Rebuilds the dictionary by inserting entries in alphabetical order of name,
                    // adding for each sorted name the first pair with that value. With duplicate
                    // names, e.g. {5:A, 7:A, 2:B}, the sorted names are A, A, B. The first A adds
                    // 5; the second A finds 5 again, Add throws and the catch breaks; then 2:B is
                    // added. Only {5:A, 2:B} remain, and ID 7 is dropped.
                    Dictionary<int, String> driversList = new Dictionary<int, string>();
                    string[] driversArray = new string[this.DriversList.Count];
                    this.DriversList.Values.CopyTo(driversArray, 0);
                    List<string> drivers = new List<string>(driversArray);
                    drivers.Sort();
                    for (int i = 0; i < drivers.Count; i++)
                    {
                        foreach (KeyValuePair<int, string> pair in this.DriversList)
                        {
                            if (pair.Value != drivers[i]) continue;
                            try
                            {
                                driversList.Add(pair.Key, pair.Value);
                                break;
                            }
                            catch 
                            {
                                break;
                            }
                        }
                    }
                    this.DriversList = new Dictionary<int, string>(driversList);
                }
                // Publishes the list under the module name so that other instances reuse it; the
                // indexer replaces an existing entry.
                if (!GlobalData.GlobalDriverList.ContainsKey(this.ToString()))
                {
                    GlobalData.GlobalDriverList.Add(this.ToString(), this.DriversList);
                }
                else
                {
                    GlobalData.GlobalDriverList[this.ToString()] = this.DriversList;
                }
                // Without a selected device, the interface and connection fields keep their
                // configured values.
                if (selectedDevice == null) return;

                if (_fpMain == null)
                {
                    _fpMain = FPMain();
                }
                parameters[0] = selectedDevice;
                _fpMain.GetType().InvokeMember("Device", BindingFlags.SetProperty, null, _fpMain, parameters);//first, set object with this id to current driver
                // ActiveProperties is searched as plain text for tag sequences. The checks run in
                // order, and each later match overrides Interface. For example, '<IP><Encoding>'
                // also contains '<Encoding>' and '<IP>', so Interface becomes RS and then
                // Ethernet. '<Port><BaudRate>' is checked last and wins whenever it is present.
                string activeProperties = Convert.ToString(_fpMain.GetType().InvokeMember("ActiveProperties", BindingFlags.GetProperty, null, _fpMain, null));
                // The defaults below are written into the configuration section for this server's
                // ID.
                ServerSectionConfig sc = (ServerSectionConfig)GlobalData.Config.GetSection(this.ServerId);
                if (activeProperties.Contains("<Encoding>"))
                {
                    Interface = TelbebexUtilityCenter.Interfaces.RS;
                }
                if (activeProperties.Contains("<IP><Encoding>"))
                {
                    Interface = TelbebexUtilityCenter.Interfaces.Ethernet;
                    // An empty or localhost address is replaced with a fixed address, and an empty
                    // or '0' port is replaced with the driver's IPPort.
                    if (String.IsNullOrEmpty(sc.IPAddress) || (sc.IPAddress.Contains("localhost")))
                    {
                        sc.IPAddress = "127.0.0.001";
                    }

                    if (String.IsNullOrEmpty(sc.IPPort)||(sc.IPPort == "0"))
                    {
                        sc.IPPort = Convert.ToString(_fpMain.GetType().InvokeMember("IPPort", BindingFlags.GetProperty, null, _fpMain, null));
                    }
                }
                // Here the default address comes from the driver's IP rather than from a fixed
                // value.
                if (activeProperties.Contains("<IP><IPPort>"))
                {
                    Interface = TelbebexUtilityCenter.Interfaces.Ethernet;
                    if (String.IsNullOrEmpty(sc.IPAddress) || (sc.IPAddress.Contains("localhost")))
                    {
                        sc.IPAddress = Convert.ToString(_fpMain.GetType().InvokeMember("IP", BindingFlags.GetProperty, null, _fpMain, null));
                    }

                    if (String.IsNullOrEmpty(sc.IPPort)||(sc.IPPort == "0"))
                    {
                        sc.IPPort = Convert.ToString(_fpMain.GetType().InvokeMember("IPPort", BindingFlags.GetProperty, null, _fpMain, null));
                    }
                }
                // A bare '<IP>' fills only the address; the port stays as configured.
                if (activeProperties.Contains("<IP>"))
                {
                    Interface = TelbebexUtilityCenter.Interfaces.Ethernet;
                    if (String.IsNullOrEmpty(sc.IPAddress) || (sc.IPAddress.Contains("localhost")))
                    {
                        sc.IPAddress = Convert.ToString(_fpMain.GetType().InvokeMember("IP", BindingFlags.GetProperty, null, _fpMain, null));
                    }
                }
                if (activeProperties.Contains("<Operator>"))
                {
                    this._UserLogin = true;
                    // The operator comes from the driver only when no login is configured, whereas
                    // the password below is always overwritten with the driver's value.
                    if (String.IsNullOrEmpty(this.UserLogin))
                    {
                        sc.UserLogin = Convert.ToString(_fpMain.GetType().InvokeMember("Operator", BindingFlags.GetProperty, null, _fpMain, null));
                    }
                }
                if (activeProperties.Contains("<Password>"))
                {
                    this._UserPassword = true;
                    sc.UserPassword = Convert.ToString(_fpMain.GetType().InvokeMember("Password", BindingFlags.GetProperty, null, _fpMain, null));
                }
                if (activeProperties.Contains("<Port><BaudRate>"))
                {
                    Interface = TelbebexUtilityCenter.Interfaces.ComPort;
                }
                // Whatever interface the checks settled on is copied to the section config. With
                // no matching tag, it is the Interface that was already set.
                sc.Interface = Interface;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, "InitDriverInterface: " + ex.Message);
            }
        }

        void InitDriverInterfaceOld()
        {
           
        }
        /// <summary>
        /// Стартира обработката на данни за файла
        /// </summary>
        public override void StartWorking()
        {
            base.StartWorking();
            try
            {
                // Started guards against a second start. If WHPro is still null after
                // initialization, the method returns with Started false and no timers created.
                if (!this.Started)
                {
                    GlobalData.WHProInit(true);
                    
                    if (GlobalData.WHPro == null) return;

                    this.Started = true;
                    this.ServerActiveState = ServerActiveState.Started;
                    Application.DoEvents();
                    // ThreadTimerTick reads the Tags of both work timers, so those timers must be
                    // created before its first tick is handled.
                    ThreadTimer = new System.Windows.Forms.Timer();
                    ThreadTimer.Interval = 1000;
                    ThreadTimer.Tick += new EventHandler(ThreadTimerTick);
                    ThreadTimer.Start();
                    InitializeConnection();
                    InitializeGetTimer();
                    Thread.Sleep(100);
                    InitializeSendTimer();
                    

                    
                    Logger.RegisterMessage(this, "Started");
                }
            }
            catch (Exception err)
            {
                Logger.RegisterMessage( this,err);
            }
            GC.Collect();
        }

        /// <summary>
        /// Спира работата на драйвера
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (this.Started)
                {
                    // Started is cleared first, so a repeated call, including one made by a
                    // failing tick handler, does nothing.
                    this.Started = false;
                    this.ServerActiveState = ServerActiveState.Stopping;
                    ThreadTimer.Stop();
                    SendDataTimer.Stop();
                    GetDataTimer.Stop();
                    base.StopWorking();

                    // The timers are dropped after stopping; StartWorking builds new ones on the
                    // next start.
                    ThreadTimer = null;
                    SendDataTimer = null;
                    GetDataTimer = null;
                    
                    Logger.RegisterMessage(this, "Stopped");
                }
            }
            catch (Exception err)
            {
                Logger.RegisterMessage( this,err);
            }
            GC.Collect();
        }

        private void InitializeConnection()
        {
            GlobalData.WHProInit(true);
        }

        private void InitializeSendTimer()
        {
            SendDataTimer = new System.Windows.Forms.Timer();
            // The interval is in milliseconds. With StartTypes.Timer it is SendDataInterval
            // minutes times 60000, e.g. 5 gives 300000. Every other mode polls once a minute,
            // matching the minute-level time comparison that OnlyDaily and OnlyOnce use.
            SendDataTimer.Interval = ((StartTypeSendData == StartTypes.Timer) ? SendDataInterval * 60 * 1000 : 60000);//converto to milliseconds
            
            // Tag stays false while the timer still has work. Manual mode never starts the timer
            // and marks it finished at once.
            SendDataTimer.Tag = false;
            if (StartTypeSendData == StartTypes.Immediately)
            {
                // Immediately fires after one second; SendDataTimerTick then runs it only once.
                SendDataTimer.Interval = 1000;
            }
            SendDataTimer.Tick += new EventHandler(SendDataTimerTick);
            if (StartTypeSendData != StartTypes.Manual)
            {
                SendDataTimer.Start();
            }
            else
            {
                SendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Same scheme as InitializeSendTimer, driven by StartTypeGetData, GetDataInterval and
        /// TimeToGetData.
        /// </summary>
        private void InitializeGetTimer()
        {
            GetDataTimer = new System.Windows.Forms.Timer();
            GetDataTimer.Interval = ((StartTypeGetData == StartTypes.Timer) ? GetDataInterval * 60 * 1000 : 60000);//converto to milliseconds
            GetDataTimer.Tag = false;
            if (StartTypeGetData == StartTypes.Immediately)
            {
                GetDataTimer.Interval = 1000;
            }
            GetDataTimer.Tick += new EventHandler(GetDataTimerTick);
            if (StartTypeGetData != StartTypes.Manual)
            {
                GetDataTimer.Start();
            }
            else
            {
                GetDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// The timer is stopped while the work runs and restarted only by modes that expect another
        /// run, so ticks cannot pile up during a long send. Modes that finish set Tag to true,
        /// which lets ThreadTimerTick stop the server once the get timer is finished too. Any
        /// exception is logged, the busy flag is cleared and the whole server is stopped.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                // SendDataToERP pumps messages with Application.DoEvents, so the other timer's
                // tick can run in the middle of it; this flag turns such a tick away.
                if (deviceBusy) return;
                deviceBusy = true;
                SendDataTimer.Stop();
                switch (StartTypeSendData)
                {
                    case StartTypes.Immediately:
                        {
                            SendDataToERP();
                            SendDataTimer.Tag = true;
                            break;
                        }
                    case StartTypes.Timer:
                        {
                            SendDataToERP();
                            
                            SendDataTimer.Start();
                            break;
                        }
                    case StartTypes.OnlyDaily:
                        {
                            // Compares only hour and minute. With the one-minute interval, a tick
                            // normally lands in the configured minute once a day; e.g. with
                            // TimeToSendData at 14:30, the tick falling between 14:30:00 and
                            // 14:30:59 sends.
                            if (DateTime.Now.ToString("HH:mm")==TimeToSendData.ToString("HH:mm"))
                            {
                                SendDataToERP();
                            }
                            SendDataTimer.Start();
                            break;
                        }
                    case StartTypes.OnlyOnce:
                        {
                            // Date and minute must both match, and both sides are formatted in the
                            // same culture. After a run, Tag becomes true and the timer is not
                            // restarted, so the send happens once.
                            if (DateTime.Now.ToString("dd/MM/yyyy HH:mm")==TimeToSendData.ToString("dd/MM/yyyy HH:mm"))
                            {
                                SendDataToERP();
                                SendDataTimer.Tag = true;
                            }
                            else
                            {
                                SendDataTimer.Start();
                            }
                            break;
                        }
                }
                deviceBusy = false;
            }
            catch (Exception err)
            {
                Logger.RegisterMessage(this, err);
                deviceBusy = false;
                StopWorking();
            }
        }

        /// <summary>
        /// Mirrors SendDataTimerTick for the get direction, calling GetDataFromERP with the get
        /// timer's own schedule fields.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                // Shares deviceBusy with the send handler, so a send and a get never run at the
                // same time.
                if (deviceBusy) return;
                deviceBusy = true;
                GetDataTimer.Stop();
                switch (StartTypeGetData)
                {
                    case StartTypes.Immediately:
                        {
                            GetDataFromERP();
                            GetDataTimer.Tag = true;
                            break;
                        }
                    case StartTypes.Timer:
                        {
                            GetDataFromERP();
                            
                            GetDataTimer.Start();
                            break;
                        }
                    case StartTypes.OnlyDaily:
                        {
                            if (DateTime.Now.ToString("HH:mm")==TimeToGetData.ToString("HH:mm"))
                            {
                                GetDataFromERP();
                            }
                            GetDataTimer.Start();
                            break;
                        }
                    case StartTypes.OnlyOnce:
                        {
                            if (DateTime.Now.ToString("dd/MM/yyyy HH:mm")==TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                            {
                                GetDataFromERP();
                                GetDataTimer.Tag = true;
                            }
                            else
                            {
                                GetDataTimer.Start();
                            }
                            break;
                        }
                }
                deviceBusy = false;
            }
            catch (Exception err)
            {
                Logger.RegisterMessage(this, err);
                deviceBusy = false;
                StopWorking();
            }
        }

        /// <summary>
        /// Stops itself while checking and starts again unless both work timers report Tag true.
        /// For example, Immediately sending with Manual getting makes the server stop itself on the
        /// first check after the single send.
        /// </summary>
        private void ThreadTimerTick(object sender, EventArgs e)
        {
            ThreadTimer.Stop();
            if (((bool)SendDataTimer.Tag) && ((bool)GetDataTimer.Tag))
            {
                StopWorking();
            }
            else
            {
                ThreadTimer.Start();
            }
        }
        /// <summary>
        /// Връща пътя до работната директория на Device Test Tool
        /// </summary>
        /// <returns></returns>
        string DMPath()
        {

            // The path is built once, under the common application data folder. The directory is
            // checked and created on every call, so it is recreated if it disappears while
            // running.
            if (String.IsNullOrEmpty(dmPath))
            {
                dmPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Telbebex", "Device Test Tool");
            }
            if (!Directory.Exists(dmPath))
            {
                Directory.CreateDirectory(dmPath);
            }
            return dmPath;
        }

        /// <summary>
        /// Pushes the goods list to the scale through the DeviceManager COM driver. It writes the
        /// connection settings twice: once through reflection on the cached FPMain and once through
        /// a new dynamic FPMain, each followed by SaveSettings into DeviceTestTool.config. It then
        /// queries goods from the WHPro database, programs each item with ScaleItemPrograming and
        /// writes the same rows to a CSV named after ServerName.
        /// </summary>
        void SendDataToERP()
        {
            ServerActiveState = ServerActiveState.Sending;
            Application.DoEvents();
            try
            {
                object[] parameters = new object[1];
                object[] parameters2 = new object[2];
                if (_fpMain == null)
                {
                    _fpMain = FPMain();
                }
                // selectedDevice is passed as is, including when InitDriverInterface found no
                // device with DriverID.
                parameters[0] = selectedDevice;
                _fpMain.GetType().InvokeMember("Device", BindingFlags.SetProperty, null, _fpMain, parameters);//first, set object with this id to current driver

                    string tmpString = _fpMain.GetType().InvokeMember("Device", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                    
                    parameters[0] = BaudRate;
                    _fpMain.GetType().InvokeMember("BaudRate", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("BaudRate", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                    parameters[0] = PortNumber;
                    _fpMain.GetType().InvokeMember("Port", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("Port", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                    // Optional settings are written only when non-empty, so an empty configuration
                    // value leaves the driver's own value in place.
                    if (!String.IsNullOrEmpty(StringOption00))
                    {

                        parameters[0] =StringOption00;
                    _fpMain.GetType().InvokeMember("Serial", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("Serial", BindingFlags.GetProperty, null, _fpMain, null).ToString();
                    }

                    if (!String.IsNullOrEmpty(this.IPAddress))
                    {
                        parameters[0] = this.IPAddress;
                    _fpMain.GetType().InvokeMember("IP", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("IP", BindingFlags.GetProperty, null, _fpMain, null).ToString();
                    }

                    if (!String.IsNullOrEmpty(this.IPPort))
                    {
                        // IPPort must parse as a 16-bit integer. For example, '9100' becomes 9100,
                        // while text or a value above 32767 throws and ends the send in the outer
                        // catch.
                        parameters[0] = Convert.ToInt16(this.IPPort);
                    _fpMain.GetType().InvokeMember("IPPort", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("IPPort", BindingFlags.GetProperty, null, _fpMain, null).ToString();
                    }

                    if (!String.IsNullOrEmpty(this.UserLogin))
                    {
                        parameters[0] = UserLogin;
                    _fpMain.GetType().InvokeMember("Operator", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("Operator", BindingFlags.GetProperty, null, _fpMain, null).ToString();
                    }

                    if (!String.IsNullOrEmpty(this.UserPassword))
                    {
                        parameters[0] = UserPassword;
                    _fpMain.GetType().InvokeMember("Password", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("Password", BindingFlags.GetProperty, null, _fpMain, null).ToString();
                    }


                        // country is set to 1 on this instance, while the second instance below
                        // gets 0.
                        parameters[0] = 1;
                    _fpMain.GetType().InvokeMember("country", BindingFlags.SetProperty, null, _fpMain, parameters);
                    tmpString = _fpMain.GetType().InvokeMember("country", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                        parameters[0] = false;
                        _fpMain.GetType().InvokeMember("PortMonitor", BindingFlags.SetProperty, null, _fpMain, parameters);
                        tmpString = _fpMain.GetType().InvokeMember("PortMonitor", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                        parameters[0] = true;
                        _fpMain.GetType().InvokeMember("NoErrorsHandling", BindingFlags.SetProperty, null, _fpMain, parameters);
                        tmpString = _fpMain.GetType().InvokeMember("NoErrorsHandling", BindingFlags.GetProperty, null, _fpMain, null).ToString();


                parameters[0] = DMPath();
                _fpMain.GetType().InvokeMember("ParentAppPath", BindingFlags.SetProperty, null, _fpMain, parameters);
                tmpString = _fpMain.GetType().InvokeMember("ParentAppPath", BindingFlags.GetProperty, null, _fpMain, null).ToString();

                // FPResManager is pointed at the language dictionary file in the same working
                // directory.
                Type fpResManagerType = ComClasses.GetTypeFromProgID("DeviceManager.FPResManager");
                object fpResManager = Activator.CreateInstance(fpResManagerType);
                    parameters[0] = System.IO.Path.Combine(DMPath(), "Dictionary_DTT.lng");
                    fpResManager.GetType().InvokeMember("DictionaryFile", BindingFlags.SetProperty, null, fpResManager, parameters);

                // SaveSettings takes the config file path and a section name; here the section is
                // ServerName.
                parameters2[0] = System.IO.Path.Combine(DMPath(), "DeviceTestTool.config");
                parameters2[1] = ServerName;
                    _fpMain.GetType().InvokeMember("SaveSettings", BindingFlags.InvokeMethod, null, _fpMain, parameters2);
                // Dropping the cached instance forces FPMain() to create a new one the next time
                // it is needed, and GC.Collect runs a collection so the dropped reference can be
                // reclaimed.
                _fpMain = null;
                GC.Collect();
                
                // A second FPMain, late-bound through dynamic, gets the same settings and is the
                // object that programs the items below.
                dynamic fpMain1 = Activator.CreateInstance(ComClasses.GetTypeFromProgID("DeviceManager.FPMain"));
                fpMain1.Device = selectedDevice;
                fpMain1.BaudRate = BaudRate;
                fpMain1.Port = PortNumber;

                if (!String.IsNullOrEmpty(StringOption00))
                {
                    fpMain1.Serial = StringOption00;
                }

                if (!String.IsNullOrEmpty(this.IPAddress))
                {
                    fpMain1.IP = this.IPAddress;
                }

                if (!String.IsNullOrEmpty(this.IPPort))
                {
                    fpMain1.IPPort = Convert.ToInt16(this.IPPort);
                }

                if (!String.IsNullOrEmpty(this.UserLogin))
                {
                    fpMain1.Operator = UserLogin;
                }

                if (!String.IsNullOrEmpty(this.UserPassword))
                {
                    fpMain1.Password = UserPassword;
                }
                fpMain1.country = 0;
                
                fpMain1.PortMonitor = false;
                fpMain1.NoErrorsHandling = true;
                
                fpMain1.ParentAppPath = DMPath();



                dynamic fpResManag = Activator.CreateInstance(ComClasses.GetTypeFromProgID("DeviceManager.FPResManager"));
                fpResManag.DictionaryFile = System.IO.Path.Combine(DMPath(), "Dictionary_DTT.lng");


                // This save names the section with ToString(), the module type name, instead of
                // ServerName.
                fpMain1.SaveSettings(System.IO.Path.Combine(DMPath(), "DeviceTestTool.config"), ToString()); 
                    
                string goodsID = "Send";
                // Keeps only entries that parse as long, trimmed of spaces; e.g. ' 3, 5,,x,7,'
                // becomes '3,5,7'. The result is inserted directly into the GroupID IN clause.
                string groupList = String.Join(",", this.GoodsGroupsIDList.Trim(',').Split(',').Select(groupID => groupID.Trim()).Where(groupID => { long number; return long.TryParse(groupID, out number); }));
                string barCode1 = "";
                string description="";
                // With BoolOption0 on, the Description column becomes Description, a space and the
                // column named by GoodsIDField; e.g. with GoodsIDField set to Name, the select
                // reads Description + ' ' + Name AS Description.
                if (this.BoolOption0)
                {
                    description = " + ' ' + " + this.GoodsIDField.ToString();
                }
                string groupQuery = "";
                // Every case also excludes deleted goods. A Usability value without a case adds no
                // filter at all.
                switch (Usability)
                {
                    //for the newer Warehouse Pro V3.x versions there is a field Goods.IsVeryUsed with value 0 or -1
                    case Usability.NotUsedOnly:
                        {
                            groupQuery = " AND Goods.IsVeryUsed = 0 AND Goods.Deleted = 0";
                            break;
                        };
                    case Usability.UsedOnly:
                        {
                            groupQuery = " AND Goods.IsVeryUsed = -1 AND Goods.Deleted = 0";
                            break;
                        };
                    case Usability.All:
                        {
                            groupQuery = " AND Goods.IsVeryUsed IN (0,-1) AND Goods.Deleted = 0";
                            break;
                        };
                }


                string documentsQuery = "";
                // An empty SelectedDocuments adds no document filter. A plain number is read as an
                // acct of operations with opertype 1; e.g. '42' limits goods to those in
                // operations where opertype=1 and acct=42.
                if (!string.IsNullOrEmpty(this.SelectedDocuments))
                {
                    try
                    {
                        long id;

                        //Select articles from default ScalesModule Documents Tab
                        if (long.TryParse(this.SelectedDocuments, out id))
                        {
                            documentsQuery = " AND goods.id in (SELECT goodid from operations where opertype=1 and acct=" + id.ToString() + ") ";
                        }
                        else
                        {
                            //Select articles from WarehousePro document entry window -> Options -> Send selected articles to scales 
                            //more than one document numbers format 130 -2;133-10;
                            documentsQuery += " AND (";
                            // Each entry has the form "type-number". For example, "130-2;133-10"
                            // becomes " AND ( goods.id in (... opertype=130 and acct=2) OR
                            // goods.id in (... opertype=133 and acct=10) )". A closing ';' is
                            // skipped. A parse failure is logged and drops the documents filter.
                            string[] docIDs = this.SelectedDocuments.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                            for (int ind = 0; ind < docIDs.Length; ind++)
                            {
                                //now we have values like 130-2 that must be splitted into 130 and 2 and we have document id and document number
                                string[] typeDocNumIDs = docIDs[ind].Split('-');
                                long docType = long.Parse(typeDocNumIDs[0].Trim());
                                long docNumber = long.Parse(typeDocNumIDs[1].Trim());
                                documentsQuery = documentsQuery + " goods.id in (SELECT goodid from operations where opertype=" + docType.ToString() + " and acct=" + docNumber.ToString() + ") ";
                                if (ind != docIDs.Length - 1)
                                {
                                    documentsQuery += " OR ";
                                }
                            }
                            documentsQuery += ")";
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.RegisterMessage(this, ex.Message);
                        documentsQuery = "";
                    }
                }
                    // MIPrice names the price column, which is aliased as Price. Only goods with a
                    // non-blank Code and a Barcode1 containing 'w' are selected, within the listed
                    // groups and the usability and document filters.
                    string selectGoodsSQL = "SELECT ID, Code, Name2, " + this.MIPrice.ToString() + 
                        " AS Price, Barcode1, Description " + description + " AS Description FROM goods WHERE Code NOT IN ('',' ') AND Barcode1 LIKE '%w%' AND GroupID IN (" + groupList + ")" + groupQuery + documentsQuery;
                    DataTable goodsTable = GlobalData.WHPro.dbApp.ExecuteDataset(selectGoodsSQL).Tables[0];
                    // The old CSV is deleted here and rewritten only after every item has been
                    // sent, so a failure in the loop leaves no file behind.
                    string itemsPath = Path.Combine(DMPath(), this.ServerName+".csv");
                    if (File.Exists(itemsPath))
                    {
                        File.Delete(itemsPath);
                    }
                    string fileData = "";
                    foreach (DataRow row in goodsTable.Rows)
                    {
                        // Pumping messages on every row keeps the UI responsive; timer ticks
                        // arriving now are turned away by deviceBusy.
                        Application.DoEvents();
                        if (!String.IsNullOrEmpty((string)(row["Code"])))
                        {
                            // Both marker letters are stripped in either case; e.g. 'w2100123c'
                            // becomes '2100123'.
                            barCode1 = row["BarCode1"].ToString().Replace("w", "").Replace("c", "");
                            barCode1 = barCode1.Replace("W", "").Replace("C", "");
                            string goodsName = row["Name2"].ToString();
                            // Names are cut to 80 characters, ';' is then replaced by a space so a
                            // name cannot split the CSV line, and the letters are then mapped by
                            // ConvertToGeorgian.
                            if (goodsName.Length > 80)
                            {
                                goodsName = goodsName.Substring(0, 80);
                            }
                            goodsName = ConvertToGeorgian(goodsName.Replace(";", " "));
                            // Each CSV line reads code;name;0;price;barcode;description; and ends
                            // with CRLF. The price is rounded after multiplying by 100, e.g. 3.49
                            // gives 349.
                            fileData += String.Format("{0};{1};{2:f0};{3:f0};{4};{5};\r\n",
                                        (string)(row["Code"]),
                                        goodsName,
                                        0,
                                        (int)Math.Round(Convert.ToDouble(row["Price"]) * 100, 0),
                                        barCode1,
                                        row["Description"].ToString());

                            // The device call receives the price in hundredths, as the CSV does.
                            fpMain1.ScaleItemPrograming((string)(row["Code"]),
                                                                goodsName,
                                                                0,
                                                                (int)Math.Round(Convert.ToDouble(row["Price"]) * 100, 0),
                                                                barCode1,
                                                                row["Description"].ToString());
                        }
                    }
                    // After all items, one last record is sent whose code, name, barcode and
                    // description are all the string 'Send', with quantity and price 0.
                    fpMain1.ScaleItemPrograming(goodsID, goodsID, 0, 0, goodsID, goodsID);
                    File.WriteAllText(itemsPath, fileData);
                    
                    this.ServerActiveState = ServerActiveState.Started;



            }
            catch (Exception err)
            {
                Logger.RegisterMessage(this, err);
            }
            // The state returns to Started whether or not the send failed.
            this.ServerActiveState = ServerActiveState.Started;
        }
        /// <summary>
        /// Конвертира текста във win-1251 кодировка
        /// </summary>
        /// <param name="sourceStr">входен текст</param>
        /// <returns></returns>
        private static string UTF8ToWin1251(string sourceStr)
        {
            // Converts through bytes: characters that code page 1251 cannot represent are replaced
            // by the encoding's fallback, and all others come back unchanged. The result is still
            // a .NET string, not raw 1251 bytes.
            Encoding utf8 = Encoding.UTF8;
            Encoding win1251 = Encoding.GetEncoding(1251);

            byte[] utf8Bytes = utf8.GetBytes(sourceStr);
            byte[] win1251Bytes = Encoding.Convert(utf8, win1251, utf8Bytes);

            return win1251.GetString(win1251Bytes);
        }
        /// <summary>
        /// Заменя буквите от Cyrillic Code Page-1251 в аналогиите им от Telbebex Scales Font
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        private string ConvertToGeorgian(string text)
        {
            
            // Each listed Georgian letter is swapped for one Cyrillic letter, and every other
            // character is copied unchanged; e.g. 'ბარი' becomes 'БАРИ'. Every target is a capital
            // letter except the one for ჯ, which maps to lowercase ё.
            string newString = "";
            for (int i = 0; i < text.Length; i++)
            {
                char ch = text[i];
                switch (ch)
                {
                    case 'ა'://192
                        {
                            ch = 'А';
                            break;
                        }
                    case 'ბ'://193
                        {
                            ch = 'Б';
                            break;
                        }
                    case 'ვ'://194
                        {
                            ch = 'В';
                            break;
                        }
                    case 'გ'://195
                        {
                            ch = 'Г';
                            break;
                        }
                    case 'დ'://196
                        {
                            ch = 'Д';
                            break;
                        }
                    case 'ე'://197
                        {
                            ch = 'Е';
                            break;
                        }
                    case 'ძ'://168
                        {
                            ch = 'Ё';
                            break;
                        }
                    case 'ჯ'://184
                        {
                            ch = 'ё';
                            break;
                        }
                    case 'ჟ'://198
                        {
                            ch = 'Ж';
                            break;
                        }
                    case 'ზ'://199
                        {
                            ch = 'З';
                            break;
                        }
                    case 'ი'://200
                        {
                            ch = 'И';
                            break;
                        }
                    case 'კ'://202
                        {
                            ch = 'К';
                            break;
                        }
                    case 'ლ'://203
                        {
                            ch = 'Л';
                            break;
                        }
                    case 'მ'://204
                        {
                            ch = 'М';
                            break;
                        }
                    case 'ნ'://205
                        {
                            ch = 'Н';
                            break;
                        }
                    case 'ო'://206
                        {
                            ch = 'О';
                            break;
                        }
                    case 'პ'://207
                        {
                            ch = 'П';
                            break;
                        }
                    case 'ფ'://214
                        {
                            ch = 'Ъ';
                            break;
                        }
                    case 'ქ'://220
                        {
                            ch = 'Ь';
                            break;
                        }
                    case 'რ'://208
                        {
                            ch = 'Р';
                            break;
                        }
                    case 'ს'://209
                        {
                            ch = 'С';
                            break;
                        }
                    case 'ტ'://210
                        {
                            ch = 'Т';
                            break;
                        }
                    case 'უ'://211
                        {
                            ch = 'У';
                            break;
                        }
                    case 'თ'://212
                        {
                            ch = 'Ф';
                            break;
                        }
                    case 'ხ'://213
                        {
                            ch = 'Х';
                            break;
                        }
                    case 'ყ'://222   
                        {
                            ch = 'Ы';
                            break;
                        }
                    case 'წ'://221
                        {
                            ch = 'Э';
                            break;
                        }
                    case 'ჭ'://254
                        {
                            ch = 'Ю';
                            break;
                        }
                    case 'ც'://216
                        {
                            ch = 'Ц';
                            break;
                        }
                    case 'ჩ'://217
                        {
                            ch = 'Ч';
                            break;
                        }
                    case 'შ'://219
                        {
                            ch = 'Ш';
                            break;
                        }
                    case 'ჰ'://255
                        {
                            ch = 'Я';
                            break;
                        }
                    case 'ღ'://218 
                        {
                            ch = 'Щ';
                            break;
                        }
                }
                newString = newString + ch;
            }
            return newString;
        }

        private void FileItemPrograming(string code, string name, int qtty, double price, string barcode, string description)
        {
            // File.CreateText overwrites items.csv, so each call leaves exactly one item line.
            // Quantity is printed with three decimals and price with two, in the current culture;
            // e.g. 0 and 3.5 give 0.000 and 3.50.
            using (TextWriter sw = File.CreateText(Path.Combine(DMPath(), "items.csv")))
            {
                sw.WriteLine(String.Format("{0};{1};{2:f3};{3:f2};{4};{5};",
                    code,
                    name,
                    qtty,
                    price,
                    barcode,
                    description
                    ));
                sw.Flush();
                sw.Close();
            }
        }

        private void ScaleItemPrograming()
        {
            // Runs ScaleUploader.exe from the working directory, hidden, with ServerName as its
            // only argument. It waits by polling every 100 ms while pumping messages, and the
            // Receiving state set here is not reset by this method.
            ServerActiveState = ServerActiveState.Receiving;
            string filePath = Path.Combine(DMPath(), "ScaleUploader.exe");
            Process progInv = new Process();
            progInv.StartInfo.FileName = filePath;
            progInv.StartInfo.Arguments = this.ServerName;
            progInv.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            progInv.StartInfo.CreateNoWindow = true;
            progInv.Start();
            while (!progInv.HasExited)
            {
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }

        void RegisterDeviceManager()
        {
            try
            {
                // Registers DeviceManager.dll silently with regsvr32 from both the 32-bit and the
                // 64-bit Program Files locations. Each location is tried only if the file exists
                // there, and each run is awaited before the next.
                string regsvr32path = @"c:\windows\System32\regsvr32.exe";

                string wHProPath = @"C:\Program Files (x86)\Telbebex\Warehouse Pro Light\DeviceManager.dll";

                if (File.Exists(wHProPath))
                {
                
                    Process RegisterDLLProcess = new Process();
                    RegisterDLLProcess.StartInfo.FileName = regsvr32path;
                    // The DLL path is quoted because it contains spaces.
                    RegisterDLLProcess.StartInfo.Arguments = "/s " + "\""+wHProPath+"\"";
                    RegisterDLLProcess.StartInfo.ErrorDialog = true;
                    RegisterDLLProcess.StartInfo.LoadUserProfile = true;
                    // ErrorDialog takes effect only when UseShellExecute is true.
                    RegisterDLLProcess.StartInfo.UseShellExecute = true;
                    RegisterDLLProcess.Start();
                    while (!RegisterDLLProcess.HasExited)
                    {
                        Application.DoEvents();
                        Thread.Sleep(100);
                    }
                }

                wHProPath = @"C:\Program Files\Telbebex\Warehouse Pro Light\DeviceManager.dll";

                if (File.Exists(wHProPath))
                {

                    Process RegisterDLLProcess = new Process();
                    RegisterDLLProcess.StartInfo.FileName = regsvr32path;
                    RegisterDLLProcess.StartInfo.Arguments = "/s " + "\"" + wHProPath + "\"";
                    RegisterDLLProcess.StartInfo.ErrorDialog = true;
                    RegisterDLLProcess.StartInfo.LoadUserProfile = true;
                    RegisterDLLProcess.StartInfo.UseShellExecute = true;
                    RegisterDLLProcess.Start();
                    while (!RegisterDLLProcess.HasExited)
                    {
                        Application.DoEvents();
                        Thread.Sleep(100);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this,"RegisterDeviceManager: " + ex.Message);
            }
        }

        void GetDataFromERP()
        {

        }

        /// <summary>
        /// Returns a new DeviceManager.FPMain COM object, registering the driver DLL when the type
        /// cannot be found or created.
        /// </summary>
        private object FPMain()
        {
            object tmpFpMain = new object();
            try
            {
                string deviceManagerFPMainAppID = "DeviceManager.FPMain";
                Type fpMainType = ComClasses.GetTypeFromProgID(deviceManagerFPMainAppID);
                // When the ProgID lookup yields null, the DLL is registered, the method waits
                // three seconds and then looks the type up again.
                if (fpMainType == null)
                {
                    RegisterDeviceManager();
                    Thread.Sleep(3000);
                    Logger.RegisterMessage(this, deviceManagerFPMainAppID + " Registered");
                    fpMainType = ComClasses.GetTypeFromProgID(deviceManagerFPMainAppID);
                }
                tmpFpMain = Activator.CreateInstance(fpMainType);
            }
            catch (Exception ex)
            {
                // If creation throws, including when the type is still null, registration is tried
                // once more and creation is repeated outside any try. A second failure therefore
                // propagates to the caller's catch.
                RegisterDeviceManager();
                Thread.Sleep(3000);
                Logger.RegisterMessage(this, "DeviceManager.FPMain registration failed. " + ex.Message);
                tmpFpMain = Activator.CreateInstance(ComClasses.GetTypeFromProgID("DeviceManager.FPMain"));
            }
            return tmpFpMain;
        }
    }
}
