' Downloads official exchange rates from the central bank of the country set in the warehouse
' configuration and writes them into the database's currencies table, adding a currencieshistory
' row whenever a stored rate changes. StartWorking reads the start type and either runs one update
' at once or arms myTimer. On each Elapsed event, myTimer_Tick decides whether to call
' GetCurrencies. GetCurrencies switches the thread to the invariant culture, pauses the timer,
' runs the one Load routine that matches the configured country, and then resumes the timer. Each
' Load routine reads every currency row and reads the bank's XML into a DataSet, then matches
' currency codes and stores either the per-unit rate or its reciprocal, as BoolOption0 selects.
' Results reach the user only through ServerMessage, using texts chosen by UI language in the
' constructor.
Imports Microsoft.VisualBasic
Imports System.Threading
Imports System.Timers
Imports TelbebexUtilityCenter
''' <summary>
''' A DeviceServer whose work is driven by its own timer rather than by a device interface. The host
''' starts and stops it through the StartWorking and StopWorking overrides.
''' </summary>
Public Class WarehouseProGetCurrencyRates
    Inherits DeviceServer

    ''' <summary>
    ''' ToString returns this name. The constructor uses that result as the key into
    ''' GlobalTranslateManager, so changing the name changes which translation set is edited.
    ''' </summary>
    Public Const SERVER_TYPE_NAME As String = "WarehousePro Get Currency Rates"
    Private Shared defString As System.Text.Encoding
    ''' <summary>
    ''' WithEvents lets the Handles clause on myTimer_Tick bind to Elapsed. A System.Timers.Timer
    ''' raises Elapsed on a thread-pool thread and keeps firing until stopped, so GetCurrencies runs
    ''' off the host's thread.
    ''' </summary>
    Private WithEvents myTimer As New System.Timers.Timer()
    ''' <summary>
    ''' Holds a two-letter language code set by the constructor. It stays empty when the UI language
    ''' is none of the four handled. The local named culture in GetCurrencies hides this field
    ''' inside that method, because Visual Basic names are case-insensitive.
    ''' </summary>
    Dim Culture As String = ""

    ''' <summary>
    ''' This and the next three messages are filled only for the bg, en, ru and ro UI languages. For
    ''' any other language they stay empty, so the status that ServerMessage shows would be blank.
    ''' </summary>
    Dim Errormsg As String = ""
    Dim ErrorReadingFromCentralBank As String = ""
    Dim ErrorWhileUpdatePro As String = ""
    Dim SuccessfullUpdate As String = ""

    ''' <summary>
    ''' Each True flag below exposes a setting that this class reads later, such as GetDataInterval,
    ''' StartTypeGetData, TimeToGetData and BoolOption0. Each False flag hides a setting that the
    ''' class never uses.
    ''' </summary>
    Public Sub New()
        ' vo konstruktora zadavame vsichki vhodno-izhodni danni, koito shte se pokazvat v servernata maritsa.
        ServerTypeID = 337
        _FileType = False
        _AutoStart = True
        _BaudRate = False
        _Clients = True
        _DataBits = False
        _Enabled = True
        _Interface = False
        _Parity = False
        _Permission = True
        _PortNumber = False
        _RequestInterval = False
        _ServerId = True
        _ServerName = True
        _ServerType = True
        _Started = True
        _StopBit = False
        _SupportedInterfaces = False
        _ECRSerialNumber = False
        _Liter = True
        _Partner = True
        _Object = True
        _RecordId = False
        _DecimalPlaces = False
        _ServerEncoding = False
        _ServerObject = False
        _ServerPartner = False
        _IPAddress = False
        _IPPort = False
        _Company = False
        _DatabasePath = False
        _DocumentType = False
        _StartDate = False
        _EndDate = False
        _GoodsGroup = False
        _GoodsGroupList = False
        _GlobalExchangeFolder = False
        _StringOption9 = False
        _SendDataInterval = False
        _GetDataInterval = True
        _StartTypeGetData = True
        _StartTypeSendData = False
        _AlternativeUnload = False
        _StartTime = True
        _TimeToGetData = True
        _TimeToSendData = False
        _OnlyTimeToGetData = True
        _OnlyTimeToSendData = False
        _BoolOption0 = True
        LicenseRequired = True

        ' Parent of a specific culture such as bg-BG is the neutral culture bg, whose ToString is
        ' "bg". If the UI culture is already neutral, its parent is the invariant culture with an
        ' empty name, and none of these four blocks runs.
        If System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() = "bg" Then
            Culture = "BG"
            Errormsg = "Възникнала е грешка, описание на грешката:"
            ErrorReadingFromCentralBank = "Настъпила е грешка при изтегляне на валутните курсове от централната банка."
            ErrorWhileUpdatePro = "Настъпила е грешка при обновяване на валутите в Склад Pro. Описание на грешката:"
            SuccessfullUpdate = "Успешна актуализация на валутните курсове"

        End If
        If System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() = "en" Then
            Culture = "EN"
            Errormsg = "An error has occurred, a description of the error: "
            ErrorReadingFromCentralBank = "There was an error downloading exchange rates from the Central Bank"
            ErrorWhileUpdatePro = "There was an error when updating currencies Warehouse Pro. Error description:"
            SuccessfullUpdate = "Successful update of exchange rates"
        End If
        If System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() = "ru" Then
            Culture = "RU"
            Errormsg = "Произошла ошибка, описание ошибки:"
            ErrorReadingFromCentralBank = "Ошибка при обновлении курсов валют с центрального банка"
            ErrorWhileUpdatePro = "Oшибка при обновление курсов валют в Склад Pro. Описание ошибки: "
            SuccessfullUpdate = "Успешное обновление курсов валют"
        End If
        If System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() = "ro" Then
            Culture = "RO"
            Errormsg = "A apărut o eroare, descriere eroare: "
            ErrorReadingFromCentralBank = "A apărut o eroare la descărcarea ratele de schimb de la Banca Centrală."
            ErrorWhileUpdatePro = "A apărut o eroare la actualizarea ratelor de schimb. Descrierea erorii:"
            SuccessfullUpdate = "Actualizare cu succes a cursurilor de schimb"
        End If

        ' Declares this server's two document operations, getting and setting exchange rates, and
        ' states that it uses no communication interface.
        DocumentTypes = New List(Of MIOperation) From {MIOperation.GETEXCHANGERATES, MIOperation.SETEXCHANGERATES}
        SupportedInterfaces = New List(Of Interfaces) From {Interfaces.None}
        SetCulture()
        ' Prepares GlobalData.WHPro, whose dbApp and config every Load routine and GetCurrencies
        ' depend on. StartWorking calls it again before the first update.
        GlobalData.WHProInit(True)
        AssemblyVersion = Reflection.Assembly.GetExecutingAssembly().GetName().ToString
        FileTypes = New List(Of FileTypes) From {TelbebexUtilityCenter.FileTypes.None}
        ' Each language's label for BoolOption0 is removed and then added again, so the new label
        ' replaces any existing entry instead of colliding with it. English, Russian and Romanian
        ' get "1/x", and Bulgarian gets its own wording.
        GlobalData.GlobalTranslateManager(ToString()).en.Remove("BoolOption0")
        GlobalData.GlobalTranslateManager(ToString()).en.Add("BoolOption0", "1/x")
        GlobalData.GlobalTranslateManager(ToString()).ru.Remove("BoolOption0")
        GlobalData.GlobalTranslateManager(ToString()).ru.Add("BoolOption0", "1/x")
        GlobalData.GlobalTranslateManager(ToString()).ro.Remove("BoolOption0")
        GlobalData.GlobalTranslateManager(ToString()).ro.Add("BoolOption0", "1/x")
        GlobalData.GlobalTranslateManager(ToString()).bg.Remove("BoolOption0")
        GlobalData.GlobalTranslateManager(ToString()).bg.Add("BoolOption0", "Обратен курс")

    End Sub

    ''' <summary>
    ''' Runs on every Elapsed event. Any exception here logs the message, stops the timer and the
    ''' base server, and leaves the state at ERROR, so no further updates run until the server is
    ''' started again.
    ''' </summary>
    Private Sub myTimer_Tick(sender As Object, e As EventArgs) Handles myTimer.Elapsed
        Try
            Select Case StartTypeGetData()
                ' In EveryHour mode StartWorking has already set the interval to GetDataInterval
                ' minutes, so every tick runs an update with no time check.
                Case StartTypes.EveryHour
                    GetCurrencies()
                Case StartTypes.EveryDay
                    ' In this mode the timer ticks once a second. The run fires when the time of
                    ' day equals the time in TimeToGetData to the second.
                    If (Date.Now.ToString("HH:mm:ss") = Me.TimeToGetData.ToString("HH:mm:ss")) Then
                        GetCurrencies()
                    End If
                Case StartTypes.OnChange
                    ' In OnChange mode the tick still comes once a second, but the full date and
                    ' time must match TimeToGetData to the second. The update therefore runs only
                    ' in that single second, on that single day.
                    If (Date.Now.ToString("dd/MM/yyyy HH:mm:ss") = TimeToGetData.ToString("dd/MM/yyyy HH:mm:ss")) Then
                        GetCurrencies()
                    End If
            End Select
            ' Memory is collected after every tick, including the many one-second ticks that do
            ' nothing.
            GC.Collect()
        Catch ex As Exception
            Managers.Logger.RegisterMessage(Me, ex.Message)
            ServerMessage = "Error:" + vbNewLine +
                    ex.Message
            myTimer.Stop()
            MyBase.StopWorking()
            ServerActiveState = ServerActiveState.ERROR
        End Try
        GC.Collect()
    End Sub

    ''' <summary>
    ''' The Russian feed's rates are in table 1. Column 1 is compared with the currency code, column
    ''' 4 holds the value with a comma as the decimal mark, and column 2 holds the number of units
    ''' quoted. The per-unit rate is value divided by units. For example, "90,50" for 1 unit becomes
    ''' 90.5.
    ''' </summary>
    Private Sub LoadRussia()
        Dim ds2 As New DataSet
        Dim ds1 As New DataSet
        ' The currencies query runs before the download. Column 0 of its rows is used as the
        ' record ID in SQL, and column 1 is the code matched against the feed.
        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select * from currencies")
        Try
            ' If the download or XML parse fails, the user sees ErrorReadingFromCentralBank and
            ' the method returns before any database write.
            ds2.ReadXml(FeedAddress("https://www.cbr.ru/scripts/XML_daily.asp"))
        Catch ex As Exception
            ServerMessage = ErrorReadingFromCentralBank
            Exit Sub
        End Try
        ' A table with exactly one row returns here without setting ServerMessage, so the previous
        ' message stays. An empty table instead skips both loops and reports success.
        If (ds1.Tables(0).Rows.Count = 1) Then Exit Sub
        ' BoolOption0 selects the reciprocal of the per-unit rate; otherwise the per-unit rate
        ' itself is stored. The same choice is repeated in every Load routine.
        If BoolOption0 Then
            Try
                ' Currency rows are read from index 1, so the first row returned by the query is
                ' never updated. Feed rows are scanned from index 0.
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        ' The two cells are compared as Objects, so Visual Basic compares their
                        ' values at run time. A currency that appears in the feed more than once
                        ' would be written once for each appearance.
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            ' A history row is written only when the stored rate differs from the
                            ' rate about to be stored. The UPDATE below runs for every matched
                            ' currency either way, so an unchanged rate is rewritten without a new
                            ' history entry.
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                ' With 1/x on, the reciprocal is stored. For example, 45.20 over a
                                ' divisor of 100 gives 0.452, stored as about 2.2124. History rows
                                ' carry today's date as yyyyMMdd text, which every server reads as a
                                ' date, and user ID 1.
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            ' The Double is joined into the SQL text using the current culture,
                            ' which GetCurrencies has made invariant. That keeps a decimal point
                            ' here; calling this routine outside GetCurrencies could put a comma
                            ' in the statement.
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & ((1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)))) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)
                        End If
                    Next

                Next
            Catch ex As Exception
                ' Nothing is rolled back. Currencies already written before the failing statement
                ' keep their new rates, and the rest are left unchanged.
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        Else
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            ' Without 1/x, the per-unit rate is both compared and stored. For
                            ' example, "45,20" for 100 units gives 0.452.
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & ((CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)

                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        End If
        ' Success is reported only when every matched currency has been written without an
        ' exception.
        ServerMessage = SuccessfullUpdate
    End Sub

    ''' <summary>
    ''' Uses the same column layout and rate rules as LoadRussia. Only the feed differs: its address
    ''' carries today's date.
    ''' </summary>
    Private Sub LoadMoldova()
        Dim ds2 As New DataSet
        Dim ds1 As New DataSet
        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select * from currencies")
        Try
            ' The dots in dd.MM.yyyy are literal characters, so the date reads like 05.03.2024
            ' whatever the culture.
            Dim MoldovaUrl As String = "https://www.bnm.md/en/official_exchange_rates?get_xml=1&date=" & Now.ToString("dd.MM.yyyy")
            ds2.ReadXml(FeedAddress(MoldovaUrl))
        Catch ex As Exception
            ServerMessage = ErrorReadingFromCentralBank
            Exit Sub
        End Try
        If (ds1.Tables(0).Rows.Count = 1) Then Exit Sub
        If BoolOption0 Then
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & ((1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)))) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)
                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        Else
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & ((CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)

                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        End If
        ServerMessage = SuccessfullUpdate

    End Sub

    ''' <summary>
    ''' The Bulgarian feed's rates are in table 0. Column 2 holds the code, column 5 the rate and
    ''' column 3 the number of units. These cells are divided without comma replacement, relying on
    ''' run-time conversion under the invariant culture.
    ''' </summary>
    Private Sub LoadBulgaria()
        Dim ds2 As New DataSet
        Dim ds1 As New DataSet
        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select * from currencies")
        Try
            ds2.ReadXml(FeedAddress("https://www.bnb.bg/Statistics/StExternalSector/StExchangeRates/StERForeignCurrencies/index.htm?download=xml&search=&lang=BG"))
        Catch ex As Exception
            ServerMessage = ErrorReadingFromCentralBank
            Exit Sub
        End Try
        If (ds1.Tables(0).Rows.Count = 1) Then Exit Sub
        If BoolOption0 Then
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    Dim tmp As String
                    ' EUR is written from the fixed constant 1.95583, not from the feed, before
                    ' the feed rows are scanned. In 1/x mode it is stored as 1/1.95583, about
                    ' 0.51129. If the feed also lists EUR, the loop below overwrites this value.
                    If ds1.Tables(0).Rows(k).Item(1) = "EUR" Then
                        If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / 1.95583 Then
                            Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / 1.95583) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                        End If

                        tmp = "UPDATE currencies SET ExchangeRate = " & (1 / 1.95583) & "  WHERE ID = " & ds1.Tables(0).Rows(k).Item(0).ToString() & ""
                        GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp)
                    End If
                    For t As Integer = 0 To ds2.Tables(0).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(0).Rows(t).Item(2) Then
                            ' Object divided by Object is resolved at run time to a Double. For
                            ' example, a rate of 2.5 for 10 units gives 0.25, and in 1/x mode 4 is
                            ' stored.
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / (ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / (ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            tmp = "UPDATE currencies SET ExchangeRate = " & (1 / CDbl(ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3))) & "  WHERE ID = " & ds1.Tables(0).Rows(k).Item(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp)
                        End If
                    Next
                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        Else
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    ' Without 1/x, EUR is written as 1.95583 itself, again before any feed row is
                    ' considered.
                    If ds1.Tables(0).Rows(k).Item(1) = "EUR" Then
                        If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1.95583 Then
                            Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1.95583) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                        End If
                        Dim tmp As String = "UPDATE currencies SET ExchangeRate = " & (1.95583) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                        GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp)
                    End If
                    For t As Integer = 0 To ds2.Tables(0).Rows.Count - 1
                        If ds1.Tables(0).Rows(k)(1) = ds2.Tables(0).Rows(t)(2) Then
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & ((ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp As String = "UPDATE currencies SET ExchangeRate = " & CDbl(ds2.Tables(0).Rows(t)(5) / ds2.Tables(0).Rows(t)(3)) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp)
                        End If
                    Next
                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        End If
        ServerMessage = SuccessfullUpdate
    End Sub

    ''' <summary>
    ''' The Romanian feed's rates are in table 3. Column 0 is the code, column 1 an optional
    ''' multiplier and column 2 the rate for that many units. The multiplier is reset for each
    ''' matched row.
    ''' </summary>
    Private Sub LoadRomania()
        Dim ds2 As New DataSet
        Dim ds1 As New DataSet
        Dim multiplier As Short = 1
        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select * from currencies")
        Try
            ds2.ReadXml(FeedAddress("https://www.bnr.ro/nbrfxrates.xml"))
        Catch ex As Exception
            ServerMessage = ErrorReadingFromCentralBank
            Exit Sub
        End Try
        If (ds1.Tables(0).Rows.Count = 1) Then Exit Sub
        If BoolOption0 Then
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(3).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(3).Rows(t).Item(0) Then
                            ' A blank or single-space multiplier means the rate is already per
                            ' unit. Any other text is converted to Short, so a non-numeric value
                            ' or one above 32767 throws and ends the run with ErrorWhileUpdatePro.
                            If ds2.Tables(3).Rows(t).Item(1).ToString = "" Or ds2.Tables(3).Rows(t).Item(1).ToString = " " Then
                                multiplier = 1
                            Else
                                multiplier = CShort(ds2.Tables(3).Rows(t).Item(1))
                            End If
                            ' Example: a rate of 4.2 with multiplier 100 gives 0.042 per unit.
                            ' With 1/x on, that is stored as about 23.81.
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / (ds2.Tables(3).Rows(t)(2) / multiplier) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / (ds2.Tables(3).Rows(t)(2) / multiplier)) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & (1 / CDbl(ds2.Tables(3).Rows(t)(2) / multiplier)) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)
                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        Else
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(3).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(3).Rows(t).Item(0) Then
                            If ds2.Tables(3).Rows(t).Item(1).ToString = "" Or ds2.Tables(3).Rows(t).Item(1).ToString = " " Then
                                multiplier = 1
                            Else
                                multiplier = CShort(ds2.Tables(3).Rows(t).Item(1))
                            End If
                            ' Without 1/x, the rate divided by the multiplier is compared, logged
                            ' to history when it changes, and stored.
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> (ds2.Tables(3).Rows(t)(2) / multiplier) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (ds2.Tables(3).Rows(t)(2) / multiplier) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & CDbl(ds2.Tables(3).Rows(t)(2) / multiplier) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)
                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try

        End If
        ServerMessage = SuccessfullUpdate

    End Sub

    ''' <summary>
    ''' Uses the same table, columns, comma replacement and formulas as LoadRussia. Only the feed
    ''' and its date parameter differ.
    ''' </summary>
    Private Sub LoadBelarus()
        Dim ds2 As New DataSet
        Dim ds1 As New DataSet
        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select * from currencies")
        Try
            ' In a custom date format, "/" is replaced by the culture's date separator. It stays a
            ' slash here only because GetCurrencies has switched to the invariant culture. Today
            ' is used, so no time part is added.
            ds2.ReadXml(FeedAddress("https://www.nbrb.by/Services/XmlExRates.aspx?ondate=" & Today.ToString("MM/dd/yyyy")))
        Catch ex As Exception
            ServerMessage = ErrorReadingFromCentralBank
            Exit Sub
        End Try
        If (ds1.Tables(0).Rows.Count = 1) Then Exit Sub
        If BoolOption0 Then
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> 1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & (1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & ((1 / (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)))) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)
                        End If
                    Next

                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        Else
            Try
                For k As Integer = 1 To ds1.Tables(0).Rows.Count - 1
                    For t As Integer = 0 To ds2.Tables(1).Rows.Count - 1
                        If ds1.Tables(0).Rows(k).Item(1) = ds2.Tables(1).Rows(t).Item(1) Then
                            If CDbl(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ExchangeRate FROM currencies WHERE ID=" & ds1.Tables(0).Rows(k)(0))) <> (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) Then
                                Dim tmp3 As String = "INSERT INTO currencieshistory (CurrencyID,ExchangeRate,[Date],UserID) VALUES (" & (ds1.Tables(0).Rows(k)(0)) & "," & ((CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2))) & ",'" & Format(Now, "yyyyMMdd") & "',1)"
                                GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp3)
                            End If
                            Dim tmp2 As String = "UPDATE currencies SET ExchangeRate = " & (CDbl(Replace(ds2.Tables(1).Rows(t)(4).ToString, ",", ".")) / ds2.Tables(1).Rows(t)(2)) & "  WHERE ID = " & ds1.Tables(0).Rows(k)(0).ToString() & ""
                            GlobalData.WHPro.dbApp.ExecuteNonQuery(tmp2)

                        End If
                    Next
                Next
            Catch ex As Exception
                ServerMessage = ErrorWhileUpdatePro & vbNewLine & ex.Message
                Exit Sub
            End Try
        End If
        ServerMessage = SuccessfullUpdate

    End Sub

    ''' <summary>
    ''' Runs one update for the configured country. Each Load routine catches its own download and
    ''' database errors and reports them in ServerMessage, so the Catch below sees only exceptions
    ''' from outside those blocks.
    ''' </summary>
    Private Sub GetCurrencies()
        ' The feeds and the SQL below write numbers with a decimal point whatever the machine's
        ' culture.
        Dim culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The caller's culture is saved first and restored in Finally, whether the update succeeds
        ' or throws.
        Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            ' The timer is stopped for the length of the update so no new Elapsed events are
            ' raised while the database is being written.
            myTimer.Stop()
            ServerActiveState = ServerActiveState.BUSY
            Dim databasetype As Integer = GlobalData.WHPro.dbApp.DatabaseType
            ' A country not listed here runs no update and leaves ServerMessage as it was, but the
            ' timer is still restarted.
            Select Case GlobalData.WHPro.config.Country
                Case Is = CountryTypes.Bulgaria
                    LoadBulgaria()
                Case Is = CountryTypes.Russian
                    LoadRussia()
                Case Is = CountryTypes.Romania
                    LoadRomania()
                Case Is = CountryTypes.Moldova
                    LoadMoldova()
                Case Is = CountryTypes.Belarus
                    LoadBelarus()
            End Select

            ' The timer is restarted only on the normal path. When StartWorking runs a Manual
            ' update, it stops the timer again right after this method returns.
            myTimer.Start()
            ServerActiveState = ServerActiveState.IDLE
            GC.Collect()
        Catch ex As Exception
            ' An unexpected exception stops both the base server and this override. The override
            ' acts only while Started is True, and the timer stays stopped.
            Managers.Logger.RegisterMessage(Me, ex)
            ServerMessage = Errormsg & vbNewLine & ex.Message
            MyBase.StopWorking()
            StopWorking()
            myTimer.Stop()
            GC.Collect()
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' A feed's address: the bank's own, or the same path on the feed server that the HTTPAddress
    ''' setting names.
    ''' </summary>
    Private Function FeedAddress(url As String) As String
        ' A null or empty HTTPAddress returns the bank address unchanged. Otherwise any trailing
        ' slashes on HTTPAddress are trimmed so that exactly one slash joins it to the bank's
        ' host, followed by the original path and query. Keeping the host as the first path
        ' segment lets one feed server serve several banks.
        If String.IsNullOrEmpty(HTTPAddress) Then Return url
        Dim feed As New Uri(url)
        Return HTTPAddress.TrimEnd("/"c) & "/" & feed.Host & feed.PathAndQuery
    End Function

    ''' <summary>
    ''' MyBase.StartWorking always runs first. The Started check then ensures a second call while
    ''' running changes nothing.
    ''' </summary>
    Public Overrides Sub StartWorking()
        Try
            MyBase.StartWorking()
            'Start of timer for next GetCurrencies for the hour entered by the client.
            Try
                If Me.Started = False Then
                    Me.Started = True
                    GlobalData.WHProInit(True)
                    Try
                        Select Case (StartTypeGetData)
                            ' Manual mode runs one update immediately and then stops the server,
                            ' leaving the state at ERROR. It returns before the "Started" log
                            ' entry and before the state is set to IDLE.
                            Case StartTypes.Manual
                                GetCurrencies()
                                myTimer.Stop()
                                MyBase.StopWorking()
                                StopWorking()
                                ServerActiveState = ServerActiveState.ERROR
                                Exit Sub

                            Case StartTypes.EveryHour
                                ' The interval is GetDataInterval minutes in milliseconds; for
                                ' example, 2 gives 120000. A value of 0 or less makes the Timer
                                ' reject the interval with an exception, which the Catch below
                                ' turns into the ERROR state.
                                myTimer.Interval = If(StartTypeGetData() = StartTypes.EveryHour, GetDataInterval * 60000, 60000)

                                myTimer.Enabled = True
                                myTimer.Start()
                            Case StartTypes.EveryDay
                                ' One-second ticks let myTimer_Tick compare clock times to the
                                ' second in both EveryDay and OnChange modes.
                                myTimer.Interval = 1000
                                myTimer.Enabled = True
                                myTimer.Start()
                            Case StartTypes.OnChange
                                myTimer.Interval = 1000
                                myTimer.Enabled = True
                                myTimer.Start()
                        End Select

                        Managers.Logger.RegisterMessage(Me, "Started")
                        GC.Collect()

                    Catch ex As Exception
                        ' A failure while setting up the timer stops everything and clears
                        ' Started, so a later StartWorking call can try again.
                        Managers.Logger.RegisterMessage(Me, ex)
                        ServerMessage = "Error:" + vbNewLine +
                        ex.Message
                        myTimer.Stop()
                        MyBase.StopWorking()
                        ServerActiveState = ServerActiveState.ERROR
                        Started = False
                        Exit Sub
                    End Try
                    ' Reached only after a successful start in the timed modes. Manual mode has
                    ' already returned.
                    ServerActiveState = ServerActiveState.IDLE
                End If

            Catch ex As Exception
                ' Catches failures from WHProInit or from setting Started. StopWorking runs while
                ' Started may still be True, and Started is then cleared.
                Managers.Logger.RegisterMessage(Me, ex)
                ServerActiveState = ServerActiveState.ERROR
                StopWorking()
                Started = False
            End Try
        Catch ex As Exception
            Managers.Logger.RegisterMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only while Started is True, so a second call does nothing. Even a normal stop leaves
    ''' ServerActiveState at ERROR.
    ''' </summary>
    Public Overrides Sub StopWorking()
        Try
            If Started = True Then
                Started = False
                'Stop timers of server
                myTimer.Stop()
                GC.Collect()
                MyBase.StopWorking()
                Managers.Logger.RegisterMessage(Me, "Stopped")
                ServerActiveState = ServerActiveState.ERROR
            End If
        Catch ex As Exception
            Managers.Logger.RegisterMessage(Me, ex)

        End Try
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Besides display, this value is the key the constructor uses in GlobalTranslateManager.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return SERVER_TYPE_NAME
    End Function


End Class
