/*
 * Hosts an invoice-exchange module as a DeviceServer. The constructor registers this instance with
 * the static SessionDataManagerFacade, loads labels keyed by ToString() and fills a shared list
 * view from the Partners table. StartWorking copies the stored config section into the facade,
 * shows a modal login window and, on success, opens one modeless manager window whose reference
 * lives in the facade. Stopping, application exit or closing that window clears the Active/Started
 * flags and copies the facade's credential and certificate settings back into the same config
 * section before saving it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Windows.Forms;
using System.Windows.Threading;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;
using PropertyAttributes = TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.UserControls;

namespace InvoiceKazakhstan
{
  public class Invoice_Kazakhstan : DeviceServer
  {
    #region --------------- Constants -------------
    /// <summary>
    /// String constant for identifying the device server type
    /// </summary>
    public const string SERVER_TYPE_NAME = "InvoiceKazakhstan";
    #endregion
    #region --------------- Public fields -------------
    public string XmlDatabaseFolder;
    #endregion
    #region --------------- Private fields -------------
    /// <summary>
    /// Timer for startup sending of data
    /// </summary>
    private System.Windows.Forms.Timer SendDataTimer;
    /// <summary>
    /// Timer for startup reading of data
    /// </summary>
    private System.Windows.Forms.Timer GetDataTimer;
    /// <summary>
    /// Timer for terminating the startup threads
    /// </summary>
    private System.Windows.Forms.Timer ThreadTimer;
    /// <summary>
    /// Indicates if we are busy
    /// </summary>
    private bool deviceBusy;
    /// <summary>
    /// Backed by the static SessionDataManagerFacade.test, so every instance shares one window
    /// reference. A non-null value means a manager window is open, and StartWorking then refuses to
    /// start again.
    /// </summary>
    public UserControls.InvoiceKZManagerWindow test { get { return SessionDataManagerFacade.test; } set { SessionDataManagerFacade.test = value; } }
    /// <summary>
    /// Captures the dispatcher of the thread that constructs the server. StopWorking and
    /// Application_ApplicationExit run their work through it, so the WPF window is touched on that
    /// thread.
    /// </summary>
    readonly Dispatcher dispatcher = Dispatcher.CurrentDispatcher;

    #endregion

    #region --------------- Constructors --------------
    /// <summary>
    /// Constructor
    /// </summary>
    public Invoice_Kazakhstan()
    {
      ServerTypeID = 378;

      // This is a static registration, so the facade sees the most recently constructed instance.
      SessionDataManagerFacade.server = this;

      _AutoStart = true; // If true connection can be immediately started
      _Clients = true; // If true a list of PC connected to this device is displayed only for network devices
      _Enabled = true; // If true setting can be changed
      _Interface = true; // If true there is an interface
      _ServerId = true;
      _ServerName = true;
      _ServerType = true;
      _Started = true;

      _TimeToSendData = true;
      _SendDataInterval = true;
      _GetDataInterval = true;

      _GlobalExchangeFolder = false;
      _FTPServerAddress = false;
      _FTPServerPort = false;
      _HTTPAddress = false;
      _HTTPPort = false;
      _UserLogin = true;
      _UserPassword = true;
      _MailTo = true;
      _MailFrom = true;


      LicenseRequired = true;
      ExtendedLicenseRequired = false;
      MultiDevice = false;
      // Password0 and Password1 are enabled while Password2 and StringOption3 stay off. Translate
      // still labels Password2 and StringOption3, and StartExchange and StopWorking still read and
      // write them.
      _Password0 = true;
      _Password1 = true;
      _Password2 = false;
      _Password3 = false;
      _ServerObject = false;
      _OptionList = false;
      _OptionList1 = true;
      _OptionList2 = false;
      _OptionList3 = false;
      _StringOption1 = false;
      _StringOption2 = true;
      _StringOption3 = false;
      _DocumentType = false;

      // The database layer is initialized before FillComboBoxes, which queries
      // GlobalData.WHPro.dbApp.
      GlobalData.WHProInit(true);
      Translate();
      FillComboBoxes();
      {
        // AssemblyName.ToString() gives the full display name (name, version, culture and public
        // key token), not only the version number.
        AssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().ToString();
      }
    }
    #endregion

    #region --------------- Public methods -------------
    /// <summary>
    /// Initialization
    /// </summary>
    public override void Initialize()
    {
      // Base attributes are built first. The entries added after it make OptionList1,
      // StringOption1, Password0, StringOption2 and Password1 browsable and editable.
      base.Initialize();
      PropertyAttributes attributes0 = new PropertyAttributes("OptionList1");
      attributes0.Order = 3000;
      attributes0.IsBrowsable = true;
      attributes0.IsReadOnly = false;
      AttributesList.Add(attributes0);

      PropertyAttributes attributes = new PropertyAttributes("StringOption1");
      // The Order values are StringOption1 2000, Password0 2001, StringOption2 2002, Password1
      // 2003 and OptionList1 3000. The four login fields form one consecutive block, and the
      // partner choice is numbered after them.
      attributes.Order = 2000;
      attributes.IsBrowsable = true;
      attributes.IsReadOnly = false;
      AttributesList.Add(attributes);

      PropertyAttributes attributes389 = new PropertyAttributes("Password0");
      attributes389.Order = 2001;
      attributes389.IsBrowsable = true;
      attributes389.IsReadOnly = false;
      AttributesList.Add(attributes389);

      PropertyAttributes attributes3 = new PropertyAttributes("StringOption2");
      attributes3.Order = 2002;
      attributes3.IsBrowsable = true;
      attributes3.IsReadOnly = false;
      AttributesList.Add(attributes3);

      PropertyAttributes attributes4 = new PropertyAttributes("Password1");
      attributes4.Order = 2003;
      attributes4.IsBrowsable = true;
      attributes4.IsReadOnly = false;
      AttributesList.Add(attributes4);
    }
    #endregion
    #region --------------- Private methods -------------

    /// <summary>
    /// Translate global strings
    /// </summary>
    private void Translate()
    {
      base.Initialize();



      // Tables are indexed by ToString(), which returns SERVER_TYPE_NAME. Every key is removed
      // from all five language tables before the Add calls below, so those calls do not meet a key
      // that is already present, for example when a second instance is constructed.
      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList1");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("OptionList1");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("OptionList1");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("OptionList1");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("OptionList1");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption1");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("StringOption1");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("StringOption1");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("StringOption1");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("StringOption1");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption2");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("StringOption2");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("StringOption2");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("StringOption2");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("StringOption2");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption3");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("StringOption3");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("StringOption3");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("StringOption3");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("StringOption3");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("Password0");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("Password0");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("Password0");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("Password0");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("Password0");
      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("Password1");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("Password1");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("Password1");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("Password1");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("Password1");
      GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("Password2");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Remove("Password2");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Remove("Password2");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Remove("Password2");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Remove("Password2");

      // Every language table receives the same Russian text for each key, so these labels do not
      // change with the selected language.
      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("Password2", "Пароль от ключа для цифровой подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("Password2", "Пароль от ключа для цифровой подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("Password2", "Пароль от ключа для цифровой подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("Password2", "Пароль от ключа для цифровой подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("Password2", "Пароль от ключа для цифровой подписи");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("Password1", "Пароль от электронного ключа");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("Password1", "Пароль от электронного ключа");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("Password1", "Пароль от электронного ключа");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("Password1", "Пароль от электронного ключа");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("Password1", "Пароль от электронного ключа");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("Password0", "Пароль для авторизации в ИС ЭСФ");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("Password0", "Пароль для авторизации в ИС ЭСФ");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("Password0", "Пароль для авторизации в ИС ЭСФ");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("Password0", "Пароль для авторизации в ИС ЭСФ");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("Password0", "Пароль для авторизации в ИС ЭСФ");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption1", "ИИН/БИН");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("StringOption1", "ИИН/БИН");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("StringOption1", "ИИН/БИН");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("StringOption1", "ИИН/БИН");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("StringOption1", "ИИН/БИН");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption2", "Путь к электронному ключу");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("StringOption2", "Путь к электронному ключу");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("StringOption2", "Путь к электронному ключу");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("StringOption2", "Путь к электронному ключу");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("StringOption2", "Путь к электронному ключу");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption3", "Путь к электронному ключу подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("StringOption3", "Путь к электронному ключу подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("StringOption3", "Путь к электронному ключу подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("StringOption3", "Путь к электронному ключу подписи");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("StringOption3", "Путь к электронному ключу подписи");

      GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList1", "Имя партнера участвующего в розничной торговле");
      GlobalData.GlobalTranslateManager[this.ToString()].ru.Add("OptionList1", "Имя партнера участвующего в розничной торговле");
      GlobalData.GlobalTranslateManager[this.ToString()].en.Add("OptionList1", "Имя партнера участвующего в розничной торговле");
      GlobalData.GlobalTranslateManager[this.ToString()].ro.Add("OptionList1", "Имя партнера участвующего в розничной торговле");
      GlobalData.GlobalTranslateManager[this.ToString()].de.Add("OptionList1", "Имя партнера участвующего в розничной торговле");

    }

    /// <summary>
    /// Fill combo boxes
    /// </summary>
    private void FillComboBoxes()
    {
      // Builds a single-select list of partners. Each item's key is the partner ID as text, its
      // label is the trimmed company name and its image index is 0. An empty Partners table leaves
      // the list empty.
      ListView ListViewOption1 = new ListView();

      ListViewOption1.MultiSelect = false;
      ListViewOption1.Scrollable = true;
      ListViewOption1.Height = 120;
      ListViewOption1.View = System.Windows.Forms.View.List;

      DataSet dsPartners = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Company FROM Partners");
      foreach (DataRow row in dsPartners.Tables[0].Rows)
        ListViewOption1.Items.Add(row["ID"].ToString(), row["Company"].ToString().Trim(), 0);

      // Stored in GlobalData, where other code can reach the partner list.
      GlobalData.ListViewOption1 = ListViewOption1;

      ListView ListViewOption2 = new System.Windows.Forms.ListView();

      ListViewOption2.MultiSelect = false;
      ListViewOption2.Scrollable = true;
      ListViewOption2.Height = 120;
      ListViewOption2.View = System.Windows.Forms.View.List;

      // The filter ID > 1 leaves out users whose ID is 1 or lower.
      DataSet dsUsers = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Name FROM Users WHERE ID > 1");
      foreach (DataRow row in dsUsers.Tables[0].Rows)
        ListViewOption2.Items.Add(row["ID"].ToString(), row["Name"].ToString().Trim(), 0);
    }
    #endregion
    #region --------------- Server methods --------------
    /// <summary>
    /// Start working with device
    /// </summary>
    public override void StartWorking()
    {
      // A non-null shared window reference means a session is already open. The else branch only
      // reports that window's title.
      if (test == null)
      {
        // Unsubscribed again by StopWorking and OnWindowClosed.
        System.Windows.Forms.Application.ApplicationExit += Application_ApplicationExit;
        base.StartWorking();
        // The state stays Switching while the connection is prepared and becomes Normal only after
        // Prepare succeeds. Prepare returns true, so startup continues.
        ServerActiveState = ServerActiveState.Switching;
        InitializeConnection();

        if (!Prepare())
          return;

        Started = true;
        Active = true;
        ServerActiveState = ServerActiveState.Normal;


        // The callback accepts a server certificate only when the TLS check reported no policy
        // errors.
        ServicePointManager.ServerCertificateValidationCallback += (sender, certificate, chain, sslPolicyErrors) => { return sslPolicyErrors == SslPolicyErrors.None; };

        // StartExchange runs after Active and Started are set. A failed login there sets them back
        // to false and the state to InError.
        StartExchange();
      }
      else
        System.Windows.Forms.MessageBox.Show("Модуль уже запущен от имени: " + test.Title);
    }

    private void Application_ApplicationExit(object sender, EventArgs e)
    {
      // Invoke runs the block on the captured dispatcher thread and waits for it. Closing the
      // window raises Closed, whose handler OnWindowClosed saves the settings.
      dispatcher.Invoke(() =>
      {
        Active = false;
        Started = false;
        CloseWindow();
      });
    }
    private void CloseWindow()
    {
      // When the window is open, Close raises its Closed event. OnWindowClosed therefore runs and
      // clears test before this method clears it as well.
      if (test != null)
      {
        test.Close();
        test = null;
      }
    }

    /// <summary>
    /// Stop the operation with current device
    /// </summary>
    public override void StopWorking()
    {
      try
      {
        // The whole shutdown runs through the dispatcher. Any exception is logged and not
        // rethrown.
        dispatcher.Invoke(() =>
        {
          System.Windows.Forms.Application.ApplicationExit -= Application_ApplicationExit;
          Active = false;
          Started = false;
          base.StopWorking();
          CloseWindow();
          ServerSectionConfig section = (ServerSectionConfig)GlobalData.Config.GetSection(ServerId);
          // The session id is emptied, then the facade's current values go into the section using
          // the mapping StartExchange reads from. StringOption1/Password0 hold the login,
          // StringOption2/Password1 the auth certificate, StringOption3/Password2 the signing
          // certificate and OptionList1 the retail partner name.
          SessionDataManagerFacade.setSessionId("");
          section.StringOption1 = SessionDataManagerFacade.getUserTin();
          section.Password0 = SessionDataManagerFacade.getPassword();

          section.StringOption2 = SessionDataManagerFacade.getAuthCertificatePath();
          section.Password1 = SessionDataManagerFacade.getAuthCertificatePin();

          section.StringOption3 = SessionDataManagerFacade.getSignCertificatePath();
          section.Password2 = SessionDataManagerFacade.getSignCertificatePin();

          section.OptionList1 = SessionDataManagerFacade.GetRetailUserName();
          GlobalData.SectionManager.Save();
          Logger.RegisterMessage(this, "StopWorking");
        });
      }
      catch (Exception ex)
      {
        Logger.RegisterMessage(this, ex);
      }
    }

    /// <summary>
    /// Initialize server variables
    /// </summary>
    public override void Init()
    {
      base.Init();
    }

    /// <summary>
    /// Reinitializes the database layer, as the constructor also does.
    /// </summary>
    private void InitializeConnection()
    {
      GlobalData.WHProInit(true);
    }

    private void StartExchange()
    {
      // Seeds the facade from the saved section before the login window is created.
      ServerSectionConfig section = (ServerSectionConfig)GlobalData.Config.GetSection(ServerId);

      SessionDataManagerFacade.setUserTin(section.StringOption1);
      SessionDataManagerFacade.setUserPassword(section.Password0);

      SessionDataManagerFacade.setAuthCertPath(section.StringOption2);
      SessionDataManagerFacade.setAuthCertPin(section.Password1);

      SessionDataManagerFacade.setSignCertPath(section.StringOption3);
      SessionDataManagerFacade.setSignCertPin(section.Password2);

      SessionDataManagerFacade.SetRetailUserName(section.OptionList1);

      LoginWindow login = new LoginWindow();
      // The facade's OnWindowLoaded handler is attached before showing and detached at the end of
      // this method, whatever the login result.
      login.Loaded += SessionDataManagerFacade.OnWindowLoaded;
      // Lets a WPF window opened from this WinForms-hosted code receive keyboard input.
      System.Windows.Forms.Integration.ElementHost.EnableModelessKeyboardInterop(login);

      // ShowDialog returns bool?, and only true counts as success. False and null both take the
      // failure branch.
      if (login.ShowDialog() == true)
      {
        // Copies the facade's values back into the section and saves it before the manager window
        // opens. This includes any values set during login.
        section.StringOption1 = SessionDataManagerFacade.getUserTin();
        section.Password0 = SessionDataManagerFacade.getPassword();

        section.StringOption2 = SessionDataManagerFacade.getAuthCertificatePath();
        section.Password1 = SessionDataManagerFacade.getAuthCertificatePin();

        section.StringOption3 = SessionDataManagerFacade.getSignCertificatePath();
        section.Password2 = SessionDataManagerFacade.getSignCertificatePin();

        section.OptionList1 = SessionDataManagerFacade.GetRetailUserName();
        GlobalData.SectionManager.Save();

        try
        {
          // The manager window is modeless, so Show returns at once. The server keeps the
          // reference in the shared facade field, and OnWindowClosed handles the window's closing.
          test = new UserControls.InvoiceKZManagerWindow();
          test.Loaded += SessionDataManagerFacade.OnWindowLoaded;
          test.Closed += OnWindowClosed;
          System.Windows.Forms.Integration.ElementHost.EnableModelessKeyboardInterop(test);

          test.Show();

          // The title comes from the facade's seller name after Show. StartWorking shows this
          // title if a second start is attempted.
          test.Title = SessionDataManagerFacade.getUserSellerName();
        }
        catch
        {
          throw;
        }
      }
      else
      {
        System.Windows.Forms.MessageBox.Show("Авторизация не пройдена");
        // After a failed login the server is left inactive in the InError state, even though
        // StartWorking had already set it to Normal.
        this.Active = false;
        this.Started = false;
        this.ServerActiveState = ServerActiveState.InError;
      }

      login.Loaded -= SessionDataManagerFacade.OnWindowLoaded;
      login = null;
    }
    /// <summary>
    /// Does the same work as StopWorking, but without the dispatcher hop or the window close. It
    /// unhooks application exit, clears the flags, saves the facade's values to the section, then
    /// detaches itself and drops the shared window reference.
    /// </summary>
    private void OnWindowClosed(object sender, EventArgs e)
    {
      System.Windows.Forms.Application.ApplicationExit -= Application_ApplicationExit;
      Active = false;
      Started = false;
      base.StopWorking();
      ServerSectionConfig section = (ServerSectionConfig)GlobalData.Config.GetSection(ServerId);
      SessionDataManagerFacade.setSessionId("");
      section.StringOption1 = SessionDataManagerFacade.getUserTin();
      section.Password0 = SessionDataManagerFacade.getPassword();

      section.StringOption2 = SessionDataManagerFacade.getAuthCertificatePath();
      section.Password1 = SessionDataManagerFacade.getAuthCertificatePin();

      section.StringOption3 = SessionDataManagerFacade.getSignCertificatePath();
      section.Password2 = SessionDataManagerFacade.getSignCertificatePin();

      section.OptionList1 = SessionDataManagerFacade.GetRetailUserName();
      GlobalData.SectionManager.Save();
      Logger.RegisterMessage(this, "StopWorking");
      test.Closed -= OnWindowClosed;
      test= null;
    }

    /// <summary>
    /// Handle ticks from terminating operation
    /// </summary>
    private void ThreadTimerTick(object sender, EventArgs e)
    {
      // The timer is stopped while the check runs. If both timers' Tag values are true the server
      // stops; otherwise the timer restarts to check again on its next tick.
      ThreadTimer.Stop();

      if ((Boolean)SendDataTimer.Tag && (Boolean)GetDataTimer.Tag)
        StopWorking();
      else
        ThreadTimer.Start();
    }

    private bool Prepare()
    {
      return true;
    }

    /// <summary>
    /// Server type Id
    /// </summary>
    public override string ToString()
    {
      // This string is also the key Translate uses in GlobalTranslateManager.
      return SERVER_TYPE_NAME;
    }
    #endregion
  }
}
