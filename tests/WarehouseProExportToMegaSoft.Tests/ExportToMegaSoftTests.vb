Imports System.Text
Imports System.Threading
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup
Imports TelbebexUtilityCenter

Public Class ExportToMegaSoftTests

    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    ''' <summary>
    ''' A fresh folder under the temp path for each run holds the application data, the settings
    ''' files and every export folder, so files from earlier runs cannot match the lookups below.
    ''' </summary>
    Private Shared ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "whpro-ms-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The warehouse: App.config in an application data folder of its own names a new MS SQL
    ''' database (the stand-in on the test MariaDB) with an invoiced sale of 3 at 10 + 2 VAT.
    ''' </summary>
    Shared Sub New()
        ' Set before CreateServerDatabase runs, so the configuration it writes goes into the new
        ' data folder and not into one shared with other runs.
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", DataFolder)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        ' An eight-character random suffix gives each run an empty database, so only the rows
        ' inserted here can reach the export.
        Dim name As String = "mswh_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim config As New Configuration With {.DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = name}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            config.CreateServerDatabase(server, TDBAccessType.MSSQL, name, "telbebex")
        End Using
        Using db As New Database(TestServer, "root", "telbebex", name, Database.DatabaseTypes.MSSQL)
            ' Company and TaxNo come back as the last two fields checked in the expected CSV line.
            db.ExecuteNonQuery("INSERT INTO partners (Company, TaxNo) VALUES (?, ?)", "Client Ltd", "BG123456789")
            db.ExecuteNonQuery("UPDATE objects SET Name = ? WHERE ID = 1", "Shop")
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, PriceOut, VatOut, Date) VALUES (2, 1, 1, 2, 1, 3, -1, 10, 2, ?)", New DateTime(2026, 12, 1))
            ' The document uses the same Acct and OperType as the operation. Its InvoiceNumber is
            ' the first field of the expected line.
            db.ExecuteNonQuery("INSERT INTO documents (Acct, OperType, InvoiceNumber, InvoiceDate, PaymentType) VALUES (1, 2, '0000000001', ?, 1)", New DateTime(2026, 12, 1))
        End Using
    End Sub

    ''' <summary>Closes the message boxes that the server shows when it is done.</summary>
    Private Shared Function CloseMessageBoxes() As Thread
        ' Every 200 ms the loop takes a snapshot of the open forms with ToList and asks each form
        ' to close through BeginInvoke. The snapshot stops a closing form from changing the
        ' collection while it is being enumerated. BeginInvoke runs the Close on the thread that
        ' owns the form.
        Dim closer As New Thread(Sub()
                                     ' The loop has no exit of its own. It ends only when
                                     ' Interrupt raises ThreadInterruptedException, which is
                                     ' caught and ignored. IsBackground means a closer that is
                                     ' never interrupted does not keep the process alive.
                                     Try
                                         Do
                                             For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 form.BeginInvoke(New Action(AddressOf form.Close))
                                             Next
                                             Thread.Sleep(200)
                                         Loop
                                     Catch ex As ThreadInterruptedException
                                     End Try
                                 End Sub) With {.IsBackground = True}
        closer.Start()
        Return closer
    End Function

    <Theory>
    <InlineData("Доставки, продажби и разплащания", "ExportMSInvProd_")>
    <InlineData("Продажби, дебитни и кредитни известия", "ExportMS_")>
    Public Sub StartedWithTheProgramItWritesTheInvoicesOfEachMethod(method As String, salesFile As String)
        ' Each case gets its own export folder, so Single below sees only the file written by this
        ' case's method.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(DataFolder, Guid.NewGuid().ToString("N"))).FullName
        Dim settingsFile As String = Path.Combine(DataFolder, Guid.NewGuid().ToString("N") & ".config")
        ' The settings start the server automatically, point its exchange folder at the new
        ' folder, select the method through OptionList1 with a trailing semicolon, and set a
        ' period that contains the inserted sale.
        File.WriteAllText(settingsFile, "<UtilityCenter><Server Id=""1"" Type=""WarehouseProExportToMegaSoft.WarehouseProExportToMegaSoft.WarehouseProExportToMegaSoft"">" &
            "<Setting Name=""AutoStart"" Value=""True""/><Setting Name=""GlobalExchangeFolder"" Value=""" & folder & """/>" &
            "<Setting Name=""OptionList1"" Value=""" & method & ";""/><Setting Name=""BoolOption1"" Value=""True""/>" &
            "<Setting Name=""StartDate"" Value=""12/01/2026 00:00:00""/><Setting Name=""EndDate"" Value=""12/31/2026 00:00:00""/></Server></UtilityCenter>")
        GlobalData.Config = New UtilityCenterConfig(settingsFile)
        ' Clearing the list first ensures that Servers(0) at the end is the server loaded for this
        ' case, not one left over from the other case.
        ServerHost.Servers.Clear()
        ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory)

        ' The closer starts before the servers and is interrupted once they return. The message
        ' boxes the server shows when it finishes would otherwise stall StartAutoStartServers.
        Dim closer As Thread = CloseMessageBoxes()
        ServerHost.StartAutoStartServers()
        closer.Interrupt()

        ' Single fails when the method wrote no file with this prefix or wrote more than one.
        Dim written As String = Directory.GetFiles(folder, salesFile & "*").Single()
        ' The file name is the prefix, then today's date as dd.MM.yyyy, then "_.csv".
        Assert.Equal(salesFile & Today.ToString("dd.MM.yyyy") & "_.csv", Path.GetFileName(written))
        ' The file is read as code page 1251. A single line means exactly one invoice was
        ' exported.
        Dim line As String = File.ReadAllLines(written, Encoding.GetEncoding(1251)).Single()
        Assert.StartsWith("0000000001;T;01.12.2026;0;36;30;6;0;0;0;0;Client Ltd;BG123456789;", line)
        ' The server is no longer Started, which shows it stopped itself once the export finished.
        Assert.False(ServerHost.Servers(0).Started)
    End Sub

End Class
