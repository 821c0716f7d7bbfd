/*
 * Runs a device server that, when started, checks four configured strings: TIN, branch ID, device
 * serial number and base URL. It then builds a country-specific set of API clients for Kenya,
 * Rwanda or Zambia and asks the remote initialization endpoint to accept the device before it
 * shows a WPF main window. The constructor sets the server flags and installs the option labels,
 * Initialize orders those options in the property grid, and StartWorking drives Prepare,
 * DisplayWindow and a background task that marks the server active. Shutdown comes through
 * StopWorking, the window's Closed event or the application's exit event, and each of these clears
 * the Active and Started flags. The window is created and closed through the dispatcher captured
 * when the object was built.
 */
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo;
using LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient;
using LordeRio.Infrastructure.Services.ApiService;
using LordeRio.Infrastructure.Services.JsonSerializer;
using LordeRio.Infrastructure.Services.WhDataService;
using LordeRio.ViewModels;
using LordeRio.Views;
using static Telbebex.Common.CommonModule;
using System;
using System.Net.Http;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Windows.Threading;
using Application = System.Windows.Forms.Application;
using PropertyAttributes = TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes;

namespace LordeRio
{
    /// <summary>
    /// A DeviceServer subclass whose life runs from the constructor to Initialize to StartWorking
    /// and then to one of the stop paths; the background task and the stop paths coordinate through
    /// the Started and Active properties it sets.
    /// </summary>
    public class BRIREVAN_VSDC_DeviceServer : DeviceServer
    {
        /// <summary>
        /// ToString returns this, so it is also the key under which Translate registers the option
        /// labels and under which Prepare looks up the Please and Fill words.
        /// </summary>
        public const string SERVER_TYPE_NAME = "Sales Controller Communicator";

        /// <summary>
        /// Null before the first DisplayWindow and again after CloseWindow, which checks it before
        /// closing anything.
        /// </summary>
        private MainWindow mainWindow = null;

        /// <summary>
        /// Taken from the window's DataContext in DisplayWindow; this class only assigns it and
        /// clears it.
        /// </summary>
        private MainWindowViewModel mainDataContext = null;

        /// <summary>
        /// Captured on the thread that constructs the server. DisplayWindow, StopWorking and the
        /// exit handler all Invoke onto it, so the WPF window is created and closed on that thread
        /// even when StartWorking resumes on another thread after its await.
        /// </summary>
        private Dispatcher dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;

        /// <summary>
        /// Only sets flags and local tables; no configuration is checked and no client is built
        /// until StartWorking calls Prepare.
        /// </summary>
        public BRIREVAN_VSDC_DeviceServer()
        {
            ServerTypeID = 777;

            // Prepare later reads the country from GlobalData.WHPro, so WHProInit runs here in the
            // constructor, ahead of any StartWorking.
            InitializeConnection();

            // Сервер не можно да бъде стартиран, ако няма машинен ключ
            LicenseRequired = false;

            // Сервер не можно да бъде стартиран, ако няма разширителен ключ
            ExtendedLicenseRequired = false;

            // Сервър-клиент
            _ServerType = true;

            // Стартиран
            _Started = true;

            // Услуга
            _ServerObject = false;

            // Автоматично стартиране след стартиране на ПК
            _AutoStart = true;

            // 1-ви стринг на икономи                                  
            _StringOption1 = true;
            // 2-ри стринг на икономи                  
            _StringOption2 = true;
            // 3-ти стринг на икономи                      
            _StringOption3 = true;
            // 4-ти стринг на икономи                 
            _StringOption4 = true;

            // Installs the labels for the four string options, which the four flags above enable
            // and which Prepare reads back from the config section as StringOption1 to
            // StringOption4.
            Translate();

            // GetName().ToString() gives the assembly's full display name, with version, culture
            // and public key token, not only the version number.
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        /// <summary>
        /// Lets the base class initialize first and then appends property-grid ordering for the
        /// four string options to AttributesList.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();

            OrderAttributes();
        }

        /// <summary>
        /// Adds one PropertyAttributes entry per option. The Order values 100, 200, 300 and 400
        /// place TIN, Branch ID, Device serial number and VSDC base URL in that sequence, and each
        /// entry is shown and editable so the user can fill the values that Prepare requires.
        /// </summary>
        private void OrderAttributes()
        {
            // 1-ви стринг на икономи
            PropertyAttributes OrderStringOption1 = new PropertyAttributes("StringOption1");
            OrderStringOption1.Order = 100;
            OrderStringOption1.IsBrowsable = true;
            OrderStringOption1.IsReadOnly = false;
            AttributesList.Add(OrderStringOption1);

            // 2-ри стринг на икономи         
            PropertyAttributes OrderStringOption2 = new PropertyAttributes("StringOption2");
            OrderStringOption2.Order = 200;
            OrderStringOption2.IsBrowsable = true;
            OrderStringOption2.IsReadOnly = false;
            AttributesList.Add(OrderStringOption2);

            // 3-ти стринг на икономи         
            PropertyAttributes OrderStringOption3 = new PropertyAttributes("StringOption3");
            OrderStringOption3.Order = 300;
            OrderStringOption3.IsBrowsable = true;
            OrderStringOption3.IsReadOnly = false;
            AttributesList.Add(OrderStringOption3);

            // 4-ти стринг на икономи         
            PropertyAttributes OrderStringOption4 = new PropertyAttributes("StringOption4");
            OrderStringOption4.Order = 400;
            OrderStringOption4.IsBrowsable = true;
            OrderStringOption4.IsReadOnly = false;
            AttributesList.Add(OrderStringOption4);
        }

        /// <summary>
        /// Translation function
        /// </summary>
        private void Translate()
        {
            // Each array gives one label per language in the order bg, ru, en, ro, de, which
            // AddKeyToTranslateManager reads as indexes 0 to 4; here all five entries are the same
            // English text.
            AddKeyToTranslateManager("StringOption1", new string[] { "TIN", "TIN", "TIN", "TIN", "TIN" });
            AddKeyToTranslateManager("StringOption2", new string[] { "Branch ID", "Branch ID", "Branch ID", "Branch ID", "Branch ID" });
            AddKeyToTranslateManager("StringOption3", new string[] { "Device serial number", "Device serial number", "Device serial number", "Device serial number", "Device serial number" });
            AddKeyToTranslateManager("StringOption4", new string[] { "VSDC base URL", "VSDC base URL", "VSDC base URL", "VSDC base URL", "VSDC base URL" });
        }

        /// <summary>
        /// Needs at least five meanings, since fewer would throw IndexOutOfRangeException at the
        /// Add for the missing index. Entries go under ToString(), that is SERVER_TYPE_NAME.
        /// </summary>
        private void AddKeyToTranslateManager(string key, string[] meanings)
        {
            // Delete from base file
            GlobalData.GlobalTranslateManager[ToString()].bg.Remove(key);
            GlobalData.GlobalTranslateManager[ToString()].ru.Remove(key);
            GlobalData.GlobalTranslateManager[ToString()].en.Remove(key);
            GlobalData.GlobalTranslateManager[ToString()].ro.Remove(key);
            GlobalData.GlobalTranslateManager[ToString()].de.Remove(key);
            // Add translation
            GlobalData.GlobalTranslateManager[ToString()].bg.Add(key, meanings[0]);
            GlobalData.GlobalTranslateManager[ToString()].ru.Add(key, meanings[1]);
            GlobalData.GlobalTranslateManager[ToString()].en.Add(key, meanings[2]);
            GlobalData.GlobalTranslateManager[ToString()].ro.Add(key, meanings[3]);
            GlobalData.GlobalTranslateManager[ToString()].de.Add(key, meanings[4]);
        }

        /// <summary>
        /// Calls WHProInit with true once for each constructed server.
        /// </summary>
        private void InitializeConnection()
        {
            GlobalData.WHProInit(true);
        }

        /// <summary>
        /// Function used to create threads and start the server operations
        /// </summary>
        public async override void StartWorking()
        {
            // Subscribed before anything can fail, so StopWorking, which unsubscribes, has a
            // matching subscription to remove, including on the Prepare failure path.
            Application.ApplicationExit += Application_ApplicationExit;

            base.StartWorking();

            //Проверка за коректност на данни особено в този сървър
            if (!await Prepare())
            {
                // A failed Prepare has already put the reason in ServerMessage. StopWorking then
                // clears the flags and detaches the exit handler, and no window has been created
                // yet.
                StopWorking();
                return;
            }            

            // Settings are saved only after Prepare has accepted all four strings and the remote
            // initialization.
            GlobalData.SectionManager.Save();

            // Set before the window and the background task, because that task returns at once
            // when Started is false.
            Started = true;

            // May run on a thread-pool thread after the await, so the window is built through the
            // captured dispatcher.
            DisplayWindow();

            // The task checks Started again because a close, stop or application exit between
            // DisplayWindow and the task running sets it to false; in that case Active is not
            // raised and no completion is logged.
            Task.Run(() =>
            {
                if (!Started)
                {
                    return;
                }

                Active = true;

                ServerActiveState = ServerActiveState.Started;
                ServerActiveState = ServerActiveState.Unknown;

                Logger.RegisterMessage(this, "StartWorking (Complete)");
            });
        }

        /// <summary>
        /// Builds and shows the window synchronously on the dispatcher thread, so StartWorking goes
        /// on only after mainWindow and mainDataContext are set.
        /// </summary>
        private void DisplayWindow()
        {
            dispatcher.Invoke(() =>
            {
                mainWindow = new MainWindow();
                // Lets a WPF window shown modelessly from a Windows Forms application receive
                // keyboard input.
                ElementHost.EnableModelessKeyboardInterop(mainWindow);
                // A direct cast: if the window's DataContext is not a MainWindowViewModel, this
                // throws InvalidCastException inside Invoke.
                mainDataContext = (MainWindowViewModel)mainWindow.DataContext;
                // Subscribed before Show, so any later close of the window, whether by the user or
                // by CloseWindow, reaches MainWindow_Closed.
                mainWindow.Closed += MainWindow_Closed;
                mainWindow.Show();

                ServerActiveState = ServerActiveState.Unknown;
            });
        }

        /// <summary>
        /// Handles a close by the user and a Close issued by CloseWindow alike. It calls
        /// base.StopWorking directly rather than the override, so it neither calls CloseWindow nor
        /// logs StopWorking.
        /// </summary>
        private void MainWindow_Closed(object sender, EventArgs e)
        {
            Application.ApplicationExit -= Application_ApplicationExit;
            Active = false;
            Started = false;
            base.StopWorking();
        }

        /// <summary>
        /// On application exit, runs on the dispatcher thread to clear the flags and close the
        /// window. Closing raises Closed, which runs base.StopWorking through MainWindow_Closed;
        /// the exit handler itself writes no log entry.
        /// </summary>
        private void Application_ApplicationExit(object sender, EventArgs e)
        {
            dispatcher.Invoke(() =>
            {
                Active = false;
                Started = false;
                CloseWindow();
                ClearVariables();
            });
        }

        private void ClearVariables()
        {
        }

        /// <summary>
        /// Does nothing when no window is held, so a call after the window is gone has no effect;
        /// otherwise it closes the window and drops both references.
        /// </summary>
        private void CloseWindow()
        {
            if (mainWindow != null)
            {
                mainWindow.Close();
                mainWindow = null;
                if (mainDataContext != null)
                {
                    mainDataContext = null;
                }
            }
        }

        /// <summary>
        /// Function used to cancel all working threads and server operations
        /// </summary>
        public override void StopWorking()
        {
            // Wrapped in Invoke so it can be called from any thread, including the StartWorking
            // failure path, while the window is still closed on its own thread.
            dispatcher.Invoke(() =>
            {
                // Detaching first means a later application exit no longer runs
                // Application_ApplicationExit for a server that has already stopped.
                Application.ApplicationExit -= Application_ApplicationExit;

                Active = false;
                Started = false;

                // base.StopWorking runs before CloseWindow. Closing the window then raises Closed,
                // whose handler also calls base.StopWorking.
                base.StopWorking();

                CloseWindow();

                ClearVariables();

                Logger.RegisterMessage(this, "StopWorking");
            });
        }

        /// <summary>
        /// Init server and control all settings
        /// </summary>
        /// <returns>Status - true/Error - false</returns>
        private async Task<bool> Prepare()
        {
            //Проверка за TIN
            ServerSectionConfig serverSectionConfig = (ServerSectionConfig)GlobalData.Config.GetSection(ServerId);
            // The options are checked in the order TIN, Branch ID, serial number, base URL, and
            // only the first null or empty one is reported. For an empty TIN the message reads
            // "Please! Fill TIN.", with the two words localized under SERVER_TYPE_NAME. No client
            // is built and no request is sent until all four are present.
            if (string.IsNullOrEmpty(serverSectionConfig.StringOption1))
            {
                string pleaseText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Please");
                string fillText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Fill");
                ServerMessage = pleaseText + "! " + fillText + " TIN.";
                return false;
            }

            //Проверка за Branch ID
            if (string.IsNullOrEmpty(serverSectionConfig.StringOption2))
            {
                string pleaseText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Please");
                string fillText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Fill");
                ServerMessage = pleaseText + "! " + fillText + " Branch ID.";
                return false;
            }

            //Проверка за Device serial number
            if (string.IsNullOrEmpty(serverSectionConfig.StringOption3))
            {
                string pleaseText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Please");
                string fillText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Fill");
                ServerMessage = pleaseText + "! " + fillText + " Device serial number.";
                return false;
            }

            //Проверка за VSDC base URL
            if (string.IsNullOrEmpty(serverSectionConfig.StringOption4))
            {
                string pleaseText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Please");
                string fillText = GlobalData.GlobalTranslateManager[BRIREVAN_VSDC_DeviceServer.SERVER_TYPE_NAME].Localize("Fill");
                ServerMessage = pleaseText + "! " + fillText + " VSDC base URL.";
                return false;
            }

            // From here Prepare writes onto SD. The base URL is taken as is from StringOption4 and
            // the country from the WHPro configuration, and the client constructors below read
            // both back.
            SD.WhDataService = new WhDataService();
            SD.BaseUrl = serverSectionConfig.StringOption4;
            SD.Country = GlobalData.WHPro.config.Country;

            // Each supported country gets its own set of eleven client classes. Each client is
            // built with its own HttpApiService around a new HttpClient, a JsonSerializerService
            // and SD.BaseUrl, and TaxTypeCodes is initialized for the same country; the three
            // branches differ only in the country suffix of the classes.
            switch (SD.Country)
            {
                case TCountry.cnKenya:
                    {
                        SD.InitializationApiClient = new LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient.InitializationApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CodeApiClient = new LordeRio.Infrastructure.Services.ApiClients.CodeApiClient.CodeApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CustomersApiClient = new LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient.CustomersApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.NoticesApiClient = new LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient.NoticesApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemClassApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient.ItemClassApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient.ItemsApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.BranchesApiClient = new LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient.BranchesApiClientKE(new HttpApiService(new HttpClient()), 
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ImportsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient.ImportsApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsSaleApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient.TransactionsSaleApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsPurchaseApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient.TransactionsPurchaseApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.StockApiClient = new LordeRio.Infrastructure.Services.ApiClients.StockApiClient.StockApiClientKE(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        // Initializes tax type codes for Kenya, matching the client set just
                        // assigned.
                        TaxTypeCodes.InitCodes(TCountry.cnKenya);
                        break;
                    }
                case TCountry.cnRwanda:
                    {
                        SD.InitializationApiClient = new LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient.InitializationApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CodeApiClient = new LordeRio.Infrastructure.Services.ApiClients.CodeApiClient.CodeApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CustomersApiClient = new LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient.CustomersApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.NoticesApiClient = new LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient.NoticesApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemClassApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient.ItemClassApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient.ItemsApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.BranchesApiClient = new LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient.BranchesApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ImportsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient.ImportsApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsSaleApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient.TransactionsSaleApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsPurchaseApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient.TransactionsPurchaseApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.StockApiClient = new LordeRio.Infrastructure.Services.ApiClients.StockApiClient.StockApiClientRW(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        TaxTypeCodes.InitCodes(TCountry.cnRwanda);
                        break;
                    }
                case TCountry.cnZambia:
                    {
                        SD.InitializationApiClient = new LordeRio.Infrastructure.Services.ApiClients.InitializationApiClient.InitializationApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CodeApiClient = new LordeRio.Infrastructure.Services.ApiClients.CodeApiClient.CodeApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.CustomersApiClient = new LordeRio.Infrastructure.Services.ApiClients.CustomersApiClient.CustomersApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.NoticesApiClient = new LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient.NoticesApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemClassApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemClassApiClient.ItemClassApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ItemsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ItemsApiClient.ItemsApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.BranchesApiClient = new LordeRio.Infrastructure.Services.ApiClients.BranchesApiClient.BranchesApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.ImportsApiClient = new LordeRio.Infrastructure.Services.ApiClients.ImportsApiClient.ImportsApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsSaleApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsSaleApiClient.TransactionsSaleApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.TransactionsPurchaseApiClient = new LordeRio.Infrastructure.Services.ApiClients.TransactionsPurchaseApiClient.TransactionsPurchaseApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        SD.StockApiClient = new LordeRio.Infrastructure.Services.ApiClients.StockApiClient.StockApiClientZM(new HttpApiService(new HttpClient()),
                            new JsonSerializerService(),
                            SD.BaseUrl);
                        TaxTypeCodes.InitCodes(TCountry.cnZambia);
                        break;
                    }
                // Any other country stops here with a message naming it, before any request is
                // made.
                default:
                    {
                        ServerMessage = $"Unsupported country: {SD.Country}";
                        return false;
                    }
            }

            // Any exception thrown while the request is sent or awaited becomes a false result,
            // with the exception's message in ServerMessage.
            try
            {
                // Sends the three identifying options, TIN, branch and device serial number, to
                // the initialization client of the selected country.
                var responseInit = await SD.InitializationApiClient.SelectInitInfoAsync(new InitInfoRequest
                {
                    Tin = serverSectionConfig.StringOption1,
                    BranchId = serverSectionConfig.StringOption2,
                    DvcSrlNo = serverSectionConfig.StringOption3
                });

                // Only result codes 000 and 902 are accepted. A null response makes both
                // comparisons false and falls to the error branch, where the code and message
                // print as empty text.
                if (responseInit?.ResultCode == "000" || responseInit?.ResultCode == "902")
                {
                    // The identity values are copied onto SD only after acceptance, so a rejected
                    // device leaves any earlier values in place.
                    SD.BranchID = serverSectionConfig.StringOption2;
                    SD.TIN = serverSectionConfig.StringOption1;
                    SD.DeviceSeiralNo = serverSectionConfig.StringOption3;
                    return true;
                }
                else
                {
                    ServerMessage = $"Initialization response({responseInit?.ResultCode}): {responseInit?.ResultMessage}";
                    return false;
                }
            }
            catch (Exception ex)
            {
                ServerMessage = $"Error during initialization: {ex.Message}";
                return false;
            }
        }

        /// <summary>
        /// Returns the fixed type name, which AddKeyToTranslateManager uses as its
        /// translation-manager key.
        /// </summary>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
    }
}
