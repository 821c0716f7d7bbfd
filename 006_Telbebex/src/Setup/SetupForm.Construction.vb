' Builds the setup dialog. The parameterised constructor creates print, display and scale device
' managers for the configured country and shows their settings in the property grid. It stores the
' passed configuration and databases, maps the permission code to an access level and decides
' restricted mode. It then stacks the settings group boxes at one point, loads active users from
' the replication database and fills the option tree. Next it hooks change tracking on combo and
' text boxes inside group boxes and fills the combos, user items and user settings. Dispose
' releases the designer components and the users dataset.
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Controls
Imports Telbebex.Data
Imports Telbebex.DeviceManagerSettings
Imports Telbebex.Resources

Namespace Setup
Partial Public Class SetupForm
    Inherits Controls.MIForm

#Region "Variables & Constants & Enums"
    Private m_restrictedMode As Boolean = False
    Private m_themes As ArrayList = New ArrayList
    ''' <summary>
    ''' Access level set from the permission string in the constructor; stays 0 when the
    ''' parameterless constructor is used.
    ''' </summary>
    Private m_dbperm As TDBAccessType = 0
    Private oldSelectedUser As Integer = 0
    Protected dsUsers As New DataSet("Users")
    Private formLoaded As Boolean = False
    Private changingUser As Boolean = False
    Private FillingUsers As Boolean = False
    Dim DefaultConnectionDictionary As New Dictionary(Of Database.DatabaseTypes, String)
#End Region

#Region "User-defined procedures"

    Private oldSelectedIndex As Integer = -1
    Private componentsChanging As Boolean = False
    Private m_EmailBindingSource As New BindingSource


#End Region

#Region "Constructors"
    ''' <summary>
    ''' Конструктор без параметри, заради проблем с дизайнера
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Designer path: only the controls and the clone menu are set up, and no configuration,
        ' databases or device managers are loaded.
        Call MyBase.New()
        InitializeComponent()
        lvUsersAndGroups.ContextMenu = cmClone
    End Sub
    Public Sub New(ByRef currentConfig As Configuration, ByVal dbAppl As Database, ByVal dbRepl As Database, ByVal PermissionsString As String, ByVal UserLevel As Integer)
        MyBase.New()

        InitializeComponent()

        Width = 600
        Height = 640
        SetMDIStatus(Dictionary.GetResource("strLoadConfigurations"))

        ' The country comes from the configuration through GetDeviceManagerCountryID, and the same
        ' value is passed to all three managers and to m_setup.
        RegisterDeviceManagerDLL()
        Dim tempCountry As DeviceManagerSettings.CommonEnums.TCountry = CType(GetDeviceManagerCountryID(currentConfig.Country), DeviceManagerSettings.CommonEnums.TCountry)
        '21.01.2015 - Инициализирането на устройствата по-рано (тоест в главата на Setup-а) се оказа причината да не работи принтера от Setup-а при отворена търговската програма.
        printManager = New PrintersDeviceManager(tempCountry)
        displayManager = New DisplayDeviceManager(tempCountry)
        scaleManager = New ScaleDeviceManager(tempCountry)
        ' True only when all three managers have a driver; one missing driver makes it False.
        isDeviceManagerDriverLoaded = printManager.Driver IsNot Nothing AndAlso _
                displayManager.Driver IsNot Nothing AndAlso scaleManager.Driver IsNot Nothing
        ' An existing m_setup is kept, and only its country is overwritten.
        If m_setup Is Nothing Then
            m_setup = New DeviceManagerSetup()
        End If
        m_setup.Settings.Country = tempCountry
        m_settings = New DeviceManagerSettings.Settings(printManager, displayManager, scaleManager)
        pgSettings.SelectedObject = m_settings

        config = currentConfig
        ' Values captured before any edits on the form, together with oldWorkMethod and
        ' oldVatPriceValue at the end of the constructor.
        oldMustLogAdvancedData = config.MustLogAdvancedData
        oldPrintZeroPay = config.PrintZeroPayment

        lvUsersAndGroups.ContextMenu = cmClone

        Me.dbApplication = dbAppl
        Me.dbReplication = dbRepl
        ' Exact string match: for example "0002" gives Supervisor, while "2" or "0004" falls to
        ' None.
        Select Case PermissionsString
            Case "0001"
                m_dbperm = TDBAccessType.Administrator
            Case "0002"
                m_dbperm = TDBAccessType.Supervisor
            Case "0003"
                m_dbperm = TDBAccessType.User
            Case "0005"
                m_dbperm = TDBAccessType.ReadOnly
            Case Else
                m_dbperm = TDBAccessType.None
        End Select

        ' Levels 0 and 1 restrict the form, and 2 and above keep full mode; device and
        ' configuration setup above run either way.
        If UserLevel < 2 Then 'Not Administrator or Supervizor
            m_restrictedMode = True
        End If
        'to not bother with absolute coordinates.
        gbKernelSettings.Location = New Point(174, 17)
        ' All eight group boxes share the location of gbKernelSettings, so they sit on top of each
        ' other at (174, 17).
        gbOperationSettings.Location = gbKernelSettings.Location
        gbVisualSettings.Location = gbKernelSettings.Location
        gbPrint.Location = gbKernelSettings.Location
        gbSpecialSettings.Location = gbKernelSettings.Location
        gbDatabase.Location = gbKernelSettings.Location
        gbOthers.Location = gbKernelSettings.Location
        gbDeviceManager.Location = gbKernelSettings.Location


        'load users from the replication database.

        dsUsers = dbReplication.ExecuteDataset("SELECT * FROM users WHERE Deleted=0 ORDER BY IsVeryUsed DESC, Name", "users")

        'load the treeview from resource.
        FillOptionsTreeView()
        'track changes of the option items in the groupboxes.
        For Each ctrl As Windows.Forms.Control In Me.Controls
            ' Only direct children of top-level group boxes are hooked, so controls nested deeper
            ' or outside a group box do not reach OnSettingsCombosChange.
            If TypeOf ctrl Is MIGroupBox Then
                For Each subCtrl As Windows.Forms.Control In ctrl.Controls
                    If TypeOf subCtrl Is Controls.MIComboBox Then
                        AddHandler CType(subCtrl, Controls.MIComboBox).SelectedIndexChanged, AddressOf OnSettingsCombosChange
                    End If
                    ' Text boxes reuse the combo handler, so both kinds of edit go through the
                    ' same change tracking.
                    If TypeOf subCtrl Is Controls.MITextBox Then
                        AddHandler CType(subCtrl, Controls.MITextBox).TextChanged, AddressOf OnSettingsCombosChange
                    End If
                Next
            End If
        Next

        ' Runs after the handlers are attached, so any selection or text change made while filling
        ' also reaches OnSettingsCombosChange.
        FillCombos()
        FillUserItems()
        LoadUserConfigSettings()

        CreateContextMenu()
        CreateColumnsContextMenu()

        oldWorkMethod = config.WorkMethod
        oldVatPriceValue = config.VATPrice
    End Sub
#End Region

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        'dispose of components.
        If disposing AndAlso Not components Is Nothing Then
            ' The users dataset is disposed only inside this branch, so disposing must be True and
            ' components must exist.
            components.Dispose()

            'Dispose of the dataset.
            If dsUsers IsNot Nothing Then dsUsers.Dispose()
        End If

        ' The base class is disposed on both paths, whatever the branch above did.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
