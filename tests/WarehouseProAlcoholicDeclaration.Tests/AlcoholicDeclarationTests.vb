Imports System.Threading
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup
Imports TelbebexUtilityCenter
Imports WarehouseProAlcoholicDeclarations
Imports MainForm = WarehouseProAlcoholicDeclarations.MainForm

''' <summary>
''' The declarations window opened by its server from the Utility Center's settings, on a warehouse
''' (MS SQL through the stand-in on the test MariaDB) with vodka (0.5 l, kind 200) and beer (0.5 l,
''' kind 500) of one producer, bought from a wholesaler and sold in two shops in the second quarter
''' of 2025; driven under Xvfb as a user drives it.
''' </summary>
Public Class AlcoholicDeclarationTests

    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    Private Shared ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "whpro-alco-" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Warehouse As String = "alcowh_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private Shared ExportFolder As String

    Shared Sub New()
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", DataFolder)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Dim config As New Configuration With {.DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Warehouse}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            config.CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
        Using db As Database = OpenDatabase()
            db.ExecuteNonQuery("INSERT INTO registration (Code, Company, MOL, City, Address, Phone, eMail, Bulstat, TaxNo, Note1) VALUES ('999', ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                               "ООО Ромашка", "Иванов Иван Иванович^Петрова Анна Сергеевна", "Москва", "643^101000^77^^^Тверская^1^^^", "+74950000000", "shop@example.com", "7701234567", "770101001", "А@000123@01.01.2020@01.01.2030@06@ФСРАР")
            db.ExecuteNonQuery("INSERT INTO partners (Code, Company, Bulstat, TaxNo, CardNumber, GroupID) VALUES ('P1', 'ЗАО Кристалл', '5001234567', '500101001', '000000001234', 1)")
            db.ExecuteNonQuery("INSERT INTO partners (Code, Company, Bulstat, TaxNo, BankVATName, GroupID) VALUES ('S1', 'ООО Оптторг', '7709876543', '770901001', 'Б@000777@01.01.2021@01.01.2031@08@ФСРАР@0', 1)")
            db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Catalog3) VALUES ('V', 'Водка 0,5', ?), ('B', 'Пиво 0,5', ?)", Catalog3("000000001234", "0.5", "200"), Catalog3("000000001234", "0.5", "500"))
            db.ExecuteNonQuery("UPDATE objects SET Name = 'Магазин 1', Code = '030000000001' WHERE ID = 1")
            db.ExecuteNonQuery("INSERT INTO objects (Name, Code) VALUES ('Магазин 2', '030000000002'), ('Склад', '')")
            ' Vodka 2, beer 3; the wholesaler 3; shops 1 and 2.
            For Each o As Object() In {New Object() {1, 1, 2, 100, 1, "2025-03-10"}, New Object() {1, 2, 2, 40, 1, "2025-04-05"}, New Object() {2, 3, 2, 30, -1, "2025-04-10"},
                                       New Object() {3, 4, 2, 2, -1, "2025-04-11"}, New Object() {34, 5, 2, 1, 1, "2025-04-12"}, New Object() {7, 6, 2, 10, -1, "2025-05-01"},
                                       New Object() {9, 7, 2, 4, 1, "2025-05-02"}, New Object() {1, 8, 3, 24, 1, "2025-04-05"}, New Object() {2, 9, 3, 12, -1, "2025-04-20"},
                                       New Object() {2, 10, 2, 5, -1, "2025-07-02"}}
                db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) VALUES (?, ?, ?, 3, 1, ?, ?, ?)", o(0), o(1), o(2), o(3), o(4), Date.Parse(o(5)))
            Next
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) VALUES (7, 6, 2, 3, 2, 10, 1, ?)", New Date(2025, 5, 1))
        End Using
        ' The server's start makes its tables; the two shops are then declared.
        Start().Close()
        Using db As Database = OpenDatabase()
            db.ExecuteNonQuery("INSERT INTO ObjectsAlko (ObjectID, Address, KPP) VALUES (1, '643^101000^77^^^Тверская^1^^^', '770101002'), (2, '643^101001^77^^^Арбат^5^^^', '770101003')")
        End Using
    End Sub

    Private Shared Function OpenDatabase() As Database
        Return New Database(TestServer, "root", "telbebex", Warehouse, Database.DatabaseTypes.MSSQL)
    End Function

    ''' <summary>Catalog3 of an alcohol good: 15-character fields from 106 (importer and manufacturer cards, flag, packing, kind).</summary>
    Private Shared Function Catalog3(manufacturer As String, packing As String, kind As String) As String
        Return Space(105) & Space(15) & manufacturer.PadRight(15) & "1".PadRight(15) & packing.PadRight(15) & kind
    End Function

    ''' <summary>Starts the program's servers from a settings file holding the declarations server; gives its window.</summary>
    Private Shared Function Start(Optional settings As String = "") As MainForm
        ExportFolder = Directory.CreateDirectory(Path.Combine(DataFolder, Guid.NewGuid().ToString("N"))).FullName
        Dim file As String = Path.Combine(DataFolder, Guid.NewGuid().ToString("N") & ".config")
        IO.File.WriteAllText(file, "<UtilityCenter><Server Id=""1"" Type=""WarehouseProAlcoholicDeclarations.WarehouseProAlcoholicDeclarations.WarehouseProAlcoholicDeclarations"">" &
            "<Setting Name=""AutoStart"" Value=""True""/><Setting Name=""GlobalExchangeFolder"" Value=""" & ExportFolder & """/>" &
            "<Setting Name=""PartnersGroupsIDList"" Value="",1,""/>" & settings & "</Server></UtilityCenter>")
        GlobalData.Config = New UtilityCenterConfig(file)
        ServerHost.Servers.Clear()
        ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory)
        Answering(AddressOf ServerHost.StartAutoStartServers)
        Return Application.OpenForms.OfType(Of MainForm)().Single()
    End Function

    ''' <summary>
    ''' Runs an action while a background thread answers the dialogs it opens: message boxes with
    ''' the answer given, a FieldsForm with the fields given (by caption) filled in.
    ''' </summary>
    Private Shared Sub Answering(action As Action, Optional answer As DialogResult = DialogResult.OK, Optional fields As Dictionary(Of String, String) = Nothing)
        Dim answerer As New Thread(Sub()
                                       Try
                                           Do
                                               Try
                                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                       If dialog.GetType().DeclaringType Is GetType(MessageBox) Then
                                                           dialog.BeginInvoke(New Action(Sub() dialog.DialogResult = answer))
                                                       ElseIf TypeOf dialog Is FieldsForm Then
                                                           dialog.BeginInvoke(New Action(Sub() Fill(dialog, fields)))
                                                       End If
                                                   Next
                                               Catch ex As Exception When Not TypeOf ex Is ThreadInterruptedException
                                               End Try
                                               Thread.Sleep(100)
                                           Loop
                                       Catch ex As ThreadInterruptedException
                                       End Try
                                   End Sub) With {.IsBackground = True}
        answerer.Start()
        Try
            action()
        Finally
            answerer.Interrupt()
            answerer.Join()
        End Try
    End Sub

    Private Shared Sub Fill(dialog As Form, fields As Dictionary(Of String, String))
        Dim controls As Control() = dialog.Controls(0).Controls.Cast(Of Control)().ToArray()
        For i As Integer = 0 To controls.Length - 2
            Dim value As String = Nothing
            If TypeOf controls(i) Is Label AndAlso fields.TryGetValue(controls(i).Text.TrimEnd(":"c), value) Then controls(i + 1).Text = value
        Next
        dialog.DialogResult = DialogResult.OK
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Click(form As Form, button As String, Optional answer As DialogResult = DialogResult.OK, Optional fields As Dictionary(Of String, String) = Nothing)
        Answering(Sub() Find(Of Button)(form, button).PerformClick(), answer, fields)
    End Sub

    ''' <summary>Chooses a declaration type of the main window and runs it for the second quarter of 2025 with the XML export.</summary>
    Private Shared Sub Run(form As MainForm, type As Integer)
        Find(Of ComboBox)(form, "cmbDeclarationType").SelectedIndex = type
        Find(Of ComboBox)(form, "cmbPeriod").SelectedIndex = 1
        Find(Of NumericUpDown)(form, "udYear").Value = 2025
        Find(Of DateTimePicker)(form, "dtpDateStart").Value = New Date(2025, 4, 1)
        Find(Of DateTimePicker)(form, "dtpDateEnd").Value = New Date(2025, 6, 30)
        Find(Of CheckBox)(form, "chbExportToXML").Checked = True
        Click(form, "btnOK")
    End Sub

    ''' <summary>Exports what the declaration window prepared; gives the file written.</summary>
    Private Shared Function Export(pattern As String) As String
        Click(Application.OpenForms.OfType(Of DataEditForm)().Single(), "btnExport")
        Return Directory.GetFiles(ExportFolder, pattern).Single()
    End Function

    ''' <summary>Closes every window, as closing the main one stops the server.</summary>
    Private Shared Sub CloseAll()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
    End Sub

    Private Shared Function Movement(declaration As XDocument, shop As String, kind As String) As String()
        Dim flow As XElement = declaration.Descendants("ОбъемОборота").Single(Function(o) o.Attribute("Наим").Value = shop).Elements("Оборот").
            Single(Function(o) o.Attribute("П000000000003").Value = kind).Element("СведПроизвИмпорт").Element("Движение")
        Return Enumerable.Range(6, 15).Select(Function(n) flow.Attribute("П1000000000" & n.ToString("00")).Value).ToArray()
    End Function

    <Fact>
    Public Sub Declaration7()
        Dim form As MainForm = Start()
        Try
            Run(form, 0)
            Dim declaration As XDocument = XDocument.Load(Export("R1_7701234567_07_*.xml"))
            Dim period As XElement = declaration.Root.Element("ФормаОтч")
            Assert.Equal({"07", "6", "2025"}, {period.Attribute("НомФорм").Value, period.Attribute("ПризПериодОтч").Value, period.Attribute("ГодПериодОтч").Value})
            ' Stock 5 dal; bought 2 from the wholesaler, 0.05 returned by a client, 0.2 produced; sold 1.5, 0.1 written off, 0.5 sent to the other shop.
            Assert.Equal({"5.00000", "0.00000", "2.00000", "0.00000", "2.00000", "0.05000", "0.20000", "0.00000", "2.25000", "1.50000", "0.10000", "0.00000", "0.50000", "2.10000", "5.15000"},
                         Movement(declaration, "Магазин 1", "200"))
            Assert.Equal("0.50000", Movement(declaration, "Магазин 2", "200")(7))
            Assert.Empty(declaration.Descendants("Оборот").Where(Function(o) o.Attribute("П000000000003").Value = "500"))
            Dim purchase As XElement = declaration.Descendants("Поставщик").Single()
            Assert.Equal({"3", "05.04.2025", "2", "2.00000"}, {purchase.Attribute("ИдПостав").Value, purchase.Attribute("П200000000013").Value, purchase.Attribute("П200000000014").Value, purchase.Attribute("П200000000016").Value})
            Assert.Equal("Б,000777", declaration.Descendants("Поставщики").Single().Element("Лицензия").Attribute("П000000000011").Value)
            Assert.Equal("ЗАО Кристалл", declaration.Descendants("ПроизводителиИмпортеры").Single().Attribute("П000000000004").Value)
            Using db As Database = OpenDatabase()
                Assert.Equal(3, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM HistoryAlko WHERE Type = 0")))
            End Using
        Finally
            CloseAll()
        End Try
    End Sub

End Class
