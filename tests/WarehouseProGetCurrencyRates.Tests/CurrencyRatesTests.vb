Imports System.Globalization
Imports System.Threading
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup
Imports TelbebexUtilityCenter

''' <summary>
''' The currency-rates server run by the Utility Center once (its Manual start) against the banks'
''' feeds of stubs/BankFeeds (.ci/services), on a warehouse with USD, EUR and JPY at rate 1.
''' </summary>
Public Class CurrencyRatesTests

    ''' <summary>
    ''' The address comes from TELBEBEX_TEST_SERVER when it is set and falls back to a default
    ''' otherwise.
    ''' </summary>
    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "whpro-rates-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A random eight-character suffix gives each run a new database, which both the shared
    ''' constructor and OpenDatabase use.
    ''' </summary>
    Private Shared ReadOnly Warehouse As String = "rateswh_" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Shared Sub New()
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Dim config As New Configuration With {.DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Warehouse}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            config.CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
        Using db As Database = OpenDatabase()
            ' The first currency is the warehouse's own, which the server leaves as it is.
            db.ExecuteNonQuery("UPDATE currencies SET Currency = 'LCY' WHERE ID = 1")
            ' All three currencies start at rate 1, so any other value seen after a run was
            ' written from a bank feed.
            db.ExecuteNonQuery("INSERT INTO currencies (Currency, Description, ExchangeRate) VALUES ('USD', 'Dollar', 1), ('EUR', 'Euro', 1), ('JPY', 'Yen', 1)")
        End Using
    End Sub

    ''' <summary>
    ''' Every call opens a new Database, which callers dispose with Using.
    ''' </summary>
    Private Shared Function OpenDatabase() As Database
        Return New Database(TestServer, "root", "telbebex", Warehouse, Database.DatabaseTypes.MSSQL)
    End Function

    ''' <summary>Starts the program's servers from a settings file holding the rates server, under a comma-decimal culture.</summary>
    Private Shared Sub RunOnce(country As TCountry)
        ' The country set here is the only value the Theory cases vary, and each country expects
        ' its own USD and EUR rates.
        Dim config As New Configuration With {.Country = country}
        Dim settings As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".config")
        ' AutoStart combined with the Manual start type makes StartAutoStartServers perform a
        ' single fetch. HTTPAddress points the server at the local feeds.
        File.WriteAllText(settings, "<UtilityCenter><Server Id=""1"" Type=""WarehouseProGetCurrencyRates.WarehouseProGetCurrencyRates.WarehouseProGetCurrencyRates"">" &
            "<Setting Name=""AutoStart"" Value=""True""/><Setting Name=""StartTypeGetData"" Value=""Manual""/>" &
            "<Setting Name=""HTTPAddress"" Value=""http://127.0.0.1:8099""/></Server></UtilityCenter>")
        GlobalData.Config = New UtilityCenterConfig(settings)
        ServerHost.Servers.Clear()
        ' The cultures are saved so the Finally block can restore them even if loading or starting
        ' a server throws. This keeps bg-BG from leaking into other tests.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim uiCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("bg-BG")
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory)
            ServerHost.StartAutoStartServers()
        Finally
            Thread.CurrentThread.CurrentCulture = culture
            Thread.CurrentThread.CurrentUICulture = uiCulture
        End Try
    End Sub

    Private Shared Function Rate(db As Database, currency As String) As Double
        Return CDbl(db.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE Currency = ?", currency))
    End Function

    <Theory>
    <InlineData(TCountry.Bulgaria, 1.678, 1.95583)>
    <InlineData(TCountry.Russia, 92.4512, 100.1875)>
    <InlineData(TCountry.Romania, 4.231, 4.9712)>
    <InlineData(TCountry.Moldova, 17.7031, 19.1842)>
    <InlineData(TCountry.Belarus, 2.9534, 3.2011)>
    Public Sub TheNationalBanksRatesReachTheCurrencies(country As TCountry, usd As Double, eur As Double)
        RunOnce(country)
        Assert.Equal("Successful update of exchange rates", ServerHost.Servers(0).ServerMessage)
        Using db As Database = OpenDatabase()
            ' The last argument compares to 9 decimal places, which accepts small floating-point
            ' differences from the stored value.
            Assert.Equal(usd, Rate(db, "USD"), 9)
            Assert.Equal(eur, Rate(db, "EUR"), 9)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnchangedRateAddsNoHistoryRow()
        Using db As Database = OpenDatabase()
            ' All rates are reset to 1 and the history is cleared, so the counts below start from
            ' zero whatever the Theory cases left behind.
            db.ExecuteNonQuery("UPDATE currencies SET ExchangeRate = 1")
            db.ExecuteNonQuery("DELETE FROM currencieshistory")
            ' The first run changes the rates away from 1 and adds one history row per currency.
            ' The second run reads the same feed, finds the rates unchanged and should add
            ' nothing, which leaves a count of 1 for each currency.
            RunOnce(TCountry.Russia)
            RunOnce(TCountry.Russia)
            ' The yen's rate is per 100.
            Assert.Equal(0.612345, Rate(db, "JPY"), 9)
            ' Only EUR and USD are counted. Ordering by currency code keeps the sequence
            ' comparison independent of row order.
            Dim history As DataTable = db.ExecuteDataset("SELECT c.Currency, COUNT(*) FROM currencieshistory h JOIN currencies c ON c.ID = h.CurrencyID WHERE c.Currency IN ('EUR', 'USD') GROUP BY c.Currency ORDER BY c.Currency").Tables(0)
            ' Each row becomes its code and count joined by a space, such as "EUR 1".
            Assert.Equal({"EUR 1", "USD 1"}, history.Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)))
        End Using
    End Sub

End Class
