/*
 * Defines the device server that hosts the import and export jobs. The constructor fills the
 * server settings and registers services so that a schedules manager calls
 * Program.ImportInWarehousePro and Program.ExportToValrolia. It then resolves the managers it
 * keeps. Initialize loads the user table once and lays out the settings. StartWorking and
 * StopWorking start and stop the scheduler after the base class does its part. Program is
 * registered as transient, so each scheduled callback resolves a new Program.
 */
using EldaZo.Application;
using Microsoft.Extensions.DependencyInjection;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers.Wrappers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;

namespace EldaZo.Startup
{
    public class EldaZo : DeviceServer
    {
        /// <summary>
        /// Returned by ToString, so this is the text shown for the server wherever the object is
        /// turned into a string.
        /// </summary>
        public const string SERVER_TYPE_NAME = "Import/Export EDI MARS (Valrolia)";

        private readonly ITranslateManager _translateManager;
        private readonly IServerLogManager _serverLogManager;

        /// <summary>
        /// Static, so the user list is loaded once and shared by all instances. It stays null until
        /// a query succeeds.
        /// </summary>
        private static DataTable dtUsers;
        private readonly ISchedulesManager _schedulesManager;

        public EldaZo()
        {
            // initialize server config properties
            ServerTypeID = 381;
            LicenseRequired = true;
            ExtendedLicenseRequired = true;
            SupportedInterfaces = new List<Interfaces>() { Interfaces.EldaZo };

            // initialize server with Extended Version from Class
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();

            // Registration must finish before the GetService calls below, because the factory
            // builds its provider from this stored collection. The schedules manager gets two
            // entries, import first and then export, and each pairs a callback with
            // ExecuteType.ExecuteFirstTime. Each callback resolves Program from the provider that
            // built the schedules manager, so every run gets a fresh Program.
            ServiceProviderFactory.CreateServiceProvider(new ServiceCollection()
                .AddWrapperServices(this)
                .AddSingleton<ISchedulesManager>(s => new SchedulesManager(this, (_ => s.GetRequiredService<Program>().ImportInWarehousePro(), ExecuteType.ExecuteFirstTime),
                    (_ => s.GetRequiredService<Program>().ExportToValrolia(), ExecuteType.ExecuteFirstTime))).

                AddTransient(s => new Program(this, s.GetRequiredService<IServerLogManager>(), s.GetRequiredService<ITranslateManager>(), s.GetRequiredService<IActiveStateManager>())));

            // initialize server settings and start work threads
            _schedulesManager = ServiceProviderFactory.GetService<ISchedulesManager>();
            // Each GetService call builds its own provider, so these three services come from
            // separate provider builds.
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();
            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();

            TranslateResources();
        }

        /// <summary>
        /// Calls the base first, then fills dtUsers once with the users whose ID is above 1. If
        /// WHPro or its dbApp is null, the null-conditional leaves dtUsers null and the query is
        /// tried again on the next Initialize. The property layout then runs, and the log manager
        /// is switched to advanced mode.
        /// </summary>
        [DebuggerStepThrough]
        public override void Initialize()
        {
            // call base initialize
            base.Initialize();

            // get necessary tables for devices - only the first time
            if (dtUsers == null)
                dtUsers = GlobalData.WHPro?.dbApp?.ExecuteDataset("SELECT ID, Name FROM Users WHERE ID > 1").Tables[0];

            // Runs after dtUsers is loaded, because the user list view is built from it.
            SetPropertiesPositions();

            _serverLogManager.AdvancedMode = true;
        }

        private void SetPropertiesPositions()
        {
            // Positions start at 1 and rise with each pos++. The flags isSend and isGet are read
            // only here, from the StartType values current at this moment.
            var pos = 1;
            var isSend = StartTypeSendData != StartTypes.None;
            var isGet = StartTypeGetData != StartTypes.None;

            SetPropertyAttribute(nameof(ServerName), pos++, true, false);
            SetPropertyAttribute(nameof(ServerType), pos++, true, false); // 1. Server type
            SetPropertyAttribute(nameof(AutoStart), pos++, true, false); // 2. Auto start
            SetPropertyAttribute(nameof(SupportedInterfaces), pos++, true, false); // 3. Supported interface
            SetPropertyAttribute(nameof(StringOption1), pos++, true, false); // 4. ClientId
            _translateManager.AddDataToGlobalTranslateManager("StringOption1", "CLIENT_ID", "CLIENT_ID", "CLIENT_ID", "CLIENT_ID", "CLIENT_ID");
            SetPropertyAttribute(nameof(StringOption2), pos++, true, false); // 5. API Key
            _translateManager.AddDataToGlobalTranslateManager("StringOption2", "API_KEY", "API_KEY", "API_KEY", "API_KEY", "API_KEY");

            SetPropertyAttribute(nameof(StartTypeGetData), pos++, true, false); // 6. Import schedule
            // selection for "Regularly"
            SetPropertyAttribute(nameof(GetDataInterval), pos++, StartTypeGetData == StartTypes.RegularTime, false);
            // selection for "Only time" 
            SetPropertyAttribute(nameof(OnlyTimeToGetData), pos++, StartTypeGetData == StartTypes.OnlyTime, false);
            // selection for "Part time for 24h" 
            SetPropertyAttribute(nameof(TimeToGetData), pos++, StartTypeGetData == StartTypes.PartTime, false);

            SetPropertyAttribute(nameof(StartTypeSendData), pos++, true, false); // 6. Export schedule
            // selection for "Regularly"
            SetPropertyAttribute(nameof(SendDataInterval), pos++, StartTypeSendData == StartTypes.RegularTime, false);
            // selection for "Only time" 
            SetPropertyAttribute(nameof(OnlyTimeToSendData), pos++, StartTypeSendData == StartTypes.OnlyTime, false);
            // selection for "Part time for 24h" 
            SetPropertyAttribute(nameof(TimeToSendData), pos++, StartTypeSendData == StartTypes.PartTime, false);

            // Uses pos without incrementing it, so AlternativeUnload and StartDate share a
            // position. Counting from 1, both get 15, EndDate gets 16 and BoolOption1 ends at 21.
            SetPropertyAttribute(nameof(AlternativeUnload), pos, isSend, false);
            _translateManager.AddDataToGlobalTranslateManager("AlternativeUnload", "Automatic mode", "Автоматичен режим", "Автоматический режим", "Automatic mode", "Automatic mode");
            // The flag is true only when automatic mode is off and an export schedule is chosen.
            SetPropertyAttribute(nameof(StartDate), pos++, !AlternativeUnload && isSend, false); // 7. Start date automatic/single mode
            SetPropertyAttribute(nameof(EndDate), pos++, !AlternativeUnload && isSend, false); // 8. End date automatic/single mode
            // These import-side settings get a true flag only when an import schedule is chosen.
            SetPropertyAttribute(nameof(ServerObject), pos++, isGet, false); // 9. Object combobox
            _translateManager.AddDataToGlobalTranslateManager("ServerObject", "Object for operation", "Обект за операция", "Объект по умолчанию", "Object for operation", "Object for operation");
            SetPropertyAttribute(nameof(GoodsGroup), pos++, isGet, false); // 10. GoodsGroup
            _translateManager.AddDataToGlobalTranslateManager("GoodsGroup", "Group for new items", "Група за нови стоки", "Группа для новых товаров", "Group for new items", "Group for new items");
            SetPropertyAttribute(nameof(OptionList), pos++, isGet, false); // 11. User combobox
            _translateManager.AddDataToGlobalTranslateManager("OptionList", "User for operation", "Потребител за операция", "Пользователь для операции", "User for operation", "User for operation");
            SetPropertyAttribute(nameof(BoolOption0), pos++, isGet, false); // 12. Retry to import invoices
            _translateManager.AddDataToGlobalTranslateManager("BoolOption0", "Retry to import confirmed invoices", "Повторно сваляне на потвърдени фактури", "Повторная загрузка подтвержденных фактур", "Retry to import confirmed invoices", "Retry to import confirmed invoices");
            SetPropertyAttribute(nameof(BoolOption1), pos++, isGet, false); // 13. Replace existing item name
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1", "Replace existing item name", "Замяна на имена на стоки", "Заменить существующее наименование", "Replace existing item name", "Replace existing item name");

            var lsw = new ListView()
            {
                MultiSelect = false,
                Scrollable = true,
                Height = 120,
                View = System.Windows.Forms.View.List
            };

            GlobalData.WHProInit(true);

            // Without a user table the list view stays empty. Otherwise each row adds an item
            // keyed by user ID, with the trimmed name as its text and image index 0.
            if (dtUsers != null)
                foreach (DataRow row in dtUsers.Rows)
                {
                    lsw.Items.Add(row["ID"].ToString(), row["Name"].ToString().Trim(),
                        0);
                }

            // Assigned after filling, so the shared option list holds the complete set of users.
            GlobalData.ListViewOption = lsw;
        }

        private void TranslateResources()
        {

        }

        /// <summary>
        /// The base start runs first and then the scheduler thread starts, so scheduled jobs begin
        /// only after the server itself is working.
        /// </summary>
        public override void StartWorking()
        {
            // call base StartWorking
            base.StartWorking();

            // start scheduler
            _schedulesManager.StartThread(1000, true);
        }

        /// <summary>
        /// Mirrors StartWorking: the base stop runs before the scheduler thread is stopped.
        /// </summary>
        public override void StopWorking()
        {
            // call base StopWorking
            base.StopWorking();

            // stop scheduler
            _schedulesManager.StopThread();
        }

        [DebuggerStepThrough]
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
    }
}
