Imports System.Globalization
Imports System.Threading
Imports Microsoft.Office.Interop.Excel
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.RTDServer
Imports Telbebex.Setup

''' <summary>
''' The RTD server as Excel drives it, on Warehouse Pro's settings (App.config in a data folder of
''' the tests) naming a warehouse database (MS SQL through the stand-in on the test MariaDB).
''' </summary>
Public Class RTDServerTests

    ''' <summary>
    ''' The server address comes from TELBEBEX_TEST_SERVER when it is set, else the local default on
    ''' port 3307; the dbinfo test expects this exact text inside its answer.
    ''' </summary>
    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    ''' <summary>
    ''' Eight hex characters of a new GUID give each run its own database name, so runs sharing one
    ''' server never read each other's rows.
    ''' </summary>
    Private Shared ReadOnly Warehouse As String = "rtdwh_" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Runs once, before any test builds a server: the data folder and the connection settings must
    ''' be in the environment before RTDServer or Configuration reads them, and the tests later
    ''' reach this database through a plain New Configuration().
    ''' </summary>
    Shared Sub New()
        ' TELBEBEX_DATA points at a fresh temp folder, so each run starts with its own settings
        ' files and none from an earlier run.
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "whpro-rtd-" & Guid.NewGuid().ToString("N"))).FullName)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        ' English and UK give the pounds-and-pence wording of numbertotext and the "EN" answer of
        ' cultureabbreviation.
        Dim config As New Configuration() With {.DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root",
                                                .UserPassword = "telbebex", .DatabaseName = Warehouse, .Language = TLanguage.English, .Country = TCountry.UK}
        ' An empty database name connects to the server itself, since the warehouse database does
        ' not exist until CreateServerDatabase makes it.
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            config.CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
        Using db As Database = DatabaseFactory.OpenDatabase(config)
            ' Prices with VAT and lots (work method 2) for the database, the alternative discount for user 1.
            db.ExecuteNonQuery("INSERT INTO configuration (UserID, [Key], [Value]) VALUES (-1, 'configkey20', '-1'), (-1, 'configkey23', '2'), (1, 'configkey50', '1')")
            ' VAT group 1 at 7 is what the vatpercent topic reports as "7%".
            db.ExecuteNonQuery("UPDATE vatgroups SET VATValue = 7 WHERE ID = 1")
            ' These rows are what the goods topics read: 001 is Coffee and 002 is Tea.
            db.ExecuteNonQuery("INSERT INTO goods (Code, Name) VALUES ('001', 'Coffee'), ('002', 'Tea')")
        End Using
    End Sub

    ''' <summary>Excel's callback: counts UpdateNotify calls.</summary>
    Private Class Excel
        Implements IRTDUpdateEvent
        ''' <summary>
        ''' The event starts unsignalled and an AutoResetEvent is consumed by one WaitOne, so each
        ''' wait needs a fresh UpdateNotify.
        ''' </summary>
        Public ReadOnly Notified As New AutoResetEvent(False)
        Public Sub UpdateNotify() Implements IRTDUpdateEvent.UpdateNotify
            Notified.Set()
        End Sub
    End Class

    ''' <summary>
    ''' ConnectData takes its topic strings as a System.Array; GetNewValues is passed by reference
    ''' and its value is ignored here.
    ''' </summary>
    Private Shared Function Connect(ByVal server As RTDServer, ByVal topic As Integer, ByVal ParamArray strings() As String) As Object
        Dim args As Array = strings
        Dim getNewValues As Boolean
        Return server.ConnectData(topic, args, getNewValues)
    End Function

    ''' <summary>
    ''' These cases show that command names match whatever their case and surrounding spaces ("
    ''' DebugOn "), that a negative number gives an empty answer, and that text that is not a number
    ''' gives "Command error".
    ''' </summary>
    <Theory>
    <InlineData("test", "Telbebex RTD Server is running!!!")>
    <InlineData(" DebugOn ", "Debug mode is on")>
    <InlineData("debugoff", "Debug mode is off")>
    <InlineData("timeroff", "Timer is not active")>
    <InlineData("rtdversion", "3.1")>
    <InlineData("numbertotext|1234.5", "One thousand two hundred thirty-four pounds and 50 pence")>
    <InlineData("numbertotexten|21.07", "Twenty-one pounds and 07 pence")>
    <InlineData("numbertotext|-5", "")>
    <InlineData("numbertotext|abc", "Command error")>
    <InlineData("sheetname|strAll", "All")>
    <InlineData("sheetname| ", "empty")>
    <InlineData("^strAveragePrice^", "Average Price")>
    Public Sub InternalCommandsAnswerAtConnect(ByVal topic As String, ByVal expected As String)
        ' Each case splits on '|', so "numbertotext|1234.5" becomes the two strings "numbertotext"
        ' and "1234.5", and a topic without a bar stays one string.
        Dim res As Object = Connect(New RTDServer(), 1, topic.Split("|"c))
        ' The invariant culture keeps answers such as "3.1" the same whatever the machine's
        ' culture is.
        Assert.Equal(expected, Convert.ToString(res, CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub SettingsCommandsAnswerFromAppConfigAndTheDatabase()
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
        Dim server As New RTDServer()
        ' Each topic uses its own id, and the answers keep their types (Boolean, enum, string), so
        ' Assert.Equal compares values and not text.
        Assert.Equal(True, Connect(server, 1, "vat"))
        Assert.Equal(True, Connect(server, 2, "lot"))
        Assert.Equal(Configuration.TDiscountMethod.Alternative, Connect(server, 3, "discountmethod"))
        Assert.Equal("7%", Connect(server, 4, "vatpercent"))
        Assert.Equal(TLanguage.English, [Enum].Parse(GetType(TLanguage), CStr(Connect(server, 5, "getlanguage"))))
        Assert.Equal("EN", Connect(server, 6, "cultureabbreviation"))
        Assert.Equal("Active database -> " & Warehouse & " - MS SQL Server (" & TestServer & ")", Connect(server, 7, "dbinfo"))
    End Sub

    <Fact>
    Public Sub ActiveUserIDIsTheSignedOnUserAndAskingSignsNobodyOn()
        ' A fresh Configuration reads back the SignOnOff set here, so this is a stored setting
        ' shared by every instance; the test sets it to OFF again at the end.
        Dim config As New Configuration() With {.SignOnOff = "OFF"}
        ' When sign-on is off, the answer is the text "0", and asking leaves the stored setting at
        ' OFF.
        Assert.Equal("0", Connect(New RTDServer(), 1, "activeuserid"))
        Assert.Equal("OFF", New Configuration().SignOnOff)
        config.SignOnOff = "ON"
        ' When sign-on is on, the answer is the Integer 1, not a string.
        Assert.Equal(1, Connect(New RTDServer(), 1, "activeuserid"))
        config.SignOnOff = "OFF"
    End Sub

    <Fact>
    Public Sub VersionNeedsAManagedHostProgram()
        ' The test host, like Excel, has no managed entry assembly (examples/RTDServer has one).
        Assert.Equal("Can't find Warehouse instalation!", Connect(New RTDServer(), 1, "version"))
    End Sub

    <Fact>
    Public Sub TopicsAnswerFromTheWarehouseDatabase()
        Dim server As New RTDServer()
        ' A goods topic gives the table, the column to return, and then column/value pairs that
        ' every matching row must meet; field names are trimmed, as " Code " in the next case
        ' shows.
        Assert.Equal("Coffee", Connect(server, 1, "goods", "Name", "Code", "001"))
        Assert.Equal("002", Connect(server, 2, "goods", " Code ", "Name", "Tea", "Deleted", "0"))
        ' A condition that matches no row gives an empty string, not an error.
        Assert.Equal("", Connect(server, 3, "goods", "Name", "Code", "999"))
        ' A field name carrying ';' is refused as "Parser error", while a topic without any
        ' condition pair fails as "Connect Data Error"; topic id 4 is reused for both.
        Assert.Equal("Parser error", Connect(server, 4, "goods", "Name;", "Code", "001"))
        Assert.Equal("Connect Data Error", Connect(server, 4, "goods", "Name"))
        ' After debugon, errors carry their detail after the "-> " prefix, so only the prefix is
        ' asserted.
        Connect(server, 5, "debugon")
        Assert.StartsWith("Parser error!!! -> ", CStr(Connect(server, 6, "nosuchtable", "Name")))
        ' A refresh period that is not a number makes timeron fail as an internal command error.
        Assert.StartsWith("Internal command error!!! -> ", CStr(Connect(server, 7, "timeron", "x")))
    End Sub

    <Fact>
    Public Sub TheTimerNotifiesExcelAndRefreshAsksTheStoredTopicsAgain()
        Dim server As New RTDServer(), excel As New Excel()
        ' ServerStart answers 1 and keeps the callback that the timer later notifies.
        Assert.Equal(1, server.ServerStart(excel))
        Assert.Equal("Tea", Connect(server, 1, "goods", "Name", "Code", "002"))
        Connect(server, 2, "test")
        Assert.Equal("The timer is activated with refresh period 1 s.", Connect(server, 3, "timeron", "1"))
        ' A period of 0 gets the same "1 s" answer as a period of 1.
        Assert.Equal("The timer is activated with refresh period 1 s.", Connect(server, 4, "timeron", "0"))
        Using db As Database = DatabaseFactory.OpenDatabase(New Configuration())
            ' The row changes after the topic was answered, so only the timer's later poll can
            ' notice the new name.
            db.ExecuteNonQuery("UPDATE goods SET Name = ? WHERE Code = ?", "Green tea", "002")
        End Using
        ' Waits up to five seconds for the timer to call UpdateNotify.
        Assert.True(excel.Notified.WaitOne(5000))
        Dim count As Integer
        ' RefreshData returns a two-row array with topic ids in row 0 and values in row 1, one
        ' column per stored topic; count is 1 because the topic answered by "test" was never
        ' stored.
        Dim values As Array = server.RefreshData(count)
        Assert.Equal(1, count)
        Assert.Equal(1, values.GetValue(0, 0))
        Assert.Equal("Green tea", values.GetValue(1, 0))

        Connect(server, 5, "timeroff")
        ' Reset clears a notification that a tick may have set before timeroff, so the 1.5 s wait
        ' sees only ticks after the timer stopped.
        excel.Notified.Reset()
        Assert.False(excel.Notified.WaitOne(1500))
        server.DisconnectData(1)
        ' Topic 2 was answered by an internal command and never stored.
        server.DisconnectData(2)
        ' With topic 1 disconnected, no stored topic is left, so RefreshData gives an empty array.
        Assert.Equal(0, server.RefreshData(count).Length)
        server.ServerTerminate()
    End Sub

End Class
