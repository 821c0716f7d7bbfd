Imports System.Reflection
Imports System.Threading
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup

''' <summary>
''' The Settings dialog on a warehouse database (MS SQL through the stand-in on the test MariaDB),
''' driven under Xvfb as a user drives it: choosing pages and users, editing, clicking.
''' </summary>
Public Class SetupFormTests

    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    ''' <summary>
    ''' One folder holds the settings files of all of this class's tests.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "whpro-setup-" & Guid.NewGuid().ToString("N"))).FullName
    Private Shared ReadOnly Warehouse As String = "setupwh_" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' The warehouse is made once and shared by every test, so a test that writes configuration
    ''' rows removes them or leaves them as the next test expects.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            ' This configuration serves only to create the database and is not kept.
            NewConfiguration().CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
    End Sub

    ''' <summary>Settings in a file of their own that name the test warehouse.</summary>
    Private Shared Function NewConfiguration(Optional ByVal file As String = Nothing) As Configuration
        ' Without a file, each call gets a new file, so the tests' program settings do not mix;
        ' given a file, the settings are written there.
        Return New Configuration(If(file, Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".config"))) With {
            .DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Warehouse}
    End Function

    Private Shared Function OpenDatabase() As Database
        Return New Database(TestServer, "root", "telbebex", Warehouse, Database.DatabaseTypes.MSSQL)
    End Function

    ''' <summary>Opens the dialog as the settings program does and lets it load.</summary>
    Private Shared Function ShowForm(ByVal config As Configuration) As SetupForm
        ' Load comes before the form is built so the dialog starts from the settings stored in the
        ' database; the same connection is passed for both database arguments.
        Dim db As Database = DatabaseFactory.OpenDatabase(config)
        config.Load(db)
        Dim form As New SetupForm(config, db, db, "0001", 3)
        form.Show()
        ' DoEvents lets the form's load handlers run before the test looks at its controls.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' The search includes nested controls; a missing name fails with an index error.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Shows a settings page (tree node index) and clicks one of its buttons.</summary>
    Private Shared Sub Click(ByVal form As Form, ByVal page As Integer, ByVal button As String)
        Dim tree As TreeView = Find(Of TreeView)(form, "tvComponents")
        ' Each button sits on a page shown only when its node is selected, and PerformClick does
        ' nothing on a button that cannot be selected, so the page is chosen first.
        tree.SelectedNode = tree.Nodes(page)
        Application.DoEvents()
        Find(Of Button)(form, button).PerformClick()
        ' This lets the handlers started by the click finish before the caller checks the result.
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a button and answers the message boxes it shows; gives their texts.</summary>
    Private Shared Function ClickAndRead(ByVal form As Form, ByVal page As Integer, ByVal button As String) As String
        ' A message box blocks the UI thread inside PerformClick until it is closed, so another
        ' thread must read and close it.
        Dim texts As New List(Of String)
        Dim reader As New Thread(Sub()
                                     Try
                                         Do
                                             ' Any open form other than the dialog is taken for a
                                             ' message box.
                                             For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                                 ' Invoke runs the read and the close on the box's
                                                 ' own thread, as Windows Forms requires.
                                                 box.Invoke(Sub()
                                                                ' The message is read from the first child of the
                                                                ' box's first child.
                                                                texts.Add(box.Controls(0).Controls(0).Text)
                                                                box.Close()
                                                            End Sub)
                                             Next
                                             ' The loop polls every 100 ms; the interrupt arrives
                                             ' during Sleep and ends the loop through the Catch
                                             ' below.
                                             Thread.Sleep(100)
                                         Loop
                                     Catch ex As ThreadInterruptedException
                                     End Try
                                 End Sub) With {.IsBackground = True}
        ' It is a background thread so it cannot keep the process alive.
        reader.Start()
        Click(form, page, button)
        ' By now the click has returned, so every box it showed has already been read and closed.
        reader.Interrupt()
        Return String.Join(vbLf, texts)
    End Function

    <Fact>
    Public Sub TheSettingsProgramStartsOnItsWarehouse()
        ' This data folder has its own App.config naming the test warehouse, and the started
        ' program finds it through TELBEBEX_DATA.
        Dim data As String = Directory.CreateDirectory(Path.Combine(Folder, Guid.NewGuid().ToString("N"))).FullName
        NewConfiguration(Path.Combine(data, "App.config"))
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(SetupFormTests).Assembly.Location), "Telbebex.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardError = True}
        start.EnvironmentVariables("TELBEBEX_DATA") = data
        Using program As Process = Process.Start(start)
            ' A program still running after 8 seconds counts as started; if it exits sooner, its
            ' error output becomes the failure message.
            Dim stopped As Boolean = program.WaitForExit(8000)
            ' The program is killed so it does not outlive the test.
            If Not stopped Then program.Kill()
            Assert.False(stopped, program.StandardError.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub LoadShowsTheFirstPageAndEachNodeItsOwnPage()
        Using form As SetupForm = ShowForm(NewConfiguration())
            Dim tree As TreeView = Find(Of TreeView)(form, "tvComponents")
            ' Node 0 holds the kernel settings group and node 6 the database group; the tests
            ' below click buttons on nodes 1, 5, 6 and 7.
            Assert.Equal(8, tree.Nodes.Count)
            Assert.True(Find(Of GroupBox)(form, "gbKernelSettings").Visible)
            tree.SelectedNode = tree.Nodes(6)
            Assert.True(Find(Of GroupBox)(form, "gbDatabase").Visible)
            Assert.False(Find(Of GroupBox)(form, "gbKernelSettings").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EditsReachTheSelectedUsersSettingsOnly()
        Dim config As Configuration = NewConfiguration()
        Using form As SetupForm = ShowForm(config)
            Dim autoComplete As ComboBox = Find(Of ComboBox)(form, "cbAutoComplete")
            ' Index 0 sets AutoComplete to False on the configuration at once, before any save,
            ' and enables the apply button.
            autoComplete.SelectedIndex = 0
            Assert.False(config.AutoComplete)
            Assert.True(Find(Of Button)(form, "btnApplySelected").Enabled)
            ' The database level keeps its own value, and the dialog shows it when it is chosen.
            Dim users As ListView = Find(Of ListView)(form, "lvUsersAndGroups")
            ' The item tagged -1 is the database level. Selecting it switches the configuration's
            ' user and reloads the combo from that level, where the value is still index 1.
            users.Items.Cast(Of ListViewItem)().Single(Function(i) CInt(i.Tag) = -1).Selected = True
            Assert.Equal(-1, config.SelectedUserID)
            Assert.Equal(1, autoComplete.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesUserSettingsToTheDatabaseAndProgramSettingsToTheFile()
        Dim config As Configuration = NewConfiguration()
        Using form As SetupForm = ShowForm(config)
            Find(Of ComboBox)(form, "cbAutoComplete").SelectedIndex = 0
            Find(Of TextBox)(form, "tbReplicationsServerName").Text = "replica.example"
            ' Save closes the dialog.
            Click(form, 0, "btnSave")
            Assert.False(form.Visible)
        End Using
        Using db As Database = OpenDatabase()
            ' The edited value is stored for user 1 as "0". It is deleted after the check so the
            ' cancel test can expect no such row.
            Assert.Equal("0", CStr(db.ExecuteScalar("SELECT [Value] FROM configuration WHERE UserID = 1 AND [Key] = 'configkey30'")))
            db.ExecuteNonQuery("DELETE FROM configuration WHERE UserID = 1 AND [Key] = 'configkey30'")
        End Using
        ' The replication server is a program setting, so a fresh read of the same file finds it.
        Assert.Equal("replica.example", New Configuration(config.ConfigFileName).ReplicationServerName)
    End Sub

    <Fact>
    Public Sub ApplyUpdatesTheSavedValueAndKeepsTheDialogOpen()
        Using form As SetupForm = ShowForm(NewConfiguration())
            Dim stock As ComboBox = Find(Of ComboBox)(form, "cbNegativeQtty")
            ' Applying 1 and then 0 on page 1; the check below shows the second apply overwrote
            ' the row instead of adding one.
            For Each index As Integer In {1, 0}
                stock.SelectedIndex = index
                Click(form, 1, "btnApplySelected")
            Next
            Assert.True(form.Visible)
            ' After an apply nothing is pending, so the button is disabled again.
            Assert.False(Find(Of Button)(form, "btnApplySelected").Enabled)
        End Using
        Using db As Database = OpenDatabase()
            ' The value is stored under user -1, the database level.
            Dim rows As DataTable = db.ExecuteDataset("SELECT [Value] FROM configuration WHERE UserID = -1 AND [Key] = 'configkey12'").Tables(0)
            Assert.Equal({"0"}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        End Using
    End Sub

    <Fact>
    Public Sub CancelDiscardsTheChanges()
        Dim config As Configuration = NewConfiguration()
        Using form As SetupForm = ShowForm(config)
            Find(Of ComboBox)(form, "cbAutoComplete").SelectedIndex = 0
            Click(form, 0, "btnCancel")
            Assert.False(form.Visible)
        End Using
        ' Cancel puts the value back on the configuration object as well.
        Assert.True(config.AutoComplete)
        Using db As Database = OpenDatabase()
            ' Nothing reached the database for this user and key.
            Assert.Equal(0, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM configuration WHERE UserID = 1 AND [Key] = 'configkey30'")))
        End Using
    End Sub

    <Theory>
    <InlineData("telbebex", "strConnectionSucceeded")>
    <InlineData("wrong", "strConnectionFailed")>
    Public Sub TestConnectionSaysWhetherTheDatabaseAnswers(password As String, answer As String)
        Using form As SetupForm = ShowForm(NewConfiguration())
            Find(Of TextBox)(form, "tbPassword").Text = password
            ' StartsWith is used because the message may carry more text after the resource text.
            Assert.StartsWith(Resources.Dictionary.GetResource(answer), ClickAndRead(form, 6, "btnTestConnection"))
        End Using
    End Sub

    <Fact>
    Public Sub NewBaseCreatesTheWarehouseDatabaseNamedInTheDialog()
        Dim name As String = "newwh_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using form As SetupForm = ShowForm(NewConfiguration())
            Find(Of TextBox)(form, "tbDBName").Text = name
            ' Page 6 creates the database named in the box, using the dialog's connection
            ' settings.
            Assert.Equal(Resources.Dictionary.GetResource("strNewBaseCreated"), ClickAndRead(form, 6, "btnNewBase"))
        End Using
        Using db As New Database(TestServer, "root", "telbebex", name, Database.DatabaseTypes.MSSQL)
            ' A freshly made warehouse has one user, and the database is dropped after the check.
            Assert.Equal(1, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM users")))
            db.ExecuteNonQuery("Direct DROP DATABASE " & name)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceManagerButtonsTestTheDevicesAndMakeThemTheReceiptSource()
        Dim config As Configuration = NewConfiguration()
        Using form As SetupForm = ShowForm(config)
            Assert.Equal(Resources.Dictionary.GetResource("strDeviceManagerConnected"), ClickAndRead(form, 5, "btnTestDeviceManager"))
            Dim driver As Object = Nothing
            For Each manager As String In {"printManager", "displayManager"}
                ' The managers are private fields read by reflection, and Driver and Sent are
                ' reached late-bound; each manager has sent exactly one thing during the test.
                driver = GetType(SetupForm).GetField(manager, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form).Driver
                Assert.Single(driver.Sent)
            Next
            ' After the loop, driver is the display manager's, whose one call is a text to show.
            Assert.StartsWith("DisplaySetText|", CStr(driver.Sent(0)))

            Click(form, 5, "btnDefaultDeviceManager")
            ' The default button makes the device manager the receipt source on the configuration.
            Assert.Equal(Configuration.TPrintReceiptSource.DeviceManager, config.FPPrintSource)
            ' The smart printer's address is kept as it is typed.
            Find(Of TextBox)(form, "tbSmartPrinterAddress").Text = " http://127.0.0.1:8000 "
            ' The stored address has the spaces around it removed.
            Assert.Equal("http://127.0.0.1:8000", config.SmartPrinterAddress)
        End Using
    End Sub

    <Fact>
    Public Sub EmailTestSendsAMessageToTheAddress()
        ' A unique address ensures the mail found below can only be this test's.
        Dim address As String = Guid.NewGuid().ToString("N") & "@example.com"
        Using form As SetupForm = ShowForm(NewConfiguration())
            Find(Of TextBox)(form, "tbEmail").Text = address
            ' A local SMTP server on port 2525 receives the message.
            Find(Of TextBox)(form, "tbSMTPServer").Text = "127.0.0.1:2525"
            Assert.Equal(Resources.Dictionary.GetResource("strEmailTestSent"), ClickAndRead(form, 7, "btnEmailTest"))
        End Using
        ' Exactly one delivered message file must name this address as its recipient.
        Assert.Single(Directory.GetFiles("/tmp/warehouse-mail/new").Where(Function(f) File.ReadAllText(f).Contains("To: " & address)))
    End Sub

End Class
