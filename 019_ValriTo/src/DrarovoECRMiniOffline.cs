/*
 * Runs a device server that moves goods between the warehouse data in GlobalData.WHPro and a cash
 * register driver created as a COM object from the "Mini_OffOLE.OffLine" ProgID. StartWorking
 * creates the driver and three Windows Forms timers. SendDataTimer writes the goods list into the
 * device through SendItems. GetDataTimer reads per-good sale and refund totals back through
 * GetOperations and saves them as sale and refund operations. ThreadTimer stops the server once
 * both work timers have set their Tag to true; the two work timers share the deviceBusy flag so
 * only one of them talks to the device at a time.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Telbebex.Common;
using Telbebex.Nomenclatures;
using TelbebexUtilityCenter;
using Managers = TelbebexUtilityCenter.Managers;

namespace ValriTo
{
    /// <summary>
    /// Device server registered with ServerTypeID 296; between StartWorking and StopWorking, its
    /// timers decide when goods are sent to the device and when sales are read back.
    /// </summary>
    public class DrarovoECRMiniOffline : TelbebexUtilityCenter.DeviceServer
    {
        // Device SERVER_TYPE_NAME
        public const string SERVER_TYPE_NAME = "Drarovo Mini ECR Offline";

        /// <summary>
        /// Holds one good's record as the device reports it; GetOperations fills every field
        /// through the out parameters of GetGoods_, in the order they are declared here.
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

            /// <summary>
            /// Joins all twelve fields with semicolons, including a trailing one, so GetOperations
            /// can append its own text directly when it logs a good.
            /// </summary>
            public override string ToString()

            {
                return string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11};",
                    Artic, GoodsCode, Name, Price, Quantity, Dep, TaxGroup, Qnt_Sale, Sum_Sale, Qnt_Disburse, Sum_Disburse, Sale1);
                
            }
        }

        // Device ServerType String
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        private List<TelbebexUtilityCenter.Client> actualClients;

        private TelbebexUtilityCenter.Operations.WarehouseProOperation Operation;

        /// <summary>
        /// Its Tag holds a bool that becomes true once sending is finished for good, either after a
        /// one-shot run or when sending is set to DontStart; ThreadTimerTick reads it.
        /// </summary>
        private Timer SendDataTimer;

        /// <summary>
        /// Its Tag follows the same rule as SendDataTimer's, but for reading operations from the
        /// device.
        /// </summary>
        private Timer GetDataTimer;

        /// <summary>
        /// Fires once a second and checks whether both work timers are finished.
        /// </summary>
        private Timer ThreadTimer;

        /// <summary>
        /// Set for the whole of a send or get tick; a tick of the other timer that arrives
        /// meanwhile, including one let through by Application.DoEvents, returns at once without
        /// stopping its timer.
        /// </summary>
        private bool deviceBusy;

        /// <summary>
        /// Created in StartWorking, so SendItems and GetOperations can only run after the server
        /// has started.
        /// </summary>
        private Mini_OffOLE.IOffLine _ecr;

        // Operation codes DrarovoECRMiniOffline ECR
        private enum OperationCodes
            
            {Sale = 1, Refund = 2, PayIn =  3, PayOut = 4, Annulment = 5 };


        /// <summary>
        /// Sets ServerTypeID and sets to true the underscore flags that choose which server
        /// properties are shown. It allows several devices and only the Default interface, and
        /// stores the executing assembly's full name as AssemblyVersion.
        /// </summary>
        public DrarovoECRMiniOffline()
        {
            // Device SERVER_TYPE_ID
            this.ServerTypeID = 296;

            // Server properties visibillity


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
            _IDString = true;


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
            
            // Application section
            MultiDevice = true;
            SupportedInterfaces = new List<TelbebexUtilityCenter.Interfaces>
            {
                TelbebexUtilityCenter.Interfaces.Default
            };
            System.Text.Encoding.GetEncoding(866);
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        /// <summary>
        /// Calls base.StartWorking first, then does the real setup only when Started is false, so a
        /// second call on a running server creates nothing new.
        /// </summary>
        public override void StartWorking()
        {


            base.StartWorking();
            try
            {
                if (!this.Started)
                {
                    TelbebexUtilityCenter.GlobalData.WHProInit(true);
                    // If WHProInit leaves WHPro null, the method returns before the driver or any
                    // timer is created.
                    if (TelbebexUtilityCenter.GlobalData.WHPro == null) { return; }

                    // Драйвер COM компонента для устройства фискализации
                    _ecr = (Mini_OffOLE.IOffLine)Activator.CreateInstance(ComClasses.GetTypeFromProgID("Mini_OffOLE.OffLine"));
                    this.Started = true;

                    // ThreadTimer is started before the work timers exist. This is safe because
                    // its ticks come through the message loop, and the rest of this method runs
                    // synchronously before any tick can arrive.
                    ThreadTimer = new Timer() { Interval = 1000 };
                    ThreadTimer.Tick += ThreadTimerTick;
                    ThreadTimer.Start();
                    InitializeConnection();
                    // The get timer is created and started before the send timer; the 100 ms sleep
                    // blocks this thread between the two.
                    InitializeGetTimer();
                    System.Threading.Thread.Sleep(100);
                    InitializeSendTimer();
                    Managers.Logger.RegisterMessage(this, "Started");

                }
            }
            catch (Exception ex)
            {
                // Any failure during setup is logged and the server is stopped again through
                // StopWorking.
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex);
                this.StopWorking();
            }
            GC.Collect();
        }

        /// <summary>
        /// Acts only while Started is true. It stops the three timers and drops them, then marks
        /// the server Stopped.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (this.Started)
                {
                    this.Started = false;
                    base.StopWorking();
                    ThreadTimer.Stop();
                    SendDataTimer.Stop();
                    GetDataTimer.Stop();
                    ThreadTimer = null;
                    SendDataTimer = null;
                    GetDataTimer = null;
                    ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Stopped;
                    this.Started = false;
                    Managers.Logger.RegisterMessage(this, "Stopped");
                }
            }
            catch (Exception error)
            {
                Managers.Logger.RegisterMessage(this, error);
                // When any step above throws, the server is still reported as Stopped.
                ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Stopped;
            }
            GC.Collect();

        }


        // Опции при запуске программы
        public override void Init()
        {
            base.Init();
        }

        /// <summary>
        /// Only repeats WHProInit(true); StartWorking has already called it once before this point.
        /// </summary>
        private void InitializeConnection()
        {
            TelbebexUtilityCenter.GlobalData.WHProInit(true);

        }

        /// <summary>
        /// Chooses the tick period from StartTypeSendData. Interval mode uses SendDataInterval
        /// minutes, so 15 gives 900000 ms. OnApplicationStart fires after 1000 ms. TimeOfDay and
        /// TimeStamp poll every 60000 ms, once a minute, to match their minute-level time check.
        /// </summary>
        private void InitializeSendTimer()
        {
            SendDataTimer = new Timer
            {
                Interval = (StartTypeSendData == TelbebexUtilityCenter.StartTypes.Interval) ? SendDataInterval * 60000 : 60000,
                Tag = false
            };
            if (StartTypeSendData == TelbebexUtilityCenter.StartTypes.OnApplicationStart)
            {
                SendDataTimer.Interval = 1000;
            }
            SendDataTimer.Tick += SendDataTimerTick;

            // With DontStart the timer never runs, and Tag is set to true at once so
            // ThreadTimerTick counts sending as finished.
            if (StartTypeSendData != TelbebexUtilityCenter.StartTypes.DontStart)
            {
                SendDataTimer.Start();
            }
            else
            {
                SendDataTimer.Tag = true;
            }
        }

        /// <summary>
        /// Uses the same period and Tag rules as InitializeSendTimer, but reads StartTypeGetData,
        /// GetDataInterval and GetDataTimerTick.
        /// </summary>
        private void InitializeGetTimer()
        {
            GetDataTimer = new Timer
            {
                Interval = (StartTypeGetData == TelbebexUtilityCenter.StartTypes.Interval) ? GetDataInterval * 60000 : 60000,
                Tag = false
            };
            if (StartTypeGetData == TelbebexUtilityCenter.StartTypes.OnApplicationStart)
            {
                GetDataTimer.Interval = 1000;
            }
            GetDataTimer.Tick += GetDataTimerTick;

            if (StartTypeGetData != TelbebexUtilityCenter.StartTypes.DontStart)
            {
                GetDataTimer.Start();
            }
            else
            {
                GetDataTimer.Tag = true;
            }
        }


        /// <summary>
        /// Stops its own timer while it works, so a long SendItems cannot overlap with the next
        /// tick, and restarts it afterwards only for the modes that repeat.
        /// </summary>
        private void SendDataTimerTick(object sender, EventArgs e)
        {
            if (deviceBusy)
            {
                return;
            }
            deviceBusy = true;
            SendDataTimer.Stop();
            switch (StartTypeSendData)
            {
                // OnApplicationStart sends once, never restarts the timer, and marks sending as
                // finished.
                case TelbebexUtilityCenter.StartTypes.OnApplicationStart:
                    SendItems();
                    SendDataTimer.Tag = true;

                    break;

                // The timer is restarted after the send, so the interval is counted from the end
                // of each run.
                case TelbebexUtilityCenter.StartTypes.Interval:
                    SendItems();
                    SendDataTimer.Start();

                    break;

                // Compares times as hour:minute strings, so with TimeToSendData 14:30 a tick at
                // 14:30:20 sends. This repeats every day, and Tag is never set, so the server
                // keeps running.
                case TelbebexUtilityCenter.StartTypes.TimeOfDay:
                    if (DateTime.Now.ToString("HH:mm") == TimeToSendData.ToString("HH:mm"))
                    {
                        SendItems();
                    }

                    SendDataTimer.Start();

                    break;

                // Runs only on a tick in the exact day and minute of TimeToSendData, then marks
                // sending as finished; every other tick just restarts the timer.
                case TelbebexUtilityCenter.StartTypes.TimeStamp:
                    if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToSendData.ToString("dd/MM/yyyy HH:mm"))
                    {
                        SendItems();
                        SendDataTimer.Tag = true;
                    }
                    else
                    {
                        SendDataTimer.Start();
                    }
                    break;
            }
            deviceBusy = false;
        }

        /// <summary>
        /// Mirrors SendDataTimerTick step by step, using the get settings and calling
        /// GetOperations.
        /// </summary>
        private void GetDataTimerTick(object sender, EventArgs e)
        {
            if (deviceBusy)
            {
                return;
            }
            deviceBusy = true;
            GetDataTimer.Stop();
            switch (StartTypeGetData)
            {
                case TelbebexUtilityCenter.StartTypes.OnApplicationStart:
                    GetOperations(); GetDataTimer.Tag = true;
                    break;

                case TelbebexUtilityCenter.StartTypes.Interval:
                    GetOperations();
                    GetDataTimer.Start();

                    break;

                case TelbebexUtilityCenter.StartTypes.TimeOfDay:
                    if (DateTime.Now.ToString("HH:mm") == TimeToGetData.ToString("HH:mm"))
                    {
                        GetOperations();
                    }

                    GetDataTimer.Start();

                    break;

                case TelbebexUtilityCenter.StartTypes.TimeStamp:
                    if (DateTime.Now.ToString("dd/MM/yyyy HH:mm") == TimeToGetData.ToString("dd/MM/yyyy HH:mm"))
                    {
                        GetOperations();
                        GetDataTimer.Tag = true;
                    }
                    else
                    {
                        GetDataTimer.Start();
                    }

                    break;
            }
            deviceBusy = false;
        }

        /// <summary>
        /// Stops the server once both Tags are true, for example when sending ran once on start and
        /// getting is set to DontStart. Interval and TimeOfDay never set Tag, so with either of
        /// them the server runs until it is stopped from outside.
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
        /// Отправляет запрос на загрузку данных из базы данных в устройство
        /// </summary>
        private void SendItems()
        {
            string login;
            string password;
            Telbebex.Common.CommonModule.TObject _object;
            int key;


            // IDString holds the login before the first semicolon and the password after it; any
            // text after a second semicolon is ignored. A null IDString, or one with no semicolon,
            // throws here, and the exception is logged before any session is opened.
            try
            {
                 login = this.IDString.Split(';')[0];
                password = this.IDString.Split(';')[1];
            }
            catch (Exception error)
            {
                Managers.Logger.RegisterMessage(this, error.Message);
                return;
            }
            // Every device call below needs this session; on failure the driver's LastErr is
            // logged.
            if (!_ecr.OpenSes_(PortNumber, BaudRate, login, password))
            {
                Managers.Logger.RegisterMessage(this, _ecr.LastErr.ToString());
                return;
            }
            string groups = this.GoodsGroupsIDList;
            // The object and the partner must both be an exact match, or nothing is cleared or
            // loaded. The open session is closed before returning.
            if (TelbebexUtilityCenter.GlobalData.WHPro.objects.Find(this.ServerObject, false) != INomenclature.SearchResultsType.FullMatch)
            {
                _ecr.CloseSes_(login, password);

                return;
            }
            if (TelbebexUtilityCenter.GlobalData.WHPro.partners.Find(this.ServerPartner, false) != INomenclature.SearchResultsType.FullMatch)
            {
                _ecr.CloseSes_(login, password);
                return;
            }
            // All goods in the device are deleted first. A failed delete is only logged, and
            // loading still goes ahead.
            if (!_ecr.DelAllGds_())
            {
                Managers.Logger.RegisterMessage(this, _ecr.LastErr.ToString());
            }
            // Loads the goods of the object found above. The object is then passed by reference to
            // SetDisplayPriceOut before the loop reads each Good.PriceOut.
            TelbebexUtilityCenter.GlobalData.WHPro.goods.Load(TelbebexUtilityCenter.GlobalData.WHPro.objects.Object.ID, 0);
            _object= TelbebexUtilityCenter.GlobalData.WHPro.objects.Object;
            TelbebexUtilityCenter.GlobalData.WHPro.SetDisplayPriceOut(ref _object);
            key = 0;
            try
            {
                // Each row's ID is passed to goods.Find, which makes goods.Good the current good;
                // every Good read in the loop body refers to that row.
                foreach (DataRow item in TelbebexUtilityCenter.GlobalData.WHPro.goods.NomenclatureDataSet.Tables["goods"].Rows)
                {
                    // Keeps the window responsive during long loads, which is why ticks of other
                    // timers can arrive during this loop.
                    Application.DoEvents();
                    TelbebexUtilityCenter.GlobalData.WHPro.goods.Find(Convert.ToInt32(item["ID"]));
                    if (string.IsNullOrEmpty(TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code))
                    {
                        Managers.Logger.RegisterMessage(
                            this,
                            string.Format("Ошибка в параметрах товара Код:{0}, Наименование:{1}",
                                TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code,
                                TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name));
                        continue;
                    }
                    // GoodsGroupsIDList is searched for ",ID,", so it needs commas at both ends:
                    // ",3,7," matches group 3, but "3,7" does not. The good's Code must also parse
                    // as an int, which becomes the device key; "0123" gives 123, and "A12" is
                    // skipped.
                    if (!groups.Contains(string.Concat(",", TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.GroupID.ToString(), ","))
                        || !int.TryParse(TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code, out key))
                    {
                        continue;
                    }

                    // Removes two fixed substrings from BarCode1 before it is passed to the
                    // device.
                    string parameter = TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.BarCode1.Replace("ww.wwwc", "").Replace("ww.wwwwc", "");
                    // Keeps at most the first 20 characters of the name, so a 25-character name is
                    // cut to 20.
                    string parameter1 = TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name.Length > 20 ? TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name.Substring(0, 20) : TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name;
                    // On success the loop moves to the next good; on failure only the log line
                    // below is written, and loading continues.
                    if (_ecr.SetGoods_(key,
                        parameter,
                        parameter1,
                        TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.PriceOut,
                        0,
                        1,
                        TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.VATGroupID,
                        0))
                    {
                        continue;
                    }
                    Managers.Logger.RegisterMessage(this, string.Format("Товар {0} {1} не загружен", TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code, TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name));
                }

            }
            catch (Exception ex)
            {
                // An exception ends the loop early. Goods already written stay in the device, and
                // the session is still closed below.
                Managers.Logger.RegisterMessage(this, ex);
            }
            _ecr.CloseSes_(login, password);
        }


        /// <summary>
        /// Запрос данных на загрузку данных из устройства в базу данных
        /// </summary>
        private void GetOperations()
        {
            string login;
            string password;
            // Holds the same comma-bounded group list as in SendItems, with the same matching
            // rule.
            string parameter2 = this.GoodsGroupsIDList;
            int item;
            try
            {
                login = this.IDString.Split(';')[0];
                password = this.IDString.Split(';')[1];
            }
            catch (Exception ex)
            {
                Managers.Logger.RegisterMessage(this, ex.Message);
                return;
            }
            if (!_ecr.OpenSes_(PortNumber, BaudRate, login, password))
            {
                Managers.Logger.RegisterMessage(this, _ecr.LastErr.ToString());
                return;
            }
            // When the object or partner is not an exact match, the method returns without reading
            // anything.
            if (TelbebexUtilityCenter.GlobalData.WHPro.objects.Find(this.ServerObject, false) != INomenclature.SearchResultsType.FullMatch)
            {
                return;
            }
            if (TelbebexUtilityCenter.GlobalData.WHPro.partners.Find(this.ServerPartner, false) != INomenclature.SearchResultsType.FullMatch)
            {
                return;
            }
            // The goods of the server's object are loaded here too, so a read sees the current goods
            // even when no load ran before it or goods were added since.
            TelbebexUtilityCenter.GlobalData.WHPro.goods.Load(TelbebexUtilityCenter.GlobalData.WHPro.objects.Object.ID, 0);
            // Both operations are set up with the found partner and object. They collect rows
            // during the loop and are saved only once, after it.
            TelbebexUtilityCenter.Operations.SaleOperation sale = new TelbebexUtilityCenter.Operations.SaleOperation(TelbebexUtilityCenter.GlobalData.WHPro);
            sale.Init(TelbebexUtilityCenter.GlobalData.WHPro.partners.Partner, TelbebexUtilityCenter.GlobalData.WHPro.objects.Object);
            TelbebexUtilityCenter.Operations.RefundOperation refund = new TelbebexUtilityCenter.Operations.RefundOperation(TelbebexUtilityCenter.GlobalData.WHPro);
            refund.Init(TelbebexUtilityCenter.GlobalData.WHPro.partners.Partner, TelbebexUtilityCenter.GlobalData.WHPro.objects.Object);

            item = 0;
            try
            {
                foreach (DataRow item1 in TelbebexUtilityCenter.GlobalData.WHPro.goods.NomenclatureDataSet.Tables["goods"].Rows)
                {
                    Application.DoEvents();
                    TelbebexUtilityCenter.GlobalData.WHPro.goods.Find(Convert.ToInt32(item1["ID"]));
                    if (string.IsNullOrEmpty(TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code))
                    {
                        Managers.Logger.RegisterMessage(
                            this,
                            string.Format("Ошибка в параметрах товара Код:{0}, Наименование:{1}",
                                TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code,
                                TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name));
                        continue;
                    }
                    if (!parameter2.Contains(string.Concat(",", TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.GroupID.ToString(), ","))
                        || !int.TryParse(TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code, out item))
                    {
                        continue;
                    }
                    _Item good = new _Item();
                   
                    good.Artic = item;
                    // Asks the device for the good by its numeric code as text. A failed read is
                    // logged and the good is skipped.
                    if (!_ecr.GetGoods_(item.ToString(), 0, out good.Artic, out good.GoodsCode, out good.Name, out good.Price, out good.Quantity, out good.Dep, out good.TaxGroup, out good.Qnt_Sale, out good.Sum_Sale, out good.Qnt_Disburse, out good.Sum_Disburse, out good.Sale1))
                    {
                        Managers.Logger.RegisterMessage(this, string.Format("Данные по товару {0} {1} не получены!", TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Code, TelbebexUtilityCenter.GlobalData.WHPro.goods.Good.Name));
                       
                        continue;
                    }
                    // Only a positive sold quantity adds a sale row, which also avoids dividing by
                    // zero. The unit price is the average, so 4 units for 10.00 give 2.50.
                    if (good.Qnt_Sale > 0)
                    {
                        sale.AddByID(Convert.ToInt32(item1["ID"]), good.Qnt_Sale, good.Sum_Sale / good.Qnt_Sale);
                        Managers.Logger.RegisterMessage(this, good.ToString() + "Sale ID: " + Convert.ToInt32(item1["ID"]).ToString() +(good.Sum_Sale / good.Qnt_Sale).ToString() + " " + good.Name, true);
                    }
                    // Refunds follow the same rule with the disbursed quantity and sum. One good
                    // can add a row to both the sale and the refund.
                    if (good.Qnt_Disburse <= 0)
                    {
                        continue;
                    }
                    refund.AddByID(Convert.ToInt32(item1["ID"]), good.Qnt_Disburse, good.Sum_Disburse / good.Qnt_Disburse);
                    Managers.Logger.RegisterMessage(this, good.ToString() + "Refund ID: " + Convert.ToInt32(item1["ID"]).ToString() + (good.Sum_Disburse / good.Qnt_Disburse).ToString() + " " + good.Name, true);
                }
                // A sale is saved only when at least one row was added. Its Note is the device
                // number from GetEcrNumber_, or a single space when that is empty, so Note is
                // never empty.
                if (sale.RowCount > 0)
                {
                    sale.Note = _ecr.GetEcrNumber_();
                    if (string.IsNullOrEmpty(sale.Note))
                    {
                        sale.Note = " ";
                    }
                    if (!sale.Save())
                    {
                        Managers.Logger.RegisterMessage(this, "Ошибка сохранения продажи! " + _ecr.GetEcrNumber_().ToString() + " ", true);
                    }

                }
                // The refund is saved under the same rules as the sale, with its own Note.
                if (refund.RowCount > 0)
                {
                    refund.Note = _ecr.GetEcrNumber_();
                    if (string.IsNullOrEmpty(refund.Note))
                    {
                        refund.Note = " ";
                    }
                    if (!refund.Save())
                    {
                        Managers.Logger.RegisterMessage(this, "Ошибка сохранения возврата!", true);
                    }
                }
            }
            catch (Exception ex)
            {
                // On an exception both operations are cleared. An operation already saved above
                // stays saved.
                Managers.Logger.RegisterMessage(this, ex);
                _ecr.CloseSes_(login, password);
                sale.Clear();
                refund.Clear();
            }
            _ecr.CloseSes_(login, password);
        }


        /// <summary>
        /// Returns the ID of the first partner whose Company equals the text. If nothing matches,
        /// or the ID is DBNull, it returns 1.
        /// </summary>
        private int GetPartnerID(string parameter)
        {
            int result = 1;

            DataSet res = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM partners"
                                                           + " WHERE Company ='" + EscapeSqlLiteral(parameter) + "'", "partners");
            if (res.Tables[0].Rows.Count > 0)
            {
                if (res.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return result;
                result = Convert.ToInt32(res.Tables[0].Rows[0]["ID"]);
            }
        return result;
        }

        /// <summary>
        /// Returns the first user ID with the given Name, or 0 when no row matches or the ID is
        /// DBNull.
        /// </summary>
        private int GetUserID(string parameter)
        {
            int result = 0;

            DataSet res = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM users"
                                                           + " WHERE Name ='" + EscapeSqlLiteral(parameter) + "'", "users");
            if (res.Tables[0].Rows.Count > 0)
            {
                if (res.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return result;
                result = Convert.ToInt32(res.Tables[0].Rows[0]["ID"]);
            }
            return result;
        }

        /// <summary>
        /// Returns the first object ID with the given Code, or 0 when no row matches or the ID is
        /// DBNull.
        /// </summary>
        private int GetObjectID(string parameter)
        {
            int result = 0;

            DataSet res = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM objects"
                                                           + " WHERE Code ='" + EscapeSqlLiteral(parameter) + "'", "objects");
            if (res.Tables[0].Rows.Count > 0)
            {
                if (res.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull))
                    return result;
                result = Convert.ToInt32(res.Tables[0].Rows[0]["ID"]);
            }
            return result;
        }

        /// <summary>
        /// Treats null as empty and doubles each single quote, so "a'b" becomes "a''b" and stays
        /// inside the quoted SQL literal.
        /// </summary>
        private static string EscapeSqlLiteral(string value)
        {
            return (value ?? string.Empty).Replace("'", "''");
        }

    }

}
