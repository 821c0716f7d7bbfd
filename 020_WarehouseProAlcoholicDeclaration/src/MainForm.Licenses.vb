' Prepares and edits the data behind an alcohol declaration and then hands it to an export or
' print step. ReadCompanyInfo loads the company's registration row into form fields, fills the
' object picker, and then calls ReadMyLicense, ReadPartnersLicenses and ReadObjects in that order.
' Both license grids are rebuilt from "@"-separated text held in the registration and partners
' tables, and are written back in the same format when saved or deleted. The buttons switch each
' grid between a read-only row-selection mode and an editable cell mode. The OK handler stores the
' last chosen declaration type and period, then opens either a PDF417 export form or a data edit
' form that receives the loaded company data and the grids.
Imports System.ComponentModel
Imports System.Threading
Imports System.Xml
Imports System.IO
Imports System.Globalization
Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms
Imports Telbebex.Common.Export
Imports Telbebex.Data

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These controls are declared WithEvents so that the Handles clauses on the click handlers
    ''' below can attach to them.
    ''' </summary>
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents cmbPeriod As System.Windows.Forms.ComboBox
    Private WithEvents chbExportToXML As System.Windows.Forms.CheckBox
    Private WithEvents btnCancelSupplier As System.Windows.Forms.Button
    Private WithEvents btnSaveSupplier As System.Windows.Forms.Button
    Private WithEvents btnDelLicenseSupplier As System.Windows.Forms.Button
    Private WithEvents btnEditLicenseSupplier As System.Windows.Forms.Button
    Private WithEvents btnAddLicenseSupplier As System.Windows.Forms.Button
    Private WithEvents cmbPartners As System.Windows.Forms.ComboBox
    Private WithEvents btnAddSupplierToTable As System.Windows.Forms.Button
    Private WithEvents lblMol As System.Windows.Forms.Label
    Private WithEvents lblCompany As System.Windows.Forms.Label
    Private WithEvents chbIsFirstType As System.Windows.Forms.CheckBox
    Private WithEvents btnChangeAddress As System.Windows.Forms.Button
    Private WithEvents cmbDeclarationType As System.Windows.Forms.ComboBox
    Private WithEvents dgvObjects As System.Windows.Forms.DataGridView
    Private WithEvents cmbPrinters As System.Windows.Forms.ComboBox
    Private WithEvents cbSelectObject As System.Windows.Forms.ComboBox
    Private WithEvents PLicenseCompany As System.Windows.Forms.Panel
    Private WithEvents PLicencePartner As System.Windows.Forms.Panel
    Private WithEvents PObjects As System.Windows.Forms.Panel
    Private WithEvents PExportPrint As System.Windows.Forms.Panel
    Private WithEvents lblInfo As System.Windows.Forms.Label
    Private WithEvents btnAddLicense As System.Windows.Forms.Button
    Private WithEvents btnEditLicense As System.Windows.Forms.Button
    Private WithEvents btnDelLicense As System.Windows.Forms.Button
    Private WithEvents btnSaveLicense As System.Windows.Forms.Button
    Private WithEvents btnCancelLicense As System.Windows.Forms.Button
    ''' <summary>
    ''' This timer is enabled together with lblInfo once CheckforDictionary has replaced any
    ''' caption.
    ''' </summary>
    Private WithEvents Timer1 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Renames the placeholder captions in the Russian dictionary resource. It uses the first of
    ''' two install locations where the file exists, keeps a one-time backup copy, rewrites the
    ''' matching lines and shows the info label if anything was replaced.
    ''' </summary>
    Public Sub CheckforDictionary()

        Dim DictionaryFilePath As String = ""
        Dim isChange As Boolean = False

        If File.Exists("C:\Program Files\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml") Then
            DictionaryFilePath = "C:\Program Files\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml"
            ' The backup is made only if none exists yet, so the first unmodified file is kept
            ' across runs; a failed copy is ignored and the rewrite still goes ahead.
            If Not File.Exists("C:\Program Files\Telbebex\Warehouse Pro\Resources\Dictionary.ru_original.xml") Then
                Try
                    File.Copy("C:\Program Files\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml", "C:\Program Files\Telbebex\Warehouse Pro\Resources\Dictionary.ru_original.xml")
                Catch ex As Exception
                End Try
            End If


        ElseIf File.Exists("C:\Program files (x86)\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml") Then
            DictionaryFilePath = "C:\Program files (x86)\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml"
            If Not File.Exists("C:\Program files (x86)\Telbebex\Warehouse Pro\Resources\Dictionary.ru_original.xml") Then
                Try
                    File.Copy("C:\Program files (x86)\Telbebex\Warehouse Pro\Resources\Dictionary.ru.xml", "C:\Program files (x86)\Telbebex\Warehouse Pro\Resources\Dictionary.ru_original.xml")
                Catch ex As Exception
                End Try
            End If
        ElseIf DictionaryFilePath = "" Then
            Exit Sub
        End If

        ' Any read or write error is swallowed, so a missing permission leaves the dictionary
        ' unchanged without telling the user.
        Try
            Dim filedata() As String = File.ReadAllLines(DictionaryFilePath)
            For i = 0 To filedata.Length - 1
                ' Each match replaces the whole line with a bare value element, so anything else
                ' on that line, including its indentation, is dropped. The checks run in sequence
                ' on the same line, but once a line is replaced it no longer holds any other
                ' placeholder.
                If filedata(i).Contains("<value>Местоположение 1</value>") Then
                    filedata(i) = "<value>Код производителя</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Местоположение 2</value>") Then
                    filedata(i) = "<value>Товарно-тран. накладная</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Местоположение 3</value>") Then
                    filedata(i) = "<value>Таможенной декларация</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Местоположение 4</value>") Then
                    filedata(i) = "<value>Таможенной декларация(1)</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Mercator</value>") Then
                    filedata(i) = "<value>Алкоголь (1)</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Mr.Bricolage</value>") Then
                    filedata(i) = "<value>Расфасовка (л.)</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Praktiker</value>") Then
                    filedata(i) = "<value>Код продукции</value>"
                    isChange = True
                End If
                If filedata(i).Contains("<value>Maxima</value>") Then
                    filedata(i) = "<value>ИД производителя</value>"
                    isChange = True
                End If
            Next
            ' The file is written back whenever reading succeeded, even if no line changed.
            Using sw As System.IO.StreamWriter = New StreamWriter(DictionaryFilePath)
                For Each line As String In filedata
                    sw.WriteLine(line)
                Next
            End Using
        Catch ex As Exception
        End Try

        ' isChange is true only if at least one placeholder was found, and it triggers the visible
        ' notice.
        If isChange Then
            lblInfo.Visible = True
            Timer1.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Чтение таблицы Registration
    ''' </summary>
    Sub ReadCompanyInfo()

        ' Only the registration row whose code is '999' is read. Column positions used below: 0
        ' company, 1 mol, 2 city, 3 address, 4 phone, 5 email, 6 bulstat (stored as INN), 7 taxno
        ' (stored as KPP).
        ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("select company,mol,city,address,phone,email,bulstat,taxno from registration where code like '999'")
        ' If the row is missing, or the mol or address text has too few parts, an exception lands
        ' in the Catch. The fields assigned before the failure keep their new values, and the
        ' panels are locked until an address is added.
        Try

            INN = ds.Tables(0).Rows(0).Item(6).ToString
            lblCompany.Text = "Фирма: " & ds.Tables(0).Rows(0).Item(0).ToString & "(ИНН: " & INN & ")"
            KPP = ds.Tables(0).Rows(0).Item(7).ToString
            Email = ds.Tables(0).Rows(0).Item(5).ToString
            Phone = ds.Tables(0).Rows(0).Item(4).ToString
            Company = ds.Tables(0).Rows(0).Item(0).ToString

            ' The mol text holds two names joined by "^": the first is the manager and the second
            ' the accountant. For "Ivanov^Petrova", MOL is "Ivanov" and Accountant is "Petrova"; a
            ' value without "^" makes index 1 fail.
            Dim arrMOL = ds.Tables(0).Rows(0).Item(1).ToString.Split("^"c)
            MOL = arrMOL(0).ToString
            lblMol.Text = "Руководитель: " & arrMOL(0).ToString
            Accountant = arrMOL(1).ToString
            City = ds.Tables(0).Rows(0).Item(2).ToString

            Dim Address() As String
            ' The address is ten "^"-separated parts in fixed order: country code, index, region
            ' code, district, settlement, street, house number, building, flat and letter. Fewer
            ' than ten parts throws before the panels are enabled.
            Address = Split(ds.Tables(0).Rows(0).Item(3).ToString, "^")
            City = ds.Tables(0).Rows(0).Item(2).ToString
            CodeCountry = Address(0)
            Indeks = Address(1)
            CodeRegion = Address(2)
            Raion = Address(3)
            NaselPunkt = Address(4)
            Street = Address(5)
            Nomer = Address(6)
            Korpus = Address(7)
            Kvart = Address(8)
            Litera = Address(9)

            ' The four panels are enabled only once the full company record has been parsed, so
            ' declarations cannot be prepared without it.
            Me.PLicenseCompany.Enabled = True
            Me.PLicencePartner.Enabled = True
            Me.PObjects.Enabled = True
            Me.PExportPrint.Enabled = True

            ds = Nothing

            ' The button caption shows whether an address record exists to change ("Изменить") or
            ' must be added ("Добавить").
            Me.btnChangeAddress.Text = "Изменить"

        Catch ex As Exception
            Me.PLicenseCompany.Enabled = False
            Me.PLicencePartner.Enabled = False
            Me.PObjects.Enabled = False
            Me.PExportPrint.Enabled = False

            Me.btnChangeAddress.Text = "Добавить"
        End Try

        ' The object picker lists every row of Objects ordered by ID, and the first one is
        ' selected.
        ds1 = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT Name, ID FROM Objects ORDER BY ID")
        cbSelectObject.DataSource = ds1.Tables(0)
        cbSelectObject.DisplayMember = "Name"
        cbSelectObject.ValueMember = "ID"
        cbSelectObject.SelectedIndex = 0

        ' The grids are filled after the company data, in this order, on every call.
        ReadMyLicense()

        ReadPartnersLicenses()

        ReadObjects()

    End Sub

    ''' <summary>
    ''' Rebuilds the company license grid from note1 and note2 of the registration row and sets the
    ''' add, edit and delete buttons from the resulting row count.
    ''' </summary>
    Private Sub ReadMyLicense()
        dgvCompanyLicenses.Rows.Clear()
        Dim MyLicense1 As String = ""
        Dim MyLicense2 As String = ""


        ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT Note1 AS [License1], note2 AS [License2] FROM registration WHERE Code LIKE '999'")

        ' If several rows match, the values from the last row are the ones used.
        For Each row In ds.Tables(0).Rows
            MyLicense1 = row(0).ToString
            MyLicense2 = row(1).ToString
        Next

        'заполняем dgB по п.2.3
        Dim MyLicense As String()
        ' Each note is split on "@", and only the first six parts become the six cells of a row.
        ' "s@n@a@b@06@x" gives one row, while a note with fewer than six parts, or of one
        ' character or less, adds nothing.
        If Len(MyLicense1) > 1 Then
            MyLicense = Split(MyLicense1, "@")
            If MyLicense.Length >= 6 Then
                dgvCompanyLicenses.Rows.Add(MyLicense(0).ToString, MyLicense(1).ToString, MyLicense(2).ToString, MyLicense(3).ToString, MyLicense(4).ToString, MyLicense(5).ToString)
            End If

        End If
        If Len(MyLicense2) > 1 Then
            MyLicense = Split(MyLicense2, "@")
            If MyLicense.Length >= 6 Then
                dgvCompanyLicenses.Rows.Add(MyLicense(0).ToString, MyLicense(1).ToString, MyLicense(2).ToString, MyLicense(3).ToString, MyLicense(4).ToString, MyLicense(5).ToString)
            End If
        End If


        'устанавливаем доступность кнопок
        If dgvCompanyLicenses.Rows.Count = 2 Then
            Me.btnAddLicense.Enabled = False
        End If
        'устанавливаем доступность кнопок
        If dgvCompanyLicenses.Rows.Count = 1 Then
            Me.btnAddLicense.Enabled = True 'закрыть кнопку при кол-ве строк =2
            Me.btnDelLicense.Enabled = True
            Me.btnEditLicense.Enabled = True
        End If

        'устанавливаем доступность кнопок
        If dgvCompanyLicenses.Rows.Count = 0 Then

            Me.btnDelLicense.Enabled = False
            Me.btnEditLicense.Enabled = False
            Me.btnAddLicense.Enabled = True
        End If

        ds = Nothing

    End Sub
    ''' <summary>
    ''' Fills the supplier license grid from two sources on the partners table: the BankVATName text
    ''' of partners in the configured groups, and the Note1 text of those partners that also have a
    ''' card number. Cells 0–5 hold the license parts, 6–9 the company, ID, bulstat and tax number,
    ''' and 10 the number-with-series value.
    ''' </summary>
    Private Sub ReadPartnersLicenses()
        dgvSuppliersLicenses.Rows.Clear()


        Dim MyLicense As String()
        ' PartnersGroupIn is inserted as a list of group IDs inside IN (...).
        ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT BankVATName, Company, ID, Bulstat, TaxNo FROM partners WHERE BankVATName <> '' AND GroupID IN (" & PartnersGroupIn & ")")

        Dim numberWithSeriesN As Integer

        For i = 0 To ds.Tables(0).Rows.Count - 1
            ' BankVATName is split on "@". If it has fewer than six parts, the Add throws, and
            ' that partner is reported by ID and skipped while the loop goes on.
            MyLicense = Split(ds.Tables(0).Rows(i).Item("BankVATName").ToString, "@")
            numberWithSeriesN = 0
            Try
                ' The seventh part is used only if it is numeric; otherwise the grid shows 0. For
                ' "a@b@c@d@e@f@3" the last cell is 3.
                If MyLicense.Length >= 7 AndAlso IsNumeric(MyLicense(6)) Then
                    numberWithSeriesN = CInt(MyLicense(6))
                End If

                dgvSuppliersLicenses.Rows.Add(MyLicense(0).ToString, MyLicense(1).ToString, MyLicense(2).ToString, MyLicense(3).ToString, MyLicense(4).ToString, MyLicense(5).ToString, ds.Tables(0).Rows(i).Item(1).ToString, ds.Tables(0).Rows(i).Item(2).ToString, ds.Tables(0).Rows(i).Item(3).ToString, ds.Tables(0).Rows(i).Item(4).ToString, numberWithSeriesN)
            Catch ex As Exception
                MessageBox.Show(String.Format("​Ошибка загрузки данных о партнере с ID {0}", ds.Tables(0).Rows(i)("ID")), "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Next

        Dim MyLicense2 As String = ""
        Dim MyLicense3 As New ArrayList

        ds1 = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("select Note1,company,id,bulstat,taxno from partners where Note1<>'' AND GroupID IN (" & PartnersGroupIn & ") AND CardNumber <> ''")


        ' The Note1 rows are read the same way but without the per-row error message; if the
        ' seventh part is missing or cannot be converted, the value stays 0.
        For i = 0 To ds1.Tables(0).Rows.Count - 1
            MyLicense2 = ds1.Tables(0).Rows(i).Item(0).ToString
            MyLicense3.Clear()
            MyLicense3.AddRange(Split(MyLicense2, "@"))
            Dim numberWithSeriesN2 As Integer = 0
            Try
                numberWithSeriesN2 = MyLicense3(6)
            Catch ex As Exception
            End Try
            dgvSuppliersLicenses.Rows.Add(MyLicense3(0).ToString, MyLicense3(1).ToString, MyLicense3(2).ToString, MyLicense3(3).ToString, MyLicense3(4).ToString, MyLicense3(5).ToString, ds1.Tables(0).Rows(i).Item(1).ToString, ds1.Tables(0).Rows(i).Item(2).ToString, ds1.Tables(0).Rows(i).Item(3).ToString, ds1.Tables(0).Rows(i).Item(4).ToString, numberWithSeriesN2)
        Next


        ' Trailing spaces are trimmed from cell 8 (bulstat) on every row, whichever source it came
        ' from.
        If dgvSuppliersLicenses.Rows.Count > 0 Then
            For i = 0 To dgvSuppliersLicenses.Rows.Count - 1
                dgvSuppliersLicenses.Rows(i).Cells(8).Value = RTrim(dgvSuppliersLicenses.Rows(i).Cells(8).Value.ToString)
            Next
        Else
            Me.btnEditLicenseSupplier.Enabled = False
            Me.btnDelLicenseSupplier.Enabled = False
        End If

        ' The grid is always left read-only in row selection mode, with Save and Cancel hidden, as
        ' its normal viewing state.
        Me.btnCancelSupplier.Visible = False
        Me.btnSaveSupplier.Visible = False
        dgvSuppliersLicenses.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvSuppliersLicenses.ReadOnly = True

    End Sub
    ''' <summary>
    ''' Prints the report file on the printer chosen in cmbPrinters, using the first table of the
    ''' given dataset as its data source.
    ''' </summary>
    Private Sub PrintRPTPage(ByVal filename As String, ByVal ds1 As DataSet)
        Dim rptDoc As ReportDocument = New ReportDocument
        Dim rptViewer As CrystalReportViewer = New CrystalReportViewer
        rptDoc.Load(filename)

        rptDoc.SetDataSource(ds1.Tables(0))

        rptViewer.ReportSource = rptDoc

        rptDoc.PrintOptions.PrinterName = cmbPrinters.SelectedItem
        ' This prints one collated copy; 0 for both the start and end page means all pages.
        rptDoc.PrintToPrinter(1, True, 0, 0)
        ' ds1 here is the parameter, which hides the form field of the same name, so only the
        ' local reference is cleared.
        ds1 = Nothing
        rptViewer.Dispose()
        rptDoc.Dispose()

    End Sub
#Region "Кнопки"
    Private Sub ButtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Pending UI messages are processed before the database work below blocks the form.
        Application.DoEvents()

        PrepareDates()

        'Сохраняем последний тип и период выгрузки
        Try
            ' The last declaration choice is kept in one Configuration row. Its value is the type
            ' index, then the period index, then selectedYear; for example, indices 1 and 3 give
            ' "13" followed by the year. The row is inserted with UserID -1 if it does not exist,
            ' or updated by its ID if it does.
            Dim SelectedDeclare As String = CStr(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("SELECT TOP 1 [ID] FROM [Configuration] WHERE [key]='configkey0217'"))
            If SelectedDeclare = vbNullString Then
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO [Configuration] ([key], [Value], [UserID]) Values ('configkey0217', '{cmbDeclarationType.SelectedIndex.ToString + cmbPeriod.SelectedIndex.ToString + selectedYear}', '-1')")
            Else
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery($"UPDATE [Configuration] SET [Value]='{cmbDeclarationType.SelectedIndex.ToString + cmbPeriod.SelectedIndex.ToString + selectedYear}' WHERE ID = {SelectedDeclare}")
            End If
        Catch ex As Exception
            MsgBox("Ошибка чтения\записи конфигурации.")
        End Try

        ' The selected ComboItem carries a DeclarationTypes value. FsrarCheck opens only the
        ' PDF417 export form; every other type opens the data edit form, and only if XML export is
        ' checked.
        Select Case DirectCast(DirectCast(Me.cmbDeclarationType.SelectedItem, ComboItem).Value, DeclarationTypes)
            Case DeclarationTypes.FsrarCheck
                Dim pdf417Form = New PDF417ExportForm() With {
                    .ExportFolder = ExportFolder
                }
                pdf417Form.Show()
                Exit Select
            Case Else
                If chbExportToXML.Checked Then
                    ' The edit form receives the period, the company and address fields read by
                    ' ReadCompanyInfo, and the three grids themselves, so it sees their current
                    ' rows rather than what is stored in the database.
                    Dim DataEditForm As New DataEditForm With {
                        .DebugModule = DebugModule,
                        .DebugMessageSQL = DebugMessageSQL,
                        .DatabaseType = DatabaseType,
                        .CheckFirstDecl = chbIsFirstType.Checked,
                        .IgnoreInactiveCodes = IgnoreInactiveCodes,
                        .ExportFolder = ExportFolder,
                        .DeclarationType = CType(CType(cmbDeclarationType.SelectedItem, ComboItem).Value, DeclarationTypes),
                        .StartDate = Me.StartDate,
                        .EndDate = Me.EndDate,
                        .SelectedYear = selectedYear,
                        .BoxCorrectionNumber = tbCorrectionNumber.Text,
                        .ExportPeriodMonth = periodIndex,
                        .PartnersGroupIn = PartnersGroupIn,
                        .ExternalCompanyLicenses = dgvCompanyLicenses,
                        .ExternalSuppliersLicenses = dgvSuppliersLicenses,
                        .ExternalObjects = dgvObjects,
                        .ExportNull = chbIsNullType.Checked,
                        .Company = Company,
                        .MOL = MOL,
                        .Accountant = Accountant,
                        .Email = Email,
                        .KPP = KPP,
                        .INN = INN,
                        .Phone = Phone,
                        .CodeCountry = CodeCountry,
                        .PostCode = PostCode,
                        .CodeRegion = CodeRegion,
                        .Raion = Raion,
                        .City = City,
                        .NaselPunkt = NaselPunkt,
                        .Street = Street,
                        .Indeks = Indeks,
                        .Nomer = Nomer,
                        .Korpus = Korpus,
                        .Litera = Litera,
                        .Kvart = Kvart
                        }

                    DataEditForm.Show()
                End If


        End Select
    End Sub
    ''' <summary>
    ''' Adds an empty company license row with cell 4 set to "06", then switches the grid into cell
    ''' editing with only Save and Cancel available.
    ''' </summary>
    Private Sub ButtAddLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddLicense.Click

        dgvCompanyLicenses.Enabled = True
        dgvCompanyLicenses.Rows.Add()
        dgvCompanyLicenses.Rows(dgvCompanyLicenses.Rows.Count - 1).Cells(4).Value = "06"

        'Устанавливаем доступность кнопок
        Me.btnAddLicense.Enabled = False
        Me.btnDelLicense.Enabled = False
        Me.btnEditLicense.Enabled = False
        Me.btnSaveLicense.Visible = True
        Me.btnCancelLicense.Visible = True
        dgvCompanyLicenses.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgvCompanyLicenses.ReadOnly = False

    End Sub
    ''' <summary>
    ''' Puts the existing company license rows into cell editing without adding a row; Save or
    ''' Cancel ends the mode.
    ''' </summary>
    Private Sub ButtEditLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditLicense.Click

        dgvCompanyLicenses.Enabled = True
        'Устанавливаем доступность кнопок
        Me.btnAddLicense.Enabled = False
        Me.btnDelLicense.Enabled = False
        Me.btnEditLicense.Enabled = False
        Me.btnSaveLicense.Visible = True
        Me.btnCancelLicense.Visible = True
        dgvCompanyLicenses.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgvCompanyLicenses.ReadOnly = False

    End Sub
    ''' <summary>
    ''' Restores the buttons from the current row count and reloads the grid from the database,
    ''' which throws away unsaved edits or an added row.
    ''' </summary>
    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelLicense.Click
        'устанавливаем доступность кнопок
        If dgvCompanyLicenses.Rows.Count < 2 Then
            Me.btnAddLicense.Enabled = True 'закрыть кнопку при кол-ве строк =2
        Else
            Me.btnAddLicense.Enabled = False
        End If

        If dgvCompanyLicenses.Rows.Count > 0 Then
            Me.btnDelLicense.Enabled = True
            Me.btnEditLicense.Enabled = True
        End If

        Me.btnSaveLicense.Visible = False
        Me.btnCancelLicense.Visible = False

        dgvCompanyLicenses.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvCompanyLicenses.ReadOnly = True

        ReadMyLicense()
    End Sub
    Private Sub ButtSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveLicense.Click
        SaveLicences()
    End Sub
    ''' <summary>
    ''' Checks that both date cells of every row parse as dd.mm.yyyy, joins each row's cells with
    ''' "@", and stores the first row in note1 and the second in note2. A null cell throws inside
    ''' the Try and leads to the "fill in all data" message.
    ''' </summary>
    Private Sub SaveLicences()
        Dim Value As String = ""
        Dim Value2 As String = ""
        Try


            ' When the grid has no rows this block is skipped, so nothing is written to the
            ' database.
            If dgvCompanyLicenses.Rows.Count > 0 Then

                For i = 0 To dgvCompanyLicenses.Rows.Count - 1
                    Dim arr2 As String = dgvCompanyLicenses.Rows(i).Cells(2).Value.ToString
                    Dim arr3 As String = dgvCompanyLicenses.Rows(i).Cells(3).Value.ToString
                    Try
                        ' The German culture accepts dates of the form dd.mm.yyyy, which matches
                        ' the format named in the message. The first invalid date stops the save
                        ' before anything is written.
                        DateTime.Parse(arr2, New CultureInfo("de-DE", False))
                    Catch
                        MsgBox("В поле 'Дата' введены недействительные данные: " + arr2 + vbCrLf + "Формат: дд.мм.гггг")
                        Exit Sub
                    End Try
                    Try
                        DateTime.Parse(arr3, New CultureInfo("de-DE", False))
                    Catch
                        MsgBox("В поле 'Дата' введены недействительные данные: " + arr3 + vbCrLf + "Формат: дд.мм.гггг")
                        Exit Sub
                    End Try
                Next

                ' Last counts rows: row 0 builds Value and every later row builds Value2. Vendo
                ' counts the cells in the current row so that "@" goes only between cells. Two
                ' rows of six cells give Value "c0@c1@c2@c3@c4@c5" and Value2 in the same form,
                ' and with one row Value2 stays empty, which clears note2.
                Dim Vendo As Integer = 0
                Dim Last As String = 0
                For j = 0 To dgvCompanyLicenses.Rows.Count - 1
                    For i = 0 To dgvCompanyLicenses.Columns.Count - 1
                        If Last = 0 Then
                            If Vendo = 0 Then
                                Value = dgvCompanyLicenses.Rows(j).Cells(i).Value
                            Else
                                Value = Value + "@" + dgvCompanyLicenses.Rows(j).Cells(i).Value.ToString
                            End If
                            Vendo = Vendo + 1
                        Else
                            If Vendo = 0 Then
                                Value2 = dgvCompanyLicenses.Rows(j).Cells(i).Value.ToString
                            Else
                                Value2 = Value2 + "@" + dgvCompanyLicenses.Rows(j).Cells(i).Value.ToString
                            End If
                            Vendo = Vendo + 1
                        End If
                    Next
                    Last = Last + 1
                    Vendo = 0
                Next

                'Сохраняем в БД
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("update registration set note1='" + Value.ToString().Replace("'", "''") + "',note2='" + Value2.ToString().Replace("'", "''") + "' where code like '999'")

            End If
            'устанавливаем доступность кнопок
            If dgvCompanyLicenses.Rows.Count < 2 Then
                Me.btnAddLicense.Enabled = True 'закрыть кнопку при кол-ве строк =2
            Else
                Me.btnAddLicense.Enabled = False
            End If

            If dgvCompanyLicenses.Rows.Count > 0 Then
                Me.btnDelLicense.Enabled = True
                Me.btnEditLicense.Enabled = True
            End If

            Me.btnSaveLicense.Visible = False
            Me.btnCancelLicense.Visible = False

            ' Moving focus away from the grid before reselecting it commits the cell that is still
            ' being edited.
            btnOK.Focus()
            dgvCompanyLicenses.Select()
            dgvCompanyLicenses.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvCompanyLicenses.ReadOnly = True

        Catch ex As Exception
            MsgBox("Заполните все данные в полях по лицензиям организации.", vbInformation, "Aлкогольная декларация")
        End Try
    End Sub
    ''' <summary>
    ''' Asks for confirmation using the series and number of the selected row, removes that row and
    ''' rewrites both notes through SaveLicences. If no row is selected, SelectedRows(0) throws and
    ''' the "no license selected" message is shown.
    ''' </summary>
    Private Sub ButtDelLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelLicense.Click

        Try

            Dim result As DialogResult = MessageBox.Show("​Желаете удалить следующую лицензию: серия:" & Me.dgvCompanyLicenses.SelectedRows(0).Cells(0).Value.ToString & " номер:" & Me.dgvCompanyLicenses.SelectedRows(0).Cells(1).Value.ToString & " ?", "Внимание!", MessageBoxButtons.YesNo)
            If result = DialogResult.Yes Then
                dgvCompanyLicenses.Rows.Remove(dgvCompanyLicenses.SelectedRows(0))
                SaveLicences()
            End If
        Catch ex As Exception
            MsgBox("Не выбрана лицензия", vbInformation, "Aлкогольная декларация")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the partner picker with partners from the configured groups that are not deleted and
    ''' do not already appear in the supplier grid. Each entry is shown as "company (bulstat,
    ''' taxno)".
    ''' </summary>
    Private Sub ButtAddLicenseSupplier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddLicenseSupplier.Click
        ' A starts as "1", which the query also excludes through id>1, so the NOT IN list is never
        ' empty and each grid ID is appended after a comma: IDs 5 and 12 give "1, 5, 12".
        Dim A As String = 1
        Me.cmbPartners.Visible = True
        For i = 0 To Me.dgvSuppliersLicenses.Rows.Count - 1
            If A.ToString = Nothing Then
                ' Parsing each ID as an integer and formatting it again means only digits and
                ' separators reach the SQL text; a non-numeric cell throws here.
                A = Integer.Parse(Me.dgvSuppliersLicenses.Rows(i).Cells(7).Value.ToString, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
            Else
                A = A + ", " + Integer.Parse(Me.dgvSuppliersLicenses.Rows(i).Cells(7).Value.ToString, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
            End If
        Next
        ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("select company + ' (' + Bulstat + ', ' + TaxNo + ')' AS [Company] ,id from partners where id>1 AND Deleted=0 AND GroupID IN (" & PartnersGroupIn & ") AND ID NOT IN (" & A & ") order by company ")

        Me.cmbPartners.DataSource = ds.Tables(0)
        Me.cmbPartners.DisplayMember = "Company"
        Me.cmbPartners.ValueMember = "id"

        Me.btnAddSupplierToTable.Visible = True
        Me.btnAddLicenseSupplier.Enabled = False
        Me.btnEditLicenseSupplier.Enabled = False
        Me.btnDelLicenseSupplier.Enabled = False

        Me.btnSaveSupplier.Visible = True
        Me.btnCancelSupplier.Visible = True

        Me.btnAddLicenseSupplier.Visible = True

    End Sub
    ''' <summary>
    ''' Marks the partner work mode as "edit" and makes the supplier grid editable cell by cell,
    ''' showing Save and Cancel.
    ''' </summary>
    Private Sub ButtEditLicenseSupplier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditLicenseSupplier.Click
        WorkWithPartner = "edit"
        Me.btnSaveSupplier.Visible = True
        Me.btnCancelSupplier.Visible = True
        dgvSuppliersLicenses.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgvSuppliersLicenses.ReadOnly = False

    End Sub
    ''' <summary>
    ''' After confirmation, clears the BankVATName of the partner whose ID is in cell 7 and then
    ''' removes the row from the grid. With no selected row, the exception leads to the "no license
    ''' selected" message.
    ''' </summary>
    Private Sub ButtDelLicenseSupplier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelLicenseSupplier.Click
        Try
            Dim result As DialogResult = MessageBox.Show("​Желаете удалить следующую лицензию: серия:" & Me.dgvSuppliersLicenses.SelectedRows(0).Cells(0).Value.ToString & " номер:" & Me.dgvSuppliersLicenses.SelectedRows(0).Cells(1).Value.ToString & " ?", "Внимание!", MessageBoxButtons.YesNo)
            If result = DialogResult.Yes Then
                Dim partnerId As Integer = Integer.Parse(Me.dgvSuppliersLicenses.SelectedRows(0).Cells(7).Value.ToString, CultureInfo.InvariantCulture)
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET BankVATName='' WHERE ID=" + partnerId.ToString(CultureInfo.InvariantCulture) + "")
                dgvSuppliersLicenses.Rows.Remove(dgvSuppliersLicenses.SelectedRows(0))
            End If
        Catch ex As Exception
            MsgBox("Не выбрана лицензия", vbInformation, "Aлкогольная декларация")
        End Try
    End Sub

#End Region

End Class
