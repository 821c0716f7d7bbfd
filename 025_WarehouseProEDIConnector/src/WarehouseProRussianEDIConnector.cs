/*
 * Sets up and runs a device-server module that validates its settings against the warehouse
 * database and then opens a document-exchange session for the chosen provider. The constructor
 * switches on base-class settings, registers Russian labels for them and fills three pick lists
 * from fixed entries and the Users and VatGroups tables. StartWorking creates three timers, then
 * Prepare checks the selected user, provider, VAT group and exchange folder and copies them into
 * the shared Common and X509 state. The chosen provider then shows a modal MainForm. Once that
 * dialog closes, or a check fails, StopWorking stops and drops the timers; ThreadTimer also calls
 * it once both data timers have marked themselves finished through their Tag.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Security.Principal;
using System.Windows.Forms;
using Telbebex.Nomenclatures;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;
using WarehouseProEDIConnector.Client;
using WarehouseProEDIConnector.Forms;
using WarehouseProEDIConnector.Helpers;
using WarehouseProRussianEDIConnector.Client;
using Properties = WarehouseProRussianEDIConnector.Properties;
using PropertyAttributes = TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes;
using MainForm = WarehouseProEDIConnector.Forms.MainForm;

namespace WarehouseProEDIConnector
{
    public class WarehouseProRussianEDIConnector : DeviceServer
    {
        public WarehouseProRussianEDIConnector()
        {
            ServerTypeID = 361;
            _AutoStart = true;
            _Clients = true;
            _Enabled = true;
            _Interface = true;
            _ServerId = true;
            _ServerName = true;
            _ServerType = true;
            _Started = true;
            // _StartTypeSendData is the only flag in this block left false; every other flag
            // listed here is switched on.
            _StartTypeSendData = false;
            _TimeToSendData = true;
            _SendDataInterval = true;
            _GlobalExchangeFolder = true;
            _FTPServerAddress = true;
            _FTPServerPort = true;
            _HTTPAddress = true;
            _HTTPPort = true;
            _UserLogin = true;
            _UserPassword = true;
            _MailTo = true;
            _MailFrom = true;
            _GoodsGroup = true;
            _OnlyTimeToSendData = true;

            LicenseRequired = true;
            ExtendedLicenseRequired = false;
            MultiDevice = false;

            _ServerObject = true;

            _OptionList1 = true;
            _OptionList2 = true;
            _OptionList3 = true;
            _BoolOption0 = true;
            _DocumentType = true;
            _StringOption2 = true;

            // The shared warehouse data is initialized before Translate and FillComboBoxes,
            // because FillComboBoxes queries GlobalData.WHPro.dbApp directly.
            GlobalData.WHProInit(true);
            // Translate also sets DocumentTypes and both start types, so those defaults are in
            // place as soon as the object exists.
            Translate();
            FillComboBoxes();

            // A failure to read the assembly name is swallowed, and AssemblyVersion keeps whatever
            // value it already had.
            try
            {
                AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
            }
            catch
            {
            }

            // StringOption1 is made visible and editable. Its Order of 2000 falls between
            // OptionList1 (1000) and OptionList3 (2001), which Translate registers as read-only.
            var atributi = new PropertyAttributes("StringOption1");
            atributi.Order = 2000;
            atributi.IsBrowsable = true;
            atributi.IsReadOnly = false;
            AttributesList.Add(atributi);
        }

    /// <summary>
    /// Server type name
    /// </summary>
        public const string SERVER_TYPE_NAME = "WarehousePro Russian EDI Connector";
        public string XmlDatabaseFolder;
        /// <summary>
        /// These are Windows Forms timers, so their Tick handlers run on the UI thread. Each data
        /// timer's Tag holds a bool that turns true once that timer has nothing left to do.
        /// </summary>
        private Timer SendDataTimer;
        private Timer GetDataTimer;
        /// <summary>
        /// ThreadTimer polls the two data timers once a second and ends the session when both Tags
        /// are true.
        /// </summary>
        private Timer ThreadTimer;
        /// <summary>
        /// Shared by both tick handlers so that only one of them works at a time. It is set before
        /// the work and cleared after it, and StopWorking also clears it so a failed run does not
        /// leave it set.
        /// </summary>
        private bool deviceBusy;
        private bool zipIsWorking;

        public override void Initialize()
        {
            base.Initialize();
        }

        private static bool IsAdministrator()
        {
            var wi = WindowsIdentity.GetCurrent();
            var wp = new WindowsPrincipal(wi);
            return wp.IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Registers the labels and layout for the settings this server uses, keyed by ToString()
        /// in the global translation manager, and sets the document types and start types. Every
        /// label is the same Russian text in all five language tables, so the settings read the
        /// same whatever language is active.
        /// </summary>
        private void Translate()
        {
            base.Initialize();

            // Each key is first removed from every language table, so only the entries added
            // further down remain for these keys.
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("StringOption1");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("StringOption1");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("StringOption1");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("StringOption1");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("StringOption1");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("Object");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("Object");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("Object");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("Object");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("Object");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("OptionList1");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("OptionList1");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("OptionList1");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("OptionList1");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("OptionList1");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("OptionList2");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("OptionList2");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("OptionList2");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("OptionList2");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("OptionList2");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("OptionList3");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("OptionList3");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("OptionList3");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("OptionList3");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("OptionList3");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("GoodsGroup");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("GoodsGroup");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("GoodsGroup");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("GoodsGroup");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("GoodsGroup");

            GlobalData.GlobalTranslateManager[ToString()].bg.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].en.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove("BoolOption0");
            GlobalData.GlobalTranslateManager[ToString()].de.Remove("BoolOption0");


            // Labels, in order: StringOption1 gets a Latin-script ID label, Object the default
            // object, OptionList1 the exchange provider, OptionList2 the current user, GoodsGroup
            // the group for new goods, OptionList3 the VAT of new goods, and BoolOption0 whether
            // names of existing goods are updated.
            GlobalData.GlobalTranslateManager[ToString()].bg.Add("StringOption1", "Taxcom ID");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("StringOption1", "Taxcom ID");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("StringOption1", "Taxcom ID");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("StringOption1", "Taxcom ID");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("StringOption1", "Taxcom ID");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("Object", "Объект по умолчанию");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("Object", "Объект по умолчанию");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("Object", "Объект по умолчанию");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("Object", "Объект по умолчанию");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("Object", "Объект по умолчанию");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("OptionList1", "Провайдер ЭДО");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("OptionList1", "Провайдер ЭДО");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("OptionList1", "Провайдер ЭДО");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("OptionList1", "Провайдер ЭДО");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("OptionList1", "Провайдер ЭДО");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("OptionList2", "Текущий пользователь");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("OptionList2", "Текущий пользователь");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("OptionList2", "Текущий пользователь");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("OptionList2", "Текущий пользователь");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("OptionList2", "Текущий пользователь");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("GoodsGroup", "Группа для нового товара");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("GoodsGroup", "Группа для нового товара");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("GoodsGroup", "Группа для нового товара");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("GoodsGroup", "Группа для нового товара");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("GoodsGroup", "Группа для нового товара");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("OptionList3", "НДС нового товара");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("OptionList3", "НДС нового товара");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("OptionList3", "НДС нового товара");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("OptionList3", "НДС нового товара");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("OptionList3", "НДС нового товара");

            GlobalData.GlobalTranslateManager[ToString()].bg.Add("BoolOption0", "Обновлять наименование в существующих товарах");
            GlobalData.GlobalTranslateManager[ToString()].ru.Add("BoolOption0", "Обновлять наименование в существующих товарах");
            GlobalData.GlobalTranslateManager[ToString()].en.Add("BoolOption0", "Обновлять наименование в существующих товарах");
            GlobalData.GlobalTranslateManager[ToString()].ro.Add("BoolOption0", "Обновлять наименование в существующих товарах");
            GlobalData.GlobalTranslateManager[ToString()].de.Add("BoolOption0", "Обновлять наименование в существующих товарах");

            // Only these three operation types are offered for DocumentType. Prepare copies the
            // chosen value into Common.SelectedOperType.
            DocumentTypes = new List<MIOperation>
            {
                MIOperation.CustomerOrder,
                MIOperation.CreditNote,
                MIOperation.CompoundDoc,
            };
            // OptionList1 is marked read-only, so its value comes from ListViewOption1. Its text
            // must stay equal to one of the two item texts there for Prepare to recognise the
            // provider.
            var atributi = new PropertyAttributes("OptionList1");
            atributi.Order = 1000;
            atributi.IsBrowsable = true;
            atributi.IsReadOnly = true;
            AttributesList.Add(atributi);

            // OptionList3 is marked read-only the same way and is filled from the VatGroups names
            // in ListViewOption3.
            var atributi1 = new PropertyAttributes("OptionList3");
            atributi1.Order = 2001;
            atributi1.IsBrowsable = true;
            atributi1.IsReadOnly = true;
            AttributesList.Add(atributi1);

            // Both start types default to AutoStart, which makes InitializeSendTimer and
            // InitializeGetTimer use the configured minute intervals.
            StartTypeSendData = StartTypes.AutoStart;
            StartTypeGetData = StartTypes.AutoStart;
        }

        /// <summary>
        /// Builds the three pick lists offered for OptionList1 to OptionList3 and stores them on
        /// GlobalData. Items are added as key, text and image index 0, where the key is the row ID.
        /// Prepare later compares the settings against the texts, not the keys.
        /// </summary>
        private void FillComboBoxes()
        {
            // The provider list is fixed. Its two texts are the exact strings Prepare compares
            // OptionList1 with, so renaming an item here needs the same change in Prepare.
            GlobalData.ListViewOption1 = new ListView
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = View.List,
                Items = { { @"1", @"Импорт из XML", 0 }, { @"2", @"Платформа ЭДО", 0 } }
            };
            var list1 = new ListView
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = View.List
            };
            // Users with ID 1 or below are left out. Names are trimmed, and Prepare trims
            // OptionList2 again before passing it to QuickFind.
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Name FROM Users WHERE ID > 1")
                                               .Tables[0].Rows)
            {
                list1.Items.Add(row["ID"].ToString(), row["Name"].ToString().Trim(), 0);
            }
            GlobalData.ListViewOption2 = list1;
            var list = new ListView
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = View.List
            };
            // VAT group names are kept as stored, without trimming, to match the exact Name
            // comparison Prepare makes against VatGroups.
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Name FROM VatGroups")
                                              .Tables[0].Rows)
            {
                list.Items.Add(row["ID"].ToString(), row["Name"].ToString(), 0);
            }
            GlobalData.ListViewOption3 = list;
        }

        //Start working(If parent classs run)
        public override void StartWorking()
        {
            // The base start runs first. Started is then set to true, because StopWorking only
            // tears the timers down while Started is true.
            base.StartWorking();
            Started = true;
            // ThreadTimerTick reads the Tags of both data timers, so both are created before
            // ThreadTimer is started.
            InitializeSendTimer();
            InitializeGetTimer();
            // ThreadTimer works as a one-shot: ThreadTimerTick stops it on every tick and restarts
            // it only while work remains.
            ThreadTimer = new Timer { Interval = 1000 };
            ThreadTimer.Tick += ThreadTimerTick;
            ThreadTimer.Start();
            // Connecting stays shown until Prepare fails with Warning or a provider path ends with
            // HidePanel.
            ServerActiveState = ServerActiveState.Connecting;

            // Repeats the GlobalData.WHProInit(true) call the constructor made, before Prepare
            // reads users and VAT groups through GlobalData.WHPro.
            InitializeConnection();

            // Every failure path in Prepare has already called StopWorking and set a Warning
            // state, so returning here needs no more cleanup.
            if (!Prepare())
            {
                return;
            }

            // Prepare sets SelectedEDI from the text of OptionList1. The Unknown case does nothing
            // because Prepare returns false whenever SelectedEDI is Unknown.
            switch (Common.SelectedEDI)
            {
                case Common.EEDIName.ExternalXML:
                    ProcessExternalXMLImport();
                    break;

                case Common.EEDIName.PlatformaOFD:
                    ProcessPlatformaOFD();
                    break;

                case Common.EEDIName.Unknown:
                    break;
            }

            // Both provider paths end by calling StopWorking themselves. Started is therefore
            // already false here, and this call only reaches its final GC.Collect.
            StopWorking();
            GC.Collect();
        }

        /// <summary>
        /// Runs the XML import: MainForm receives an XMLClient by ref, and ShowDialog blocks until
        /// the user closes it. The server then stops and its panel is hidden.
        /// </summary>
        private void ProcessExternalXMLImport()
        {
            var client = new XMLClient();
            var mainForm = new MainForm(ref client);
            mainForm.ShowDialog();
            StopWorking();
            ServerActiveState = ServerActiveState.HidePanel;
        }

        /// <summary>
        /// Stops and drops all three timers and resets the busy flag, but only while Started is
        /// true. Later calls skip all of that and only run GC.Collect. Any exception raised during
        /// teardown is logged instead of being thrown to the caller.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (Started)
                {
                    // Started is cleared before base.StopWorking and the timer teardown, so a
                    // nested call made during them skips the teardown.
                    Started = false;
                    deviceBusy = false;
                    base.StopWorking();

                    ThreadTimer.Stop();
                    SendDataTimer.Stop();
                    GetDataTimer.Stop();

                    // With the timers set to null, a later start has to build them again.
                    // StartWorking does this through InitializeSendTimer, InitializeGetTimer and a
                    // new ThreadTimer.
                    ThreadTimer = null;
                    SendDataTimer = null;
                    GetDataTimer = null;

                    Started = false;
                    Logger.RegisterMessage(this, "Stopped");
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }
            GC.Collect();
        }

        //This method is called just after the device server object has been created and the base properties has been put
        public override void Init()
        {
            base.Init();
        }

        private void InitializeConnection()
        {
            GlobalData.WHProInit(true);
        }

        /// <summary>
        /// Builds the send timer from StartTypeSendData. AutoStart uses SendDataInterval minutes,
        /// so 5 gives 5 × 60000 = 300000 ms. OnSet fires after 1000 ms, and any other type uses
        /// 60000 ms. Disabled never starts the timer and sets Tag to true at once, so ThreadTimer
        /// counts it as finished.
        /// </summary>
        private void InitializeSendTimer()
        {
            // Tag starts false, meaning the timer still has work to do. A tick handler sets it
            // true when its last run is done.
            SendDataTimer = new Timer
            {
                Interval = (StartTypeSendData == StartTypes.AutoStart ? SendDataInterval * 60000 : 60000),
                Tag = false
            };

            if (StartTypeSendData == StartTypes.OnSet)
            {
                SendDataTimer.Interval = 1000;
            }

            SendDataTimer.Tick += SendDataTimerTick;
            if (StartTypeSendData != StartTypes.Disabled)
            {
                SendDataTimer.Start();
            }
            else
            {
                SendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Uses the same scheme as InitializeSendTimer, driven by StartTypeGetData and
        /// GetDataInterval. With a GetDataInterval of 10 under AutoStart, the first tick comes
        /// after 600000 ms. The Time and DateTime types check the clock every 60000 ms.
        /// </summary>
        private void InitializeGetTimer()
        {
            GetDataTimer = new Timer
            {
                Interval = (StartTypeGetData == StartTypes.AutoStart ? GetDataInterval * 60000 : 60000),
                Tag = false
            };
            if (StartTypeGetData == StartTypes.OnSet)
            {
                GetDataTimer.Interval = 1000;
            }

            GetDataTimer.Tick += GetDataTimerTick;
            if (StartTypeGetData != StartTypes.Disabled)
            {
                GetDataTimer.Start();
            }
            else
            {
                GetDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Returns at once if a run is already in progress. Otherwise it marks the device busy and
        /// stops its timer so the same work cannot tick again mid-run. In OnSet mode it sends once
        /// and then marks the timer finished through Tag. An exception is logged and stops the
        /// whole server, which also clears deviceBusy.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                if (deviceBusy)
                {
                    return;
                }

                deviceBusy = true;
                SendDataTimer.Stop();
                if (StartTypeSendData == StartTypes.OnSet)
                {
                    SendDataToSBIS();
                    SendDataTimer.Tag = true;
                }
                deviceBusy = false;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
        }

        /// <summary>
        /// Uses the same busy flag and stop-first rule as SendDataTimerTick, then branches on
        /// StartTypeGetData. OnSet runs once and marks the timer finished, and AutoStart runs and
        /// restarts for the next interval. Time and DateTime only run when the current clock text
        /// equals TimeToGetData.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            try
            {
                if (deviceBusy)
                {
                    return;
                }

                deviceBusy = true;
                GetDataTimer.Stop();
                switch (StartTypeGetData)
                {
                    case StartTypes.OnSet:
                        GetDataFromERP();
                        GetDataTimer.Tag = true;
                        break;
                    case StartTypes.AutoStart:
                        GetDataFromERP();
                        GetDataTimer.Start();
                        break;
                    case StartTypes.Time:
                        // Only hours and minutes are compared. With TimeToGetData at 14:30, the
                        // run happens on a tick whose clock reads 14:30 on any day, and the timer
                        // restarts to keep checking.
                        if (DateTime.Now.ToString("HH:mm") ==
                            TimeToGetData.ToString("HH:mm"))
                        {
                            GetDataFromERP();
                        }
                        GetDataTimer.Start();
                        break;
                    case StartTypes.DateTime:
                        // Day, month, year, hours and minutes must all match, so a TimeToGetData
                        // of 14:30 on a given date matches only ticks within that one minute.
                        // After the run, Tag marks the timer finished.
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") ==
                            TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                        {
                            GetDataFromERP();
                            GetDataTimer.Tag = true;
                        }
                        break;
                }
                deviceBusy = false;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }
        }

        /// <summary>
        /// Stops itself before checking. If both data timers have set Tag to true, it ends the
        /// session; otherwise it restarts and checks again a second later.
        /// </summary>
        private void ThreadTimerTick(object sender, EventArgs e)
        {
            ThreadTimer.Stop();
            // Both Tags can be cast to bool because the two timer initializers always set Tag to a
            // bool.
            if ((bool)SendDataTimer.Tag && (bool)GetDataTimer.Tag)
            {
                StopWorking();
            }
            else
            {
                ThreadTimer.Start();
            }
        }

        private void WaitForZip()
        {
            for (var i = 0; i < 1000; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
                if (!zipIsWorking)
                {
                    return;
                }
            }
            Logger.RegisterMessage(this,
                new TimeoutException("Creating ZIP timeout!"));
        }

        /// <summary>
        /// Validates the settings and copies them into Common and X509 for the provider code,
        /// returning true only if every check passes. Each failing check does four things in order:
        /// it sets a Russian ServerMessage, calls Application.DoEvents so pending UI messages are
        /// processed, stops the server and sets Warning.
        /// </summary>
        private bool Prepare()
        {
            ((Nomenclature)GlobalData.WHPro.users).QuickFind(OptionList2.Trim().TrimEnd(';').Trim());
            // QuickFind receives OptionList2 with surrounding spaces and trailing semicolons
            // removed, so " Admin; " becomes "Admin". A user ID of 0 afterwards is treated as no
            // user selected.
            if (GlobalData.WHPro.users.User.ID == 0)
            {
                ServerMessage = @"Не выбран пользователь";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }

            // Trailing semicolons are removed before the text is compared with the two item texts
            // from FillComboBoxes.
            if (OptionList1.TrimEnd(';').Length == 0)
            {
                ServerMessage = @"Не выбран провайдер ЭДО";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }
            if (OptionList1.TrimEnd(';') == @"Платформа ЭДО")
            {
                Common.SelectedEDI = Common.EEDIName.PlatformaOFD;
            }
            if (OptionList1.TrimEnd(';') == @"Импорт из XML")
            {
                Common.SelectedEDI = Common.EEDIName.ExternalXML;
            }
            // SelectedEDI is assigned only by the two exact text matches above.
            if (Common.EEDIName.Unknown == Common.SelectedEDI)
            {
                ServerMessage = @"Не выбран провайдер ЭДО";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }

            if (OptionList3.TrimEnd(';').Length == 0)
            {
                ServerMessage = @"Не выбрана налоговая группа для нового товара";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }
            // The VAT group is looked up by exact name, and the table is copied out of the
            // dataset. The first row gives Common.VatPercent as a double and Common.VatIndex as an
            // int, so a VATValue of 20 gives a VatPercent of 20.0.
            var dataTable =
                GlobalData.WHPro.dbApp.ExecuteDataset
                                 (@"SELECT ID, VATValue FROM VatGroups WHERE NAME = ?", OptionList3.TrimEnd(';')).
                           Tables[0].Copy();
            if (dataTable.Rows.Count > 0)
            {
                Common.VatPercent = double.Parse(dataTable.Rows[0]["VATValue"].ToString());
                Common.VatIndex = int.Parse(dataTable.Rows[0]["ID"].ToString());
            }
            else
            {
                ServerMessage = @"Не выбрана налоговая группа для нового товара";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }

            // The exchange folder must already exist. Only the IN folder is created further down.
            if (!Directory.Exists(GlobalExchangeFolder))
            {
                ServerMessage = @"Путь к папке обмена указан неправильно или не существует!";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return false;
            }
            // ExchangeFolder is assigned before ExchangeFolderIN is read.
            // Directory.CreateDirectory makes any missing parents and leaves an existing folder as
            // it is.
            Common.ExchangeFolder = GlobalExchangeFolder;
            Directory.CreateDirectory(Common.ExchangeFolderIN);
            // An object name that matches no row leaves Common.SelectedObjectID as it was;
            // otherwise the returned ID is parsed as a long.
            if (ServerObject.Length > 0)
            {
                var obj = GlobalData.WHPro.dbApp.ExecuteScalar(@"SELECT ID FROM objects WHERE Name = ?", ServerObject);
                if (obj != null) Common.SelectedObjectID = long.Parse(obj.ToString());
            }
            // The goods group is found with LIKE and TOP 1, so wildcard characters in the name can
            // match and the first row wins. If nothing matches, the null result fails the int cast
            // inside the try, and Common.SelectedGroupID stays unchanged.
            if (GoodsGroup.Length > 0)
                try
                {
                    Common.SelectedGroupID = (int)GlobalData.WHPro.dbApp.ExecuteScalar
                                                                      ("SELECT TOP 1 [ID] FROM [GoodsGroups] WHERE [Name] LIKE ?", GoodsGroup);
                }
                catch
                {
                    // ignored
                }
            // The remaining settings are copied as they are: DocumentType, BoolOption0,
            // HTTPAddress and StringOption2 go into Common, and UserLogin becomes the thumbprint
            // on X509. ExtendedLog is always switched on.
            Common.SelectedOperType = DocumentType;
            Common.UpdateExisitingItemNames = BoolOption0;
            Common.ExtendedLog = true;
            Common.PlatformaAddress = HTTPAddress;
            Common.CRPTAddress = StringOption2;
            X509.ThumbPrint = UserLogin;

            return true;
        }

        private bool ExtractPreRequisites()
        {
            try
            {
                if (!File.Exists(Path.Combine(Application.StartupPath, "Interop.TISystemsTTCCryptoAXLib.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Interop.TISystemsTTCCryptoAXLib.dll"), Properties.Resources.Interop_TISystemsTTCCryptoAXLib);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Ionic.Zip.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Ionic.Zip.dll"), Properties.Resources.Ionic_Zip);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Newtonsoft.Json.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Newtonsoft.Json.dll"), Properties.Resources.Newtonsoft_Json);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "NLog.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "NLog.dll"), Properties.Resources.NLog);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.Api.ClientShared.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.Api.ClientShared.dll"), Properties.Resources.Taxcom_Api_ClientShared);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.Client.Api.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.Client.Api.dll"), Properties.Resources.Taxcom_Client_Api);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.Common.Utils.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.Common.Utils.dll"), Properties.Resources.Taxcom_Common_Utils);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.MegaLog.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.MegaLog.BE.dll"), Properties.Resources.Taxcom_MegaLog_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.Shared.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.Shared.dll"), Properties.Resources.Taxcom_Shared);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.TTC.Container.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.TTC.Container.dll"), Properties.Resources.Taxcom_TTC_Container);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.TTC.CRM.Billing.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.TTC.CRM.Billing.dll"), Properties.Resources.Taxcom_TTC_CRM_Billing);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.TTC.Reglament.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.TTC.Reglament.BE.dll"), Properties.Resources.Taxcom_TTC_Reglament_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.TTC.Reglament.Crypto.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.TTC.Reglament.Crypto.dll"), Properties.Resources.Taxcom_TTC_Reglament_Crypto);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.Zip.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "Taxcom.Zip.dll"), Properties.Resources.Taxcom_Zip);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.Common.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.Common.BE.dll"), Properties.Resources.TISystems_TTC_Common_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.Common.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.Common.dll"), Properties.Resources.TISystems_TTC_Common);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.CRM.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.CRM.BE.dll"), Properties.Resources.TISystems_TTC_CRM_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.DocFlow.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.DocFlow.BE.dll"), Properties.Resources.TISystems_TTC_DocFlow_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.TrackingChanges.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.TrackingChanges.BE.dll"), Properties.Resources.TISystems_TTC_TrackingChanges_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "TISystems.TTC.Verification.BE.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "TISystems.TTC.Verification.BE.dll"), Properties.Resources.TISystems_TTC_Verification_BE);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "xmldiffpatch.dll")))
                {
                    File.WriteAllBytes(Path.Combine(Application.StartupPath, "xmldiffpatch.dll"), Properties.Resources.xmldiffpatch);
                }
                if (!File.Exists(Path.Combine(Application.StartupPath, "Taxcom.SDK.Log.config")))
                {
                    var strWriter = new StreamWriter(Path.Combine(Application.StartupPath, "Taxcom.SDK.Log.config"));
                    strWriter.Write(Properties.Resources.Taxcom_SDK_Log);
                    strWriter.Close();
                }
                return true;
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                return false;
            }
        }

        private void MakeSBISAutorization()
        {
            string path = null;
            if (!Directory.Exists(GlobalExchangeFolder))
            {
                ServerMessage = @"Путь к сертификату указан неправильно или не существует!";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return;
            }
            foreach (var filePath in Directory.GetFiles(GlobalExchangeFolder))
            {
                if (Path.GetExtension(filePath).ToLower().Equals(".crt"))
                {
                    path = filePath;
                    break;
                }
                if (Path.GetExtension(filePath).ToLower().Equals(".cer"))
                {
                    path = filePath;
                    break;
                }
            }
            if (path == null)
            {
                ServerMessage = @"Сертификат не найден в папке!";
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return;
            }
            var sbisClient = new SBISClient();
            var res = sbisClient.LogIn();
            if (res != ResultCode.OK)
            {
                ServerMessage = sbisClient.LastError;
                Logger.RegisterMessage(this, JsonHelper.ToString(sbisClient.LastError));
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return;
            }
            sbisClient.GetListAllEmployee();
            sbisClient.CreateNewDocument();
            var documentId = sbisClient.GetDocumentIDFromResponse(sbisClient.GetAllDocumentsByDirectionList());
            sbisClient.PrepareAction(documentId);
            sbisClient.ExecuteAction(documentId);
            sbisClient.LogOut();
        }

        /// <summary>
        /// Logs in with PlatformaClient. Any result other than LoginState.Success shows the
        /// client's LastError, logs it through JsonHelper and stops the server with Warning. On
        /// success, MainForm runs modally with the client, and closing it stops the server and
        /// hides its panel.
        /// </summary>
        private void ProcessPlatformaOFD()
        {
            var client = new PlatformaClient();
            var res = client.LogIn();
            if (res != Enums.LoginState.Success)
            {
                ServerMessage = client.LastError;
                Logger.RegisterMessage(this, JsonHelper.ToString(client.LastError));
                Application.DoEvents();
                StopWorking();
                ServerActiveState = ServerActiveState.Warning;
                return;
            }
            var mainForm = new MainForm(client);
            mainForm.ShowDialog();
            StopWorking();
            ServerActiveState = ServerActiveState.HidePanel;
        }

        /// <summary>
        /// Sets the state to OK only after SelectOperations returns. An exception in
        /// SelectOperations reaches the catch in SendDataTimerTick instead, which logs it and stops
        /// the server.
        /// </summary>
        private void SendDataToSBIS()
        {
            SelectOperations();
            ServerActiveState = ServerActiveState.OK;
        }

        private void SelectOperations()
        {
            SelectInvoices();
        }

        private void SelectInvoices()
        {
        }

        private void GetDataFromERP()
        {
        }

        /// <summary>
        /// The returned name is also the key Translate uses in GlobalData.GlobalTranslateManager,
        /// so changing SERVER_TYPE_NAME files the labels under a different entry.
        /// </summary>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
    }
}
