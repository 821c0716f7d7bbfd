/*
 * Hosts Listener inside the DeviceServer framework. The constructor wires its services through
 * ServiceProviderFactory. Initialize derives the organization-form and read-only flags and orders
 * the settings grid. StartWorking validates the settings in Prepare, builds CRPTClient,
 * CRPTContext and Listener, and starts the listener. Listener states are mirrored into
 * ServerActiveState, and STOPPED triggers StopWorking. Settings come from the base option
 * properties: StringOption0 thumbprint, StringOption1 register token, StringOption2 INN,
 * StringOption3 KPP, StringOption4 FIAS code, StringOption5 TCP port, BoolOption1 read-only mode
 * and OptionList1 organization form.
 */
using Microsoft.Extensions.DependencyInjection;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;
using System;
using System.Reflection;
using System.Windows.Forms;
using WarehouseProCRPTConnector.Client;
using WarehouseProCRPTConnector.Context;
using WarehouseProCRPTConnector.Helpers;

namespace WarehouseProCRPTConnector
{
    public class WarehouseProCRPTConnector : DeviceServer
    {
        public const string SERVER_TYPE_NAME = @"WarehousePro CRPT Connector";

        private readonly ITranslateManager _translateManager;
        private readonly IServerLogManager _serverLogManager;

        private Listener m_listener;
        /// <summary>
        /// Set in Initialize from OptionList1; both stay false when it is null or matches neither
        /// label.
        /// </summary>
        private bool _isCompany;
        private bool _isSole;
        private bool _isReadOnly;
        /// <summary>
        /// ServiceProviderFactory is static, so each new instance replaces the collection
        /// registered by earlier ones. This instance resolves its log and translate managers
        /// immediately, so they come from its own collection.
        /// </summary>
        public WarehouseProCRPTConnector() : base()
        {
            ServerTypeID = 391;
            LicenseRequired = true;
            ExtendedLicenseRequired = false;
            WarehouseRequired = false;
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();

            ServiceProviderFactory.CreateServiceProvider(new ServiceCollection().AddWrapperServices(this));

            _serverLogManager = ServiceProviderFactory.GetService<IServerLogManager>();
            _translateManager = ServiceProviderFactory.GetService<ITranslateManager>();
        }

        public override void Initialize()
        {
            base.Initialize();
            // TrimEnd lets a value such as "Юрлицо;" still match the label.
            _isCompany = OptionList1?.TrimEnd(';') == "Юрлицо";
            _isSole = OptionList1?.TrimEnd(';')  == "Индивидуальный предприниматель";
            // Must run after the two flags are set, because it uses them to configure
            // StringOption3 and StringOption4.
            SetPropertiesPositions();
            // These item texts must equal the strings compared above exactly, or neither flag is
            // ever set.
            GlobalData.ListViewOption1 = new ListView
            {
                Items = { "Юрлицо", "Индивидуальный предприниматель" },
                CheckBoxes = false,
                MultiSelect = false,
                Scrollable = true,
                Height = 200,
                View = View.List
            };

            _isReadOnly = BoolOption1;
        }

        /// <summary>
        /// Orders twelve settings, numbered by pos from ServerName at 1 to StringOption4 at 12, and
        /// registers each label with the same text for every language. The third argument depends
        /// on the flags. In read-only mode StringOption0, OptionList1 and StringOption2 get false.
        /// StringOption3 is true only for a company and StringOption4 only for a sole proprietor,
        /// both when not read-only.
        /// </summary>
        private void SetPropertiesPositions()
        {
            int pos = 1;
            SetPropertyAttribute("ServerName", pos++, true, true);
            SetPropertyAttribute("ServerType", pos++, true, false);
            SetPropertyAttribute("AutoStart", pos++, true, false);
            SetPropertyAttribute("Enabled", pos++, true, false);
            SetPropertyAttribute("StringOption5", pos++, true, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption5",
                "TCP Порт",
                "TCP Порт", "TCP Порт", "TCP Порт", "TCP Порт");
            SetPropertyAttribute("BoolOption1", pos++, true, false);
            _translateManager.AddDataToGlobalTranslateManager("BoolOption1",
                "Режим работы - только чтение",
                "Режим работы - только чтение", "Режим работы - только чтение", "Режим работы - только чтение", "Режим работы - только чтение");

            // Read here because Initialize calls this method before its own assignment of
            // _isReadOnly.
            _isReadOnly = BoolOption1;

            SetPropertyAttribute("StringOption0", pos++, !_isReadOnly, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption0",
                "Отпечаток сертификата (thumbprint)",
                "Отпечаток сертификата (thumbprint)", "Отпечаток сертификата (thumbprint)", "Отпечаток сертификата (thumbprint)", "Отпечаток сертификата (thumbprint)");
            SetPropertyAttribute("StringOption1", pos++, true, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption1",
                "Токен контрольно-кассовой техники",
                "Токен контрольно-кассовой техники", "Токен контрольно-кассовой техники", "Токен контрольно-кассовой техники", "Токен контрольно-кассовой техники");
            SetPropertyAttribute("OptionList1", pos++, !_isReadOnly, false);
            _translateManager.AddDataToGlobalTranslateManager("OptionList1",
                "Форма организации",
                "Форма организации", "Форма организации", "Форма организации", "Форма организации");
            SetPropertyAttribute("StringOption2", pos++, !_isReadOnly, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption2",
                "ИНН",
                "ИНН", "ИНН", "ИНН", "ИНН");
            // For a company that is not read-only, StringOption3 gets true and StringOption4 gets
            // false.
            SetPropertyAttribute("StringOption3", pos++, !_isReadOnly && _isCompany, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption3",
                "КПП торговой точки",
                "КПП торговой точки", "КПП торговой точки", "КПП торговой точки", "КПП торговой точки");
            SetPropertyAttribute("StringOption4", pos++, !_isReadOnly && _isSole, false);
            _translateManager.AddDataToGlobalTranslateManager("StringOption4",
                "Код ФИАС",
                "Код ФИАС", "Код ФИАС", "Код ФИАС", "Код ФИАС");
        }

        /// <summary>
        /// Returns early if already started or if Prepare rejects the settings. The state set to
        /// NONE is then overwritten through Listener_OnStatusChanged when StartAsync raises
        /// RUNNING.
        /// </summary>
        public override void StartWorking()
        {
            if (Started)
                return;
            if (!Prepare())
                return;
            base.StartWorking();
            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.RUNNING;
            Started = true;
            Active = true;
            ServerActiveState = TelbebexUtilityCenter.ServerActiveState.NONE;
            StartListener();
        }
        /// <summary>
        /// Unsubscribes before Stop because Stop raises STOPPED, and the handler would otherwise
        /// call StopWorking again on every pass. Exceptions are logged and not rethrown.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (m_listener != null)
                {
                    m_listener.OnStatusChanged -= Listener_OnStatusChanged;
                    m_listener.Stop();
                }
                Active = false;
                Started = false;
                base.StopWorking();
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, "StopWorking");
            }
            catch (Exception ex)
            {
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex);
            }
        }

        public override void Init()
        {
            base.Init();
        }


        /// <summary>
        /// Validation is skipped in read-only mode or when ServerName contains "debug" in any case.
        /// Otherwise, a given thumbprint must load, while an empty one only logs a warning. INN is
        /// always required, KPP only for a company and the FIAS code only for a sole proprietor. On
        /// any failure it returns false and builds no new listener.
        /// </summary>
        private bool Prepare()
        {

            if (!_isReadOnly && !ServerName.ToLower().Contains("debug"))
            {
                if (!string.IsNullOrEmpty(StringOption0))
                {
                    if (!TryGetCertificate(StringOption0))
                    {
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, $@"Сертификат по отпечатку {StringOption0} не найден или произошла ошибка с его инициализацией!", false);
                        return false;
                    }
                }
                else
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Warning, $@"Сертификат не указан. Режим работы - только для чтения сроков годности", false);
                }
                if(string.IsNullOrEmpty(StringOption2))
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, $@"ИНН не заполнен", false);
                    return false;
                }
                if (_isCompany && string.IsNullOrEmpty(StringOption3))
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, $@"КПП не заполнен", false);
                    return false;
                }
                if (_isSole && string.IsNullOrEmpty(StringOption4))
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, $@"Код ФИАС не заполнен", false);
                    return false;
                }
            }

            // A failed parse leaves port at 0, so "abc" and "70000" both fall back to 8082.
            int.TryParse(StringOption5, out int port);
            if (port == 0 || port > 65535)
            {
                port = 8082;
            }

            // Builds a fresh client, context and listener on each start. The client gets the
            // register token, company flag, INN, KPP, FIAS code and the base HTTPAddress, and the
            // context gets the same "debug" name check used above.
            m_listener = new Listener(_serverLogManager, new CRPTContext(_serverLogManager, ServerName.ToLower().Contains("debug"), new CRPTClient(_serverLogManager, StringOption1, _isCompany, StringOption2, StringOption3, StringOption4) { Address = HTTPAddress }), port);
            m_listener.UseHttps = false;
            return true;
        }

        /// <summary>
        /// Subscribes before StartAsync so that the RUNNING event it raises reaches the handler. A
        /// start failure, such as a port that cannot be bound, stops the server and then logs the
        /// exception.
        /// </summary>
        private void StartListener()
        {
            try
            {
                m_listener.OnStatusChanged += Listener_OnStatusChanged;
                this.m_listener.StartAsync();
            }
            catch (Exception ex)
            {
                StopWorking();
                _serverLogManager.WriteException(ex, false);
            }
        }

        /// <summary>
        /// Mirrors every listener state into ServerActiveState; STOPPED also shuts the whole server
        /// down through StopWorking.
        /// </summary>
        private void Listener_OnStatusChanged(object sender, Events.StatusChangedEventArgs e)
        {
            this.ServerActiveState = e.State;
            if (e.State == TelbebexUtilityCenter.ServerActiveState.STOPPED)
            {
                StopWorking();
            }
        }
        /// <summary>
        /// Returns false for a null or empty thumbprint without touching X509. Otherwise it removes
        /// left-to-right and right-to-left marks and spaces, so "AB CD" becomes "ABCD", then loads
        /// the certificate and reports X509.Loaded.
        /// </summary>
        internal bool TryGetCertificate(string thumbprint)
        {
            if (string.IsNullOrEmpty(thumbprint))
            {
                return false;
            }
            X509.ThumbPrint = thumbprint.Replace("\u200E", string.Empty).Replace("\u200F", string.Empty).Replace(" ", string.Empty);
            X509.Load();
            return X509.Loaded;
        }
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
    }
}
