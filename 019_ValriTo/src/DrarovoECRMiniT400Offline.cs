/*
 * Loads goods as PLUs into a cash register over a serial port, and later reads the PLU counts back
 * to book the sold amounts as a sale. StartWorking creates the COM-backed ecrProcessing wrapper
 * and three WinForms timers: one for sending, one for reading, and a one-second watcher that stops
 * the server once both others are marked done. The send and read ticks share the deviceBusy flag,
 * so only one session talks to the register at a time. Each session opens the port, checks the
 * configured object and partner, walks the goods table and closes the port. Every PLU is loaded
 * with a fixed start count, and a read books the difference from that count and then restores it.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Collections.Generic;
using System.Text;
using Telbebex.Common;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using Telbebex.Nomenclatures;
using System.Windows.Forms;

namespace ValriTo
{
    public class DrarovoECRMiniT400Offline : DeviceServer
    {
        /// <summary>
        /// Returned by ToString, so this text is how the server shows itself.
        /// </summary>
        public const string SERVER_TYPE_NAME = "Drarovo Mini-T400 ECR Offline";
        List<TelbebexUtilityCenter.Client> actualClients = null;
        WarehouseProOperation Operation;
        /// <summary>
        /// Set for the whole of a send or read tick. The goods loops call Application.DoEvents, so
        /// the other timer's Tick can run in the middle of a session; this flag makes that tick
        /// return at once, so two sessions never share the port.
        /// </summary>
        private bool deviceBusy = false;
        /// <summary>
        /// Tag holds a bool that becomes true once this timer will not run its work again: either
        /// the start type is manual, or a one-shot start has already run.
        /// </summary>
        private Timer SendDataTimer;
        private Timer GetDataTimer;
        /// <summary>
        /// Checks both Tags every second and stops the whole server when both are true.
        /// </summary>
        private Timer ThreadTimer;

        enum OperationCodes
        {
            Sale = 1,
            Refund = 2,
            PayIn = 3,
            PayOut = 4,
            Annulment = 5
        }

        /// <summary>
        /// Created in StartWorking and shared by SendItems and GetOperations.
        /// </summary>
        private ecrProcessing _ecr;

        /// <summary>
        /// Holds one goods record whose fields follow the order of the out parameters of
        /// IOffLine.GetGoods_. ToString joins all twelve with ';' and ends with a ';'.
        /// </summary>
        private class _Item
        {
            public int Artic;
            public string GoodsCode;
            public string Name;
            public double Price;
            public double Quantity;
            public int Dep;
            public int TaxGroup;
            public double Qnt_Sale;
            public double Sum_Sale;
            public double Qnt_Disburse;
            public double Sum_Disburse;
            public int Sale1;
            public _Item()
            {
            }
            public override string ToString()
            {
                return string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11};", Artic, GoodsCode, Name, Price, Quantity, Dep, TaxGroup, Qnt_Sale, Sum_Sale, Qnt_Disburse, Sum_Disburse, Sale1);
            }

        }

        /// <summary>
        /// Wraps the register's COM object behind a text command protocol. Each method writes a
        /// ';'-separated command with a trailing ';' into command and passes it by reference to
        /// t400me. Whatever is left in that variable is treated as the reply and also copied into
        /// result. All calls go through one shared object, and the callers open the port first and
        /// close it last.
        /// </summary>
        public class ecrProcessing
        {
            string command;
            string result;
            ecrmini.t400 _ecr;

            public ecrProcessing()
            {
                Type omObjectType;

                // Resolves the COM class from a fixed class id and creates one instance for the
                // life of this wrapper. A failure here throws to the caller, which in StartWorking
                // ends in StopWorking.
                omObjectType = ComClasses.GetTypeFromCLSID(new System.Guid("CCC213E0-B747-4FFC-9F45-30BC87ECB16E"));
                _ecr = (ecrmini.t400)Activator.CreateInstance(omObjectType);
            }

            
            /// <summary>
            /// Returns true whenever t400me does not throw. The reply is only logged, so its
            /// content does not affect the result.
            /// </summary>
            public bool open_port(int port, int baudRate)
            {
                try
                {
                    // For example, port 3 at 9600 baud gives "open_port;3;9600;".
                    command = string.Format("open_port;{0};{1};", port, baudRate);
                    Logger.RegisterMessage(this, command);
                    _ecr.t400me(ref command);
                    result = command;
                    Logger.RegisterMessage(this, command);
                    return true;
                }
                catch (Exception ex)
                {
                    Logger.RegisterMessage(this, ex.Message);
                    return false;
                }
            }
            /// <summary>
            /// Sends one PLU with eleven fields and returns false only when t400me throws. For
            /// example, PLU 12, tax 1, not weighed, section 1, price 4.5, barcode "4820", name
            /// "Milk" and count 1000000 give "add_plu;12;1;0;0;0;0;1;4.5;4820;Milk;1000000;".
            /// </summary>
            public bool add_plu(item item)
            {
                try
                {
                    // Command fields are joined with ';'. A ';' inside the name or barcode would
                    // shift every field after it. Booleans go as 0 or 1 through Convert.ToByte,
                    // numbers with a '.'.
                    command = string.Format(System.Globalization.CultureInfo.InvariantCulture, "add_plu;{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};", item.plu, item.tax, Convert.ToByte(item.isweight), Convert.ToByte(item.denysale), Convert.ToByte(item.denyqtty), Convert.ToByte(item.denyone), item.section, item.price, item.barcode, item.name, item.qtty);
                    _ecr.t400me(ref command);
                    // Both log lines run after the call, so each shows the reply rather than the
                    // text that was sent.
                    Logger.RegisterMessage(this, "command:" + command);
                    result = command;
                    Logger.RegisterMessage(this, "result:" + command);
                    return true;
                }
                catch (Exception ex)
                {
                    Logger.RegisterMessage(this, ex.Message);
                    return false;
                }
            }
            /// <summary>
            /// Sends a fixed command that carries no item data. SendItems calls it before loading
            /// so the register is cleared first, and a failure stops the load.
            /// </summary>
            public bool del_plu()
            {
                try
                {
                    command = string.Format("del_plu;2;0;");
                    _ecr.t400me(ref command);
                    result = command;
                    return true;
                }
                catch (Exception ex)
                {
                    Logger.RegisterMessage(this, ex.Message);
                    return false;
                }
            }
            /// <summary>
            /// Asks for one PLU by number and parses the reply into the same item object, which it
            /// then returns. There is no try here: a failed call, a reply with fewer than eleven
            /// fields, or a field that does not convert throws to the caller. GetOperations catches
            /// this per item and skips that good.
            /// </summary>
            public item get_plu_info(item item)
            {
                command = string.Format("get_plu_info;{0};", item.plu);
                Logger.RegisterMessage(this, "command:" + command);
                _ecr.t400me(ref command);
                result = command;
                Logger.RegisterMessage(this, "result:" + command);
                // Fields 0 to 10 are read in the same order add_plu sends them, so a PLU written
                // by add_plu parses back field for field.
                string[] result_arr = result.Split(';');
                item.plu = Convert.ToInt32(result_arr[0]);
                item.tax = Convert.ToInt32(result_arr[1]);
                // Flags come back as "0" or "1"; Convert.ToByte followed by Convert.ToBoolean maps
                // any nonzero value to true.
                item.isweight = Convert.ToBoolean(Convert.ToByte(result_arr[2]));
                item.denysale = Convert.ToBoolean(Convert.ToByte(result_arr[3]));
                item.denyqtty = Convert.ToBoolean(Convert.ToByte(result_arr[4]));
                item.denyone = Convert.ToBoolean(Convert.ToByte(result_arr[5]));
                item.section = Convert.ToInt32(result_arr[6]);
                // The reply's numbers are written as add_plu sends them, with a '.'.
                item.price = Convert.ToDecimal(result_arr[7], System.Globalization.CultureInfo.InvariantCulture);
                item.barcode = result_arr[8];
                item.name = result_arr[9];
                item.qtty = Convert.ToDecimal(result_arr[10], System.Globalization.CultureInfo.InvariantCulture);
                return item;
            }
            /// <summary>
            /// There is no try here, so a failure throws to the caller.
            /// </summary>
            public void close_port()
            {
                command = string.Format("close_port;");
                _ecr.t400me(ref command);
                result = command;
            }

            /// <summary>
            /// Carries one PLU between the register and the warehouse data. The constructor
            /// defaults give PLU 1, tax group 1, section 1, zero price and count, and empty
            /// strings.
            /// </summary>
            public class item
            {
                public int plu;
                public int tax;
                public bool isweight;
                public bool denysale;
                public bool denyqtty;
                public bool denyone;
                public int section;
                public decimal price;
                public string barcode;
                public string name;
                public decimal qtty;

                public item()
                {
                    plu = 1;
                    tax = 1;
                    isweight = false;
                    denysale = false;
                    denyqtty = false;
                    denyone = false;
                    section = 1;
                    price = 0;
                    barcode = "";
                    name = "";
                    qtty = 0;
                }
            }
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        /// <summary>
        /// Sets the flags for the settings this server type exposes, limits it to the serial
        /// interface, and records the assembly name.
        /// </summary>
        public DrarovoECRMiniT400Offline()
            : base()
        {
            // Set ServerTypeID
            base.ServerTypeID = 297;

            // Parameters supported by Drarovo Mini-T400 ECR Offline
            _AutoStart = true;
            _Enabled = true;
            _Interface = true;
            _MultiDevice = true;
            _ServerId = true;
            _ServerName = true;
            _ServerType = true;
            _Started = true;
            _ECRSerialNumber = true;
            _Partner = true;
            _Object = true;
            _RecordId = true;
            _PortNumber = true;
            _BaudRate = true;
            _StartTypeSendData = true;
            _StartTypeGetData = true;
            _TimeToGetData = true;
            _TimeToSendData = true;
            _SendDataInterval = true;
            _GetDataInterval = true;
            _GoodsGroupList = true;
            _OnlyTimeToGetData = true;
            _OnlyTimeToSendData = true;
            _ServerObject = true;
            _ServerPartner = true;

            base.MultiDevice = true;

            //Set supported communication interfaces
            base.SupportedInterfaces = new List<Interfaces>() { Interfaces.Serial };

            Encoding myEncoders = Encoding.GetEncoding(866);

            // GetName().ToString() gives the full display name (name, version, culture and public
            // key token), not only the version number.
            base.AssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().ToString();

        }

        /// <summary>
        /// Acts only when not already Started. If the warehouse data is still null after WHProInit,
        /// it returns with Started false and no timers. Any exception after that point is logged
        /// and the server is stopped.
        /// </summary>
        public override void StartWorking()
        {
            base.StartWorking();

            try
            {
                if (!Started)
                {
                    GlobalData.WHProInit(true);
                    if (GlobalData.WHPro == null)
                    {
                        return;
                    }

                    _ecr = new ecrProcessing();

                    Started = true;

                    ThreadTimer = new Timer { Interval = 1000 };
                    ThreadTimer.Tick += ThreadTimerTick;
                    ThreadTimer.Start();

                    InitializeConnection();

                    InitializeGetTimer();
                    System.Threading.Thread.Sleep(100);
                    InitializeSendTimer();

                    Logger.RegisterMessage(this, "Started");
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                StopWorking();
            }

            GC.Collect();
        }

        /// <summary>
        /// Clears Started first, then stops and drops all three timers, so a later StartWorking
        /// builds fresh ones. The state is set to InactiveBecauseChangedSettings. If StartWorking
        /// failed before a timer was created, stopping that null timer throws; the catch still sets
        /// the same state.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (Started)
                {
                    Started = false;
                    base.StopWorking();

                    ThreadTimer.Stop();
                    SendDataTimer.Stop();
                    GetDataTimer.Stop();

                    ThreadTimer = null;
                    SendDataTimer = null;
                    GetDataTimer = null;

                    ServerActiveState = ServerActiveState.InactiveBecauseChangedSettings;
                    Started = false;
                    Logger.RegisterMessage(this, "Stopped");
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                ServerActiveState = ServerActiveState.InactiveBecauseChangedSettings;
                
            }

            GC.Collect();
        }

        public override void Init()
        {
            base.Init();
        }

        /// <summary>
        /// Calls WHProInit again with the same argument StartWorking used.
        /// </summary>
        private void InitializeConnection()
        {
            GlobalData.WHProInit(true);
        }

        /// <summary>
        /// IntervalInMinutes uses SendDataInterval in minutes, so 5 gives 300000 ms.
        /// ImmediateyAfterStarting ticks after one second. Other start types poll every 60000 ms,
        /// so the time checks in the tick run about once a minute. Manually never starts the timer
        /// and marks Tag true at once, so the watcher counts it as done.
        /// </summary>
        private void InitializeSendTimer()
        {
            SendDataTimer = new Timer { Interval = (StartTypeSendData == StartTypes.IntervalInMinutes ? (SendDataInterval * 60000) : 60000), Tag = false };
            if (StartTypeSendData == StartTypes.ImmediateyAfterStarting)
                SendDataTimer.Interval = 1000;
            SendDataTimer.Tick += SendDataTimerTick;
            if (StartTypeSendData != StartTypes.Manually)
                SendDataTimer.Start();
            else
                SendDataTimer.Tag = true;
        }

        /// <summary>
        /// Uses the same rules as InitializeSendTimer, with the get settings.
        /// </summary>
        private void InitializeGetTimer()
        {
            GetDataTimer = new Timer { Interval = (StartTypeGetData == StartTypes.IntervalInMinutes ? (GetDataInterval * 60000) : 60000), Tag = false };
            if (StartTypeGetData == StartTypes.ImmediateyAfterStarting)
                GetDataTimer.Interval = 1000;
            GetDataTimer.Tick += GetDataTimerTick;
            if (StartTypeGetData != StartTypes.Manually)
                GetDataTimer.Start();
            else
                GetDataTimer.Tag = true;
        }

        /// <summary>
        /// The timer stays stopped while the work runs and is restarted only where the schedule
        /// repeats, so the next interval counts from the end of the work.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            if (deviceBusy)
                return;

            deviceBusy = true;

            SendDataTimer.Stop();

            // ImmediateyAfterStarting runs once and marks the timer done. IntervalInMinutes runs
            // and restarts. TimeDaily runs when the hour and minute match TimeToSendData (14:30 on
            // any date) and always restarts. TimeOnce runs only in the configured minute of the
            // configured date, then marks done; otherwise it keeps polling. Any other start type
            // leaves the timer stopped and not marked done.
            switch (StartTypeSendData)
            {
                case StartTypes.ImmediateyAfterStarting:
                    SendItems();
                    SendDataTimer.Tag = true;
                    break;
                case StartTypes.IntervalInMinutes:
                    SendItems();
                    SendDataTimer.Start();
                    break;
                case StartTypes.TimeDaily:
                    // Both sides are compared as formatted text, so seconds are ignored.
                    if (DateTime.Now.ToString("HH:mm") == TimeToSendData.ToString("HH:mm"))
                        SendItems();
                    SendDataTimer.Start();
                    break;
                case StartTypes.TimeOnce:
                    if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToSendData.ToString("dd/MM/yyyy HH:mm"))
                    {
                        SendItems();
                        SendDataTimer.Tag = true;
                    }
                    else
                        SendDataTimer.Start();
                    break;
            }

            deviceBusy = false;
        }

        /// <summary>
        /// Mirrors SendDataTimerTick, using the get schedule and GetOperations.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            if (deviceBusy)
                return;

            deviceBusy = true;

            GetDataTimer.Stop();

            switch (StartTypeGetData)
            {
                case StartTypes.ImmediateyAfterStarting:
                    GetOperations();
                    GetDataTimer.Tag = true;
                    break;
                case StartTypes.IntervalInMinutes:
                    GetOperations();
                    GetDataTimer.Start();
                    break;
                case StartTypes.TimeDaily:
                    if (DateTime.Now.ToString("HH:mm") == TimeToGetData.ToString("HH:mm"))
                        GetOperations();
                    GetDataTimer.Start();
                    break;
                case StartTypes.TimeOnce:
                    if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                    {
                        GetOperations();
                        GetDataTimer.Tag = true;
                    }
                    else
                        GetDataTimer.Start();
                    break;
            }

            deviceBusy = false;
        }

        /// <summary>
        /// Stops itself during the check so the check cannot overlap. When both send and read are
        /// marked done it stops the whole server; otherwise it checks again a second later. With
        /// both start types set to Manually, this happens on the first tick.
        /// </summary>
        private void ThreadTimerTick(object sender, EventArgs e)
        {
            ThreadTimer.Stop();

            if ((bool)SendDataTimer.Tag && (bool)GetDataTimer.Tag)
            {
                StopWorking();
                return;
            }
            ThreadTimer.Start();
        }

        /// <summary>
        /// Replaces the register's PLU table with the eligible goods of the configured object. The
        /// steps run in order: open the port, check the object and partner, clear all PLUs, load
        /// goods and prices, then write one PLU per good. An exception inside the loop ends the
        /// loop and is logged, and the port is still closed.
        /// </summary>
        private void SendItems()
        {
            if (!_ecr.open_port(PortNumber, BaudRate))
            {
                Logger.RegisterMessage(this, "open port error!");
                return;
            }

            // The group list is matched as ",id,", so it needs commas at both ends. ",3,7,"
            // selects groups 3 and 7, while "3,7" selects none.
            string groupList = GoodsGroupsIDList;

            // The configured object and partner must both be found before anything is cleared or
            // written. Otherwise the port is closed and the register keeps its PLUs.
            if (GlobalData.WHPro.objects.Find(ServerObject) != INomenclature.SearchResultsType.OK)
            {
                _ecr.close_port();
                return;
            }

            if (GlobalData.WHPro.partners.Find(ServerPartner) != INomenclature.SearchResultsType.OK)
            {
                _ecr.close_port();
                return;
            }

            // A failed clear stops the load before any goods are written.
            if (!_ecr.del_plu())
            {
                Logger.RegisterMessage(this, "delete plu error!");
                return;
            }

            // Goods are loaded for the server's object, and the price-out display is set from that
            // object.
            GlobalData.WHPro.goods.Load((long)GlobalData.WHPro.objects.Object.ID);
            Telbebex.Common.CommonModule.TObject _object = GlobalData.WHPro.objects.Object;
            GlobalData.WHPro.SetDisplayPriceOut(ref _object);

            int n = 0;

            try
            {
                foreach (DataRow row in GlobalData.WHPro.goods.NomenclatureDataSet.Tables["goods"].Rows)
                {
                    // Lets the window process messages during a long load; this is why deviceBusy
                    // is needed.
                    Application.DoEvents();

                    // Find makes this row's good the current Good, which the lines below read.
                    GlobalData.WHPro.goods.Find(Convert.ToInt32(row["ID"]));

                    Logger.RegisterMessage(this, GlobalData.WHPro.goods.Good.ID.ToString());

                    if (string.IsNullOrEmpty(GlobalData.WHPro.goods.Good.Code))
                    {
                        Logger.RegisterMessage(this, string.Format("Ошибка в параметрах товара Код:{0}, Наименование:{1}", GlobalData.WHPro.goods.Good.Code, GlobalData.WHPro.goods.Good.Name));
                        continue;
                    }

                    if (groupList.Contains("," + GlobalData.WHPro.goods.Good.GroupID.ToString() + ","))
                    {
                        // Only goods whose Code parses as a whole number are sent, and that number
                        // becomes the PLU. Codes "007" and "7" therefore both write to PLU 7.
                        if (int.TryParse(GlobalData.WHPro.goods.Good.Code, out n))
                        {
                            // Names longer than 20 characters are cut to their first 20.
                            string name = GlobalData.WHPro.goods.Good.Name.Length > 20 ? GlobalData.WHPro.goods.Good.Name.Substring(0, 20) : GlobalData.WHPro.goods.Good.Name;
                            var item = new ecrProcessing.item();
                            item.plu = Convert.ToInt32(GlobalData.WHPro.goods.Good.Code);
                            // Tax group and section both come from VATGroupID.
                            item.tax = Convert.ToInt32(GlobalData.WHPro.goods.Good.VATGroupID);
                            // A good counts as weighed when its first barcode, upper-cased,
                            // contains "WW.WWW".
                            item.isweight = GlobalData.WHPro.goods.Good.BarCode1.ToUpper().Contains("WW.WWW");
                            item.denysale = false;
                            item.denyqtty = false;
                            item.denyone = false;
                            item.section = Convert.ToInt32(GlobalData.WHPro.goods.Good.VATGroupID);
                            item.price = Convert.ToDecimal(GlobalData.WHPro.goods.Good.PriceOut);
                            // Dots are removed first, then "WWWWWC" is cut out: "21234WW.WWWC"
                            // becomes "21234WWWWWC" and then "21234".
                            item.barcode = GlobalData.WHPro.goods.Good.BarCode1.ToUpper().Replace(".", "").Replace("WWWWWC", "");
                            item.name = name;
                            // This start count is the baseline that GetOperations subtracts from.
                            // Changing it here without changing every use there turns every later
                            // read into a false sale.
                            item.qtty = 1000000 ;
                            // A failed PLU is logged and the loop goes on with the next good.
                            if (!_ecr.add_plu(item))
                                Logger.RegisterMessage(this, string.Format("Товар {0} {1} не загружен", GlobalData.WHPro.goods.Good.Code, GlobalData.WHPro.goods.Good.Name));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
            }

            _ecr.close_port();
        }

        /// <summary>
        /// Reads the count of every eligible PLU and books what was sold since the last reset as
        /// one sale for the configured object and partner. It uses the same opening checks and
        /// goods filter as SendItems but does not clear the register. Only goods whose count
        /// differs from 1000000 are added.
        /// </summary>
        private void GetOperations()
        {
            if (!_ecr.open_port(PortNumber, BaudRate))
                return;

            string groupList = GoodsGroupsIDList;

            if (GlobalData.WHPro.objects.Find(ServerObject) != INomenclature.SearchResultsType.OK)
            {
                _ecr.close_port();
                return;
            }

            if (GlobalData.WHPro.partners.Find(ServerPartner) != INomenclature.SearchResultsType.OK)
            {
                _ecr.close_port();
                return;
            }

            var parner = GlobalData.WHPro.partners.Partner;

            // The goods of the server's object are loaded here too, so a read sees the current goods
            // even when no load ran before it or goods were added since.
            GlobalData.WHPro.goods.Load((long)GlobalData.WHPro.objects.Object.ID);

            // Both operations are set up with the found partner and object. Only the sale receives
            // rows here; the refund is cleared along with it on error.
            var SaleOperation = new SaleOperation(GlobalData.WHPro);
            SaleOperation.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);

            var RefundOperation = new RefundOperation(GlobalData.WHPro);
            RefundOperation.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);

            int n = 0;
            var soldItems = new List<ecrProcessing.item>();

            try
            {
                foreach (DataRow row in GlobalData.WHPro.goods.NomenclatureDataSet.Tables["goods"].Rows)
                {
                    Application.DoEvents();
                    GlobalData.WHPro.goods.Find(Convert.ToInt32(row["ID"]));

                    if (string.IsNullOrEmpty(GlobalData.WHPro.goods.Good.Code))
                    {
                        Logger.RegisterMessage(this, string.Format("Ошибка в параметрах товара Код:{0}, Наименование:{1}", GlobalData.WHPro.goods.Good.Code, GlobalData.WHPro.goods.Good.Name));
                        continue;
                    }

                    if (groupList.Contains("," + GlobalData.WHPro.goods.Good.GroupID.ToString() + ","))
                    {
                        if (int.TryParse(GlobalData.WHPro.goods.Good.Code, out n))
                        {
                            var item = new ecrProcessing.item();
                            item.plu = Convert.ToInt32(GlobalData.WHPro.goods.Good.Code);
                            try
                            {
                                // A PLU that cannot be read is logged and skipped, and the
                                // remaining goods are still read.
                                item = _ecr.get_plu_info(item);
                            }
                            catch (Exception ex)
                            {
                                Logger.RegisterMessage(this, string.Format("Данные по товару {0} {1} не получены!", GlobalData.WHPro.goods.Good.Code, GlobalData.WHPro.goods.Good.Name));
                                continue;
                            }

                            // The sold quantity is the start count minus the count read, so a
                            // count of 999997 books 3 at the price the register reports for that
                            // PLU.
                            if (item.qtty != 1000000)
                            {
                                SaleOperation.AddByID(Convert.ToInt32(row["ID"]), (double)(1000000 - item.qtty), (double)item.price);
                                soldItems.Add(item);
                            }
                        }
                    }
                }

                // Nothing is saved when no count changed.
                if (SaleOperation.RowCount > 0)
                {
                    // An empty note is replaced with a single space before saving.
                    if (string.IsNullOrEmpty(SaleOperation.Note))
                        SaleOperation.Note = " ";

                    // If saving fails the counts are not reset, so the next read books these
                    // amounts together with any newer sales.
                    if (!SaleOperation.Save())
                        Logger.RegisterMessage(this, "Ошибка сохранения продажи! ", true);
                    else
                        // Once the sale is saved, each PLU it booked is set back to the start
                        // count, so the next read books only what is sold after this one.
                        foreach (var sold in soldItems)
                        {
                            sold.qtty = 1000000;
                            // add_plu writes the whole item as it was read back, so only the count
                            // changes.
                            _ecr.add_plu(sold);
                        }
                }
            }
            catch (Exception ex)
            {
                // Any exception drops both operations unsaved; the port is closed here and again
                // after the block.
                Logger.RegisterMessage(this, ex);
                _ecr.close_port();
                SaleOperation.Clear();
                RefundOperation.Clear();
            }

            _ecr.close_port();
        }

        /// <summary>
        /// Doubles each single quote so the value fits inside a quoted SQL literal: "A'B" becomes
        /// "A''B". Null stays null.
        /// </summary>
        private static string EscapeSql(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Returns the ID of one partner whose Company equals the text, or 1 when there is no row
        /// or the ID is NULL. With several matches and no ORDER BY, which row TOP 1 picks is left
        /// to the database.
        /// </summary>
        private int GetPartnerID(string parameter)
        {
            int PartnerID = 1;

            DataSet partnerDataSet = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM partners WHERE Company ='" + EscapeSql(parameter) + "'", "partners");
            if (partnerDataSet.Tables[0].Rows.Count > 0)
            {
                if (partnerDataSet.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return PartnerID;

                PartnerID = Convert.ToInt32(partnerDataSet.Tables[0].Rows[0]["ID"]);
            }
            return PartnerID;
        }

        /// <summary>
        /// Does the same lookup on users by Name, with 0 as the fallback.
        /// </summary>
        private int GetUserID(string parameter)
        {
            int UserID = 0;

            DataSet userDataSet = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM users WHERE Name ='" + EscapeSql(parameter) + "'", "users");
            if (userDataSet.Tables[0].Rows.Count > 0)
            {
                if (userDataSet.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return UserID;

                UserID = Convert.ToInt32(userDataSet.Tables[0].Rows[0]["ID"]);
            }
            return UserID;
        }

        /// <summary>
        /// Does the same lookup on objects by Code, with 0 as the fallback.
        /// </summary>
        private int GetObjectID(string parameter)
        {
            int ObjectID = 0;

            DataSet objectDataSet = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM objects WHERE Code ='" + EscapeSql(parameter) + "'", "objects");
            if (objectDataSet.Tables[0].Rows.Count > 0)
            {
                if (objectDataSet.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return ObjectID;

                ObjectID = Convert.ToInt32(objectDataSet.Tables[0].Rows[0]["ID"]);
            }
            return ObjectID;
        }
    }

}

namespace Mini_OffOLE
{
    /// <summary>
    /// This is a dispatch interface whose DispIds must match the COM server.
    /// </summary>
    [ComImport()]
    [GuidAttribute("95199CE4-4678-4200-A32D-B13057C2FA0D")]
    public interface IOffLine
    {

        // 1
        [DispId(1)]
        bool OpenSes_([InAttribute()] int ncom, [InAttribute()] int rate, [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string EcrModel, [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string EcrVers);

        // 2
        [DispId(2)]
        bool CloseSes_([InAttribute()] [MarshalAs(UnmanagedType.BStr)] string EcrModel, [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string EcrVers);

        // 5
        [DispId(5)]
        bool SetGoods_([InAttribute()] int Artic, [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string GoodsCode, [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string Name, [InAttribute()] double Price, [InAttribute()] double Quantity, [InAttribute()] int Dep, [InAttribute()] int TaxGroup, [InAttribute()] int Sale1);

        // 6
        [DispId(6)]
        bool GetGoods_([InAttribute()] [MarshalAs(UnmanagedType.BStr)] string Number, [InAttribute()] int Next, out int Artic, [OutAttribute()] [MarshalAs(UnmanagedType.BStr)] out string GoodsCode, [OutAttribute()] [MarshalAs(UnmanagedType.BStr)] out string Name, out double Price, out double Quantity, out int Dep, out int TaxGroup, out double Qnt_Sale, out double Sum_Sale, out double Qnt_Disburse, out double Sum_Disburse, out int Sale1);

        // 8
        [DispId(8)]
        bool DelAllGds_();

        // 13
        [DispId(13)]
        int LastErr { get; }

        // 38
        [DispId(38)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetEcrNumber_();
    }

}
