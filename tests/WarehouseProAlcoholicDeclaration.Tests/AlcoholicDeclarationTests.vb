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
    ''' <summary>
    ''' Start writes its settings files and export folders under this folder, so it is kept as a
    ''' field.
    ''' </summary>
    Private Shared ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "whpro-alco-" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Warehouse As String = "alcowh_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Each Start replaces this folder, so Export only finds files written during the current test.
    ''' </summary>
    Private Shared ExportFolder As String

    ''' <summary>
    ''' The shared data is built once for the class; the tests that add rows delete them in Finally,
    ''' so the totals asserted in Declaration7 and Declaration8 still hold.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", DataFolder)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Dim config As New Configuration With {.DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Warehouse}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            config.CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
        Using db As Database = OpenDatabase()
            ' Code 999 is the company's own record: its Bulstat 7701234567 appears in every
            ' exported file name, MOL holds two names split by '^', Address holds '^'-separated
            ' parts, and Note1 holds a licence as '@'-separated fields in the layout the licence
            ' grid saves.
            db.ExecuteNonQuery("INSERT INTO registration (Code, Company, MOL, City, Address, Phone, eMail, Bulstat, TaxNo, Note1) VALUES ('999', ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                               "ООО Ромашка", "Иванов Иван Иванович^Петрова Анна Сергеевна", "Москва", "643^101000^77^^^Тверская^1^^^", "+74950000000", "shop@example.com", "7701234567", "770101001", "А@000123@01.01.2020@01.01.2030@06@ФСРАР")
            ' P1's CardNumber equals the manufacturer card that Catalog3 puts into both goods, so
            ' P1 is reported as their producer; later tests reach P1 as partner ID 2 and S1 as
            ' partner ID 3.
            db.ExecuteNonQuery("INSERT INTO partners (Code, Company, Bulstat, TaxNo, CardNumber, GroupID) VALUES ('P1', 'ЗАО Кристалл', '5001234567', '500101001', '000000001234', 1)")
            db.ExecuteNonQuery("INSERT INTO partners (Code, Company, Bulstat, TaxNo, BankVATName, GroupID) VALUES ('S1', 'ООО Оптторг', '7709876543', '770901001', 'Б@000777@01.01.2021@01.01.2031@08@ФСРАР@0', 1)")
            ' Inserted in this order, V is good 2 and B is good 3, which are the GoodID values
            ' used by the operations below.
            db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Catalog3) VALUES ('V', 'Водка 0,5', ?), ('B', 'Пиво 0,5', ?)", Catalog3("000000001234", "0.5", "200"), Catalog3("000000001234", "0.5", "500"))
            db.ExecuteNonQuery("UPDATE objects SET Name = 'Магазин 1', Code = '030000000001' WHERE ID = 1")
            ' Object 2 is the second shop, and object 3 is a store with an empty code; the
            ' OpeningChecks test books an operation on object 3.
            db.ExecuteNonQuery("INSERT INTO objects (Name, Code) VALUES ('Магазин 2', '030000000002'), ('Склад', '')")
            ' Vodka 2, beer 3; the wholesaler 3; shops 1 and 2.
            For Each o As Object() In {New Object() {1, 1, 2, 100, 1, "2025-03-10"}, New Object() {1, 2, 2, 40, 1, "2025-04-05"}, New Object() {2, 3, 2, 30, -1, "2025-04-10"},
                                       New Object() {3, 4, 2, 2, -1, "2025-04-11"}, New Object() {34, 5, 2, 1, 1, "2025-04-12"}, New Object() {7, 6, 2, 10, -1, "2025-05-01"},
                                       New Object() {9, 7, 2, 4, 1, "2025-05-02"}, New Object() {1, 8, 3, 24, 1, "2025-04-05"}, New Object() {2, 9, 3, 12, -1, "2025-04-20"},
                                       New Object() {2, 10, 2, 5, -1, "2025-07-02"}}
                ' Every row books partner 3 and object 1; the tuple holds OperType, Acct, GoodID,
                ' Qtty, Sign and Date. Quantities are bottles of 0.5 l reported in decalitres, so
                ' the March receipt of 100 gives the opening stock 100 × 0.5 = 50 l = 5 dal, and
                ' the July row falls outside the second quarter.
                db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) VALUES (?, ?, ?, 3, 1, ?, ?, ?)", o(0), o(1), o(2), o(3), o(4), Date.Parse(o(5)))
            Next
            ' This is the receiving side of the OperType 7 move of 10 bottles out of object 1, and
            ' it gives 10 × 0.5 = 5 l = 0.5 dal in the second shop.
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) VALUES (7, 6, 2, 3, 2, 10, 1, ?)", New Date(2025, 5, 1))
        End Using
        ' The server's start makes its tables; the two shops are then declared.
        Start().Close()
        Using db As Database = OpenDatabase()
            ' ObjectsAlko exists only after the server's first start, so its rows are added here,
            ' once per shop that is declared.
            db.ExecuteNonQuery("INSERT INTO ObjectsAlko (ObjectID, Address, KPP) VALUES (1, '643^101000^77^^^Тверская^1^^^', '770101002'), (2, '643^101001^77^^^Арбат^5^^^', '770101003')")
        End Using
    End Sub

    Private Shared Function OpenDatabase() As Database
        Return New Database(TestServer, "root", "telbebex", Warehouse, Database.DatabaseTypes.MSSQL)
    End Function

    ''' <summary>Catalog3 of an alcohol good: 15-character fields from 106 (importer and manufacturer cards, flag, packing, kind).</summary>
    Private Shared Function Catalog3(manufacturer As String, packing As String, kind As String) As String
        ' 105 + 15 spaces place the manufacturer card at 1-based position 121, the flag at 136,
        ' the packing at 151 and the kind from 166; each field is padded to 15 characters, and the
        ' kind ends the string.
        Return Space(105) & Space(15) & manufacturer.PadRight(15) & "1".PadRight(15) & packing.PadRight(15) & kind
    End Function

    ''' <summary>Starts the program's servers from a settings file holding the declarations server; gives its window.</summary>
    Private Shared Function Start(Optional settings As String = "") As MainForm
        ExportFolder = Directory.CreateDirectory(Path.Combine(DataFolder, Guid.NewGuid().ToString("N"))).FullName
        Dim file As String = Path.Combine(DataFolder, Guid.NewGuid().ToString("N") & ".config")
        ' AutoStart makes StartAutoStartServers open the declarations window, GlobalExchangeFolder
        ' sends exports to this test's folder, and ",1," takes partner group 1, the group of every
        ' partner inserted above; extra settings go inside the Server element.
        IO.File.WriteAllText(file, "<UtilityCenter><Server Id=""1"" Type=""WarehouseProAlcoholicDeclarations.WarehouseProAlcoholicDeclarations.WarehouseProAlcoholicDeclarations"">" &
            "<Setting Name=""AutoStart"" Value=""True""/><Setting Name=""GlobalExchangeFolder"" Value=""" & ExportFolder & """/>" &
            "<Setting Name=""PartnersGroupsIDList"" Value="",1,""/>" & settings & "</Server></UtilityCenter>")
        GlobalData.Config = New UtilityCenterConfig(file)
        ' Servers is cleared before loading, so Servers(0) is the server of this settings file and
        ' not one left by an earlier test.
        ServerHost.Servers.Clear()
        ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory)
        ' Starting may show message boxes, which would block the test without an answer.
        Answering(AddressOf ServerHost.StartAutoStartServers)
        ' Single needs exactly one main window open, so each earlier test must have closed its own
        ' window through CloseAll.
        Return Application.OpenForms.OfType(Of MainForm)().Single()
    End Function

    ''' <summary>
    ''' Runs an action while a background thread answers the dialogs it opens: message boxes with
    ''' the answer given, a FieldsForm with the fields given (by caption) filled in.
    ''' </summary>
    Private Shared Sub Answering(action As Action, Optional answer As DialogResult = DialogResult.OK, Optional fields As Dictionary(Of String, String) = Nothing)
        ' The answerer polls all open forms every 100 ms and sets results through BeginInvoke, so
        ' the change runs on the dialog's own UI thread; errors while the form list changes are
        ' swallowed, and only the interrupt ends the loop.
        Dim answerer As New Thread(Sub()
                                       Try
                                           Do
                                               Try
                                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                       ' Message boxes are recognised as forms whose type
                                                       ' is declared inside MessageBox.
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
            ' The action runs on the calling thread, where a modal dialog blocks it until the
            ' answerer closes that dialog.
            action()
        Finally
            ' Interrupt raises ThreadInterruptedException at the answerer's next sleep, and Join
            ' waits until it has ended, so no stray answer reaches the next test's dialogs.
            answerer.Interrupt()
            answerer.Join()
        End Try
    End Sub

    Private Shared Sub Fill(dialog As Form, fields As Dictionary(Of String, String))
        ' The fields are taken from the first container in the form, where each input is expected
        ' right after its label; the loop stops at the second-to-last control so that i + 1 always
        ' exists.
        Dim controls As Control() = dialog.Controls(0).Controls.Cast(Of Control)().ToArray()
        For i As Integer = 0 To controls.Length - 2
            Dim value As String = Nothing
            ' The trailing ':' is trimmed, so a label "КПП:" matches the key "КПП"; fields whose
            ' caption is not in the dictionary keep their values.
            If TypeOf controls(i) Is Label AndAlso fields.TryGetValue(controls(i).Text.TrimEnd(":"c), value) Then controls(i + 1).Text = value
        Next
        dialog.DialogResult = DialogResult.OK
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        ' The search descends into nested containers, and the first control with that name is
        ' used.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Click(form As Form, button As String, Optional answer As DialogResult = DialogResult.OK, Optional fields As Dictionary(Of String, String) = Nothing)
        Answering(Sub() Find(Of Button)(form, button).PerformClick(), answer, fields)
    End Sub

    ''' <summary>Chooses a declaration type of the main window and runs it for the second quarter of 2025 with the XML export.</summary>
    Private Shared Sub Run(form As MainForm, type As Integer)
        ' The tests use type 0 for form 07, 1 for form 08, 2 for the journal and 3 for the check;
        ' period 1 with these dates is the second quarter, exported as ПризПериодОтч 6.
        Find(Of ComboBox)(form, "cmbDeclarationType").SelectedIndex = type
        Find(Of ComboBox)(form, "cmbPeriod").SelectedIndex = 1
        Find(Of NumericUpDown)(form, "udYear").Value = 2025
        Find(Of DateTimePicker)(form, "dtpDateStart").Value = New Date(2025, 4, 1)
        Find(Of DateTimePicker)(form, "dtpDateEnd").Value = New Date(2025, 6, 30)
        Dim exportToXml As CheckBox = Find(Of CheckBox)(form, "chbExportToXML")
        Assert.True(exportToXml.Visible)
        exportToXml.Checked = True
        Click(form, "btnOK")
    End Sub

    ''' <summary>Exports what the declaration window prepared; gives the file written.</summary>
    Private Shared Function Export(pattern As String) As String
        ' OK opens a DataEditForm with the prepared data, and its Export button writes the file
        ' into ExportFolder.
        Click(Application.OpenForms.OfType(Of DataEditForm)().Single(), "btnExport")
        ' Single fails if the export wrote no file or more than one matching file.
        Return Directory.GetFiles(ExportFolder, pattern).Single()
    End Function

    ''' <summary>Closes every window, as closing the main one stops the server.</summary>
    Private Shared Sub CloseAll()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
    End Sub

    Private Shared Function Movement(declaration As XDocument, shop As String, kind As String) As String()
        ' Picks the shop's turnover by name, then that shop's row for one product kind, and then
        ' that row's Движение element.
        Dim flow As XElement = declaration.Descendants("ОбъемОборота").Single(Function(o) o.Attribute("Наим").Value = shop).Elements("Оборот").
            Single(Function(o) o.Attribute("П000000000003").Value = kind).Element("СведПроизвИмпорт").Element("Движение")
        ' For n from 6 to 20 this reads the 15 attributes П100000000006 through П100000000020, in
        ' order.
        Return Enumerable.Range(6, 15).Select(Function(n) flow.Attribute("П1000000000" & n.ToString("00")).Value).ToArray()
    End Function

    <Fact>
    Public Sub Declaration7()
        Dim form As MainForm = Start()
        Try
            Run(form, 0)
            Dim declaration As XDocument = XDocument.Load(Export("R1_7701234567_07_*.xml"))
            Dim period As XElement = declaration.Root.Element("ФормаОтч")
            ' The form number, the period sign of the second quarter and the year are checked
            ' together.
            Assert.Equal({"07", "6", "2025"}, {period.Attribute("НомФорм").Value, period.Attribute("ПризПериодОтч").Value, period.Attribute("ГодПериодОтч").Value})
            ' Stock 5 dal; bought 2 from the wholesaler, 0.05 returned by a client, 0.2 produced; sold 1.5, 0.1 written off, 0.5 sent to the other shop.
            Assert.Equal({"5.00000", "0.00000", "2.00000", "0.00000", "2.00000", "0.05000", "0.20000", "0.00000", "2.25000", "1.50000", "0.10000", "0.00000", "0.50000", "2.10000", "5.15000"},
                         Movement(declaration, "Магазин 1", "200"))
            ' In the second shop, the 0.5 dal received from the first shop is the eighth value, at
            ' index 7.
            Assert.Equal("0.50000", Movement(declaration, "Магазин 2", "200")(7))
            ' Beer, kind 500, is absent from form 07 and is the only turnover in form 08.
            Assert.Empty(declaration.Descendants("Оборот").Where(Function(o) o.Attribute("П000000000003").Value = "500"))
            Dim purchase As XElement = declaration.Descendants("Поставщик").Single()
            ' The purchase of 40 bottles from partner 3 on 5 April, booked as Acct 2, becomes 40 ×
            ' 0.5 l = 2.00000 dal.
            Assert.Equal({"3", "05.04.2025", "2", "2.00000"}, {purchase.Attribute("ИдПостав").Value, purchase.Attribute("П200000000013").Value, purchase.Attribute("П200000000014").Value, purchase.Attribute("П200000000016").Value})
            ' S1's licence "Б@000777@…" is exported as its first two fields joined by a comma.
            Assert.Equal("Б,000777", declaration.Descendants("Поставщики").Single().Element("Лицензия").Attribute("П000000000011").Value)
            Assert.Equal("ЗАО Кристалл", declaration.Descendants("ПроизводителиИмпортеры").Single().Attribute("П000000000004").Value)
            Using db As Database = OpenDatabase()
                Assert.Equal(3, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM HistoryAlko WHERE Type = 0 AND ProductionCode = 200")))
            End Using
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub Declaration8()
        Dim form As MainForm = Start()
        Try
            Run(form, 1)
            Dim declaration As XDocument = XDocument.Load(Export("R1_7701234567_08_*.xml"))
            ' Beer in the first shop is 24 × 0.5 l = 1.2 dal bought and 12 × 0.5 l = 0.6 dal sold,
            ' which leaves 0.6 dal.
            Assert.Equal({"0.00000", "0.00000", "1.20000", "0.00000", "1.20000", "0.00000", "0.00000", "0.00000", "1.20000", "0.60000", "0.00000", "0.00000", "0.00000", "0.60000", "0.60000"},
                         Movement(declaration, "Магазин 1", "500"))
            Assert.Single(declaration.Descendants("Оборот"))
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub Journal()
        Dim form As MainForm = Start()
        Try
            Run(form, 2)
            Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
            ' The journal is SpreadsheetML, and each Row is flattened to its cell values joined by
            ' '|'.
            Dim rows As String() = XDocument.Load(Export("Journal_7701234567_2025-04-01_2025-06-30.xls")).Descendants(ss + "Row").Select(Function(row) String.Join("|", row.Elements().Select(Function(cell) cell.Value))).ToArray()
            ' Only the two sales in the quarter are listed, the vodka of 10 April and the beer of
            ' 20 April; the July sale and the moves between objects are not.
            Assert.Equal({"№|Дата продажи|Объект|Код вида продукции|Наименование|Объем тары, л|Количество", "1|10.04.2025|Магазин 1|200|Водка 0,5|0.5|30", "2|20.04.2025|Магазин 1|500|Пиво 0,5|0.5|12"}, rows)
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub FsrarCheck()
        Dim form As MainForm = Start()
        Try
            Run(form, 3)
            Dim check As PDF417ExportForm = Application.OpenForms.OfType(Of PDF417ExportForm)().Single()
            Dim code As String = "22N0000123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789ABCDEFGHIJKLMNOP"
            ' The same valid code is given twice and a short lowercase code once; the export holds
            ' the valid code once and reports the short one as invalid.
            Find(Of TextBox)(check, "tbCodes").Text = code & vbCrLf & "22n000" & vbCrLf & code
            Click(check, "btnExport")
            Assert.Equal({code}, IO.File.ReadAllLines(Directory.GetFiles(ExportFolder, "PDF417_*.txt").Single()))
            Assert.EndsWith("Неверные коды: 22n000", Find(Of Label)(check, "lblInfo").Text)
        Finally
            CloseAll()
        End Try
    End Sub

    ''' <summary>A corrective nil declaration has its number and no turnover; the window opens next on the declaration chosen last.</summary>
    <Fact>
    Public Sub CorrectiveNilDeclarationAndTheChoiceKept()
        Dim form As MainForm = Start()
        Try
            ' Clearing the first-type box and giving number 2 makes the declaration corrective,
            ' and the nil box removes all turnover.
            Find(Of CheckBox)(form, "chbIsFirstType").Checked = False
            Find(Of TextBox)(form, "tbCorrectionNumber").Text = "2"
            Find(Of CheckBox)(form, "chbIsNullType").Checked = True
            Run(form, 1)
            Dim declaration As XDocument = XDocument.Load(Export("R1_7701234567_08_*.xml"))
            Assert.Equal("2", declaration.Root.Element("ФормаОтч").Element("Корректирующая").Attribute("НомерКорр").Value)
            Assert.Empty(declaration.Descendants("Оборот"))
            ' A nil declaration still lists both declared shops, each without any Оборот.
            Assert.Equal(2, declaration.Descendants("ОбъемОборота").Count())
            CloseAll()
            form = Start()
            ' After reopening, the window shows the type, period index and year chosen last, so
            ' the choice is kept between starts.
            Assert.Equal({1, 1, 2025}, {Find(Of ComboBox)(form, "cmbDeclarationType").SelectedIndex, Find(Of ComboBox)(form, "cmbPeriod").SelectedIndex, CInt(Find(Of NumericUpDown)(form, "udYear").Value)})
        Finally
            CloseAll()
        End Try
    End Sub

    <Theory>
    <InlineData(True, 0)>
    <InlineData(False, 1)>
    Public Sub InactiveKindsAreLeftOutWhenIgnored(ignore As Boolean, declared As Integer)
        Using db As Database = OpenDatabase()
            ' Wine of kind 211 gets one sale on 5 May from object 1; the two cases show it is left
            ' out when BoolOption0 is True and declared when it is False.
            db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Catalog3) VALUES ('W', 'Вино', ?)", Catalog3("000000001234", "0.75", "211"))
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) SELECT 2, 11, ID, 1, 1, 1, -1, ? FROM goods WHERE Code = 'W'", New Date(2025, 5, 5))
        End Using
        Try
            ' Joining the Boolean to a string writes "True" or "False" into the setting.
            Run(Start("<Setting Name=""BoolOption0"" Value=""" & ignore & """/>"), 0)
            Assert.Equal(declared, XDocument.Load(Export("R1_7701234567_07_*.xml")).Descendants("Оборот").Count(Function(o) o.Attribute("П000000000003").Value = "211"))
        Finally
            CloseAll()
            ' The wine rows are removed, so form 07 in the other tests has no kind 211.
            Using db As Database = OpenDatabase()
                db.ExecuteNonQuery("DELETE FROM operations WHERE Acct = 11")
                db.ExecuteNonQuery("DELETE FROM goods WHERE Code = 'W'")
            End Using
        End Try
    End Sub

    ''' <summary>Opening the window reports goods and suppliers with wrong alcohol data, and gives producers and suppliers empty licences.</summary>
    <Fact>
    Public Sub OpeningChecksGoodsAndPartnersAndFillsMissingLicences()
        Using db As Database = OpenDatabase()
            ' The packing "1,5л" is not a number and uses a comma, which gives the two packing
            ' entries in the log; S2's Bulstat "123" gives the supplier entry.
            db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Catalog3) VALUES ('X1', 'Коньяк', ?)", Catalog3("000000001234", "1,5л", "200"))
            db.ExecuteNonQuery("INSERT INTO partners (Code, Company, Bulstat, TaxNo, GroupID) VALUES ('S2', 'ИП Петров', '123', '770901001', 1)")
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, Date) SELECT 1, 12, g.ID, p.ID, 3, 1, 1, ? FROM goods g, partners p WHERE g.Code = 'X1' AND p.Code = 'S2'", New Date(2024, 5, 5))
            ' Emptying the licences of partner 2 and partner 3 lets opening fill both with the
            ' "Пусто" entry; partner 2's ends in 1 and partner 3's ends in 0.
            db.ExecuteNonQuery("UPDATE partners SET BankVATName = '' WHERE ID = 2")
            db.ExecuteNonQuery("UPDATE partners SET Note1 = '' WHERE ID = 3")
            Try
                Start()
                Dim log As String = IO.File.ReadAllText(Managers.Logger.LogFileName)
                Assert.Contains("X1 - (Расфасовка.Не число)", log)
                Assert.Contains("X1 - (Расфасовка.Разделитель запятая)", log)
                Assert.Contains("S2 - (ИНН поставщика не заполнен или указан не верно)", log)
                Assert.Equal({"Пусто@Пусто@01.01.2016@01.01.2016@03@Пусто@1", "Пусто@Пусто@01.01.2016@01.01.2016@03@Пусто@0"},
                             {db.ExecuteScalar("SELECT BankVATName FROM partners WHERE ID = 2"), db.ExecuteScalar("SELECT Note1 FROM partners WHERE ID = 3")})
            Finally
                CloseAll()
                ' The added rows are removed so the later tests keep their original goods and
                ' partners.
                db.ExecuteNonQuery("DELETE FROM operations WHERE Acct = 12")
                db.ExecuteNonQuery("DELETE FROM goods WHERE Code = 'X1'")
                db.ExecuteNonQuery("DELETE FROM partners WHERE Code = 'S2'")
            End Try
        End Using
    End Sub

    ''' <summary>A licence added is saved with its type 06, and deleted again.</summary>
    <Fact>
    Public Sub CompanyLicenceIsAddedAndDeleted()
        Dim form As MainForm = Start()
        Try
            Click(form, "btnAddLicense")
            ' Add Licence appends a second row after the existing licence, and that row is then
            ' filled cell by cell.
            Dim grid As DataGridView = Find(Of DataGridView)(form, "dgvCompanyLicenses")
            Dim values As String() = {"В", "000456", "01.02.2024", "01.02.2029", "", "ФСРАР"}
            ' Column 4 is left blank, and the saved value shows type 06 in its place; the second
            ' licence is saved to Note2.
            For Each i As Integer In {0, 1, 2, 3, 5}
                grid.Rows(1).Cells(i).Value = values(i)
            Next
            Click(form, "btnSaveLicense")
            Using db As Database = OpenDatabase()
                Assert.Equal({"А@000123@01.01.2020@01.01.2030@06@ФСРАР", "В@000456@01.02.2024@01.02.2029@06@ФСРАР"},
                             {db.ExecuteScalar("SELECT Note1 FROM registration WHERE Code = '999'"), db.ExecuteScalar("SELECT Note2 FROM registration WHERE Code = '999'")})
                grid.ClearSelection()
                ' Deleting acts on the selected row, and the Yes answer to the confirmation clears
                ' Note2.
                grid.Rows(1).Selected = True
                Click(form, "btnDelLicense", DialogResult.Yes)
                Assert.Equal("", db.ExecuteScalar("SELECT Note2 FROM registration WHERE Code = '999'"))
            End Using
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub SupplierLicencesAreSavedAndDeleted()
        Dim form As MainForm = Start()
        Try
            Dim grid As DataGridView = Find(Of DataGridView)(form, "dgvSuppliersLicenses")
            ' Rows are found by the company name in column 6 because row positions are not fixed.
            Dim row As Func(Of String, DataGridViewRow) = Function(company) grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) r.Cells(6).Value.ToString() = company)
            ' Edit mode comes first so that the issuer cell in column 5 can be changed and saved.
            Click(form, "btnEditLicenseSupplier")
            row("ООО Оптторг").Cells(5).Value = "ФСРАР по ЦФО"
            Click(form, "btnSaveSupplier")
            grid.ClearSelection()
            row("ЗАО Кристалл").Selected = True
            ' Deleting the producer's licence empties partner 2's BankVATName and drops its row
            ' from the grid.
            Click(form, "btnDelLicenseSupplier", DialogResult.Yes)
            Using db As Database = OpenDatabase()
                Assert.Equal({"Б@000777@01.01.2021@01.01.2031@08@ФСРАР по ЦФО@0", ""}, {db.ExecuteScalar("SELECT BankVATName FROM partners WHERE ID = 3"), db.ExecuteScalar("SELECT BankVATName FROM partners WHERE ID = 2")})
            End Using
            Assert.Equal({"ООО Оптторг"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(6).Value.ToString()))
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub ObjectsAreAddedEditedAndDeleted()
        Dim form As MainForm = Start()
        Try
            ' Only КПП and street are filled in; the new row is the third one, for object 3, and
            ' its address is the company's address with the street replaced.
            Click(form, "btnAddObject", fields:=New Dictionary(Of String, String) From {{"КПП", "770101009"}, {"Улица", "Складская"}})
            Dim grid As DataGridView = Find(Of DataGridView)(form, "dgvObjects")
            Assert.Equal({"Склад", "643^101000^77^^^Складская^1^^^", "770101009"}, {grid.Rows(2).Cells(2).Value, grid.Rows(2).Cells(3).Value, grid.Rows(2).Cells(4).Value})
            ' CurrentCell decides which row Edit and Delete act on.
            grid.CurrentCell = grid.Rows(2).Cells(2)
            Click(form, "btnEditObject", fields:=New Dictionary(Of String, String) From {{"КПП", "770101010"}})
            Assert.Equal("770101010", grid.Rows(2).Cells(4).Value)
            grid.CurrentCell = grid.Rows(2).Cells(2)
            Click(form, "btnDeleteObject", DialogResult.Yes)
            Using db As Database = OpenDatabase()
                ' After the delete, only the two shops inserted by the shared constructor are
                ' left.
                Assert.Equal(2, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM ObjectsAlko")))
            End Using
        Finally
            CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub TheSettingsGridShowsThePartnerGroupsAndTheOption()
        Start().Close()
        ' The view is built over Servers(0), the server that Start loaded, and it lists the
        ' settings the grid shows.
        Dim shown As ComponentModel.PropertyDescriptorCollection = New PropertyGridExt.ServerSettingsView(ServerHost.Servers(0)).GetProperties()
        Assert.NotNull(shown("PartnersGroupsIDList"))
        Assert.Equal("Игнорировать неактивные коды алкопродукции", shown("BoolOption0").DisplayName)
    End Sub

    <Fact>
    Public Sub CompanyDetailsAreSaved()
        Dim form As MainForm = Start()
        Try
            ' The chief accountant replaces the second '^' part of MOL, while the address is saved
            ' unchanged.
            Click(form, "btnChangeAddress", fields:=New Dictionary(Of String, String) From {{"Телефон", "+74951111111"}, {"Главный бухгалтер", "Сидорова Ольга Петровна"}})
            Using db As Database = OpenDatabase()
                Assert.Equal({"+74951111111", "Иванов Иван Иванович^Сидорова Ольга Петровна", "643^101000^77^^^Тверская^1^^^"},
                             {db.ExecuteScalar("SELECT Phone FROM registration WHERE Code = '999'"), db.ExecuteScalar("SELECT MOL FROM registration WHERE Code = '999'"), db.ExecuteScalar("SELECT Address FROM registration WHERE Code = '999'")})
            End Using
        Finally
            CloseAll()
        End Try
    End Sub

End Class
