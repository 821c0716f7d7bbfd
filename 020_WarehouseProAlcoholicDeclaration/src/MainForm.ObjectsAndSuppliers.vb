Imports System.Globalization

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly CompanyCaptions As String() = {"Фирма", "ИНН", "КПП", "Телефон", "E-mail", "Руководитель", "Главный бухгалтер", "Город"}
    Private ReadOnly ObjectCaptions As String() = {"КПП"}
    ' The parts of an address in the order of the "^"-separated text that ReadCompanyInfo reads.
    Private ReadOnly AddressCaptions As String() = {"Код страны", "Индекс", "Код региона", "Район", "Населенный пункт", "Улица", "Дом", "Корпус", "Квартира", "Литера"}

    ''' <summary>
    ''' The period of the declaration: the quarter of cmbPeriod in the year of udYear, whose FSRAR
    ''' code (3, 6, 9, 0) is periodIndex; the journal takes the dates of the two pickers. StartDate
    ''' and EndDate are written yyyy-MM-dd.
    ''' </summary>
    Private Sub PrepareDates()
        selectedYear = udYear.Value.ToString(CultureInfo.InvariantCulture)
        periodIndex = (cmbPeriod.SelectedIndex + 1) * 3 Mod 12
        Dim first As New Date(CInt(udYear.Value), cmbPeriod.SelectedIndex * 3 + 1, 1)
        Dim last As Date = first.AddMonths(3).AddDays(-1)
        If CType(cmbDeclarationType.SelectedItem, ComboItem).Value = DeclarationTypes.Journal Then
            first = dtpDateStart.Value.Date
            last = dtpDateEnd.Value.Date
        End If
        StartDate = first.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        EndDate = last.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' Fills the objects grid with the warehouse objects kept in ObjectsAlko, their address and
    ''' KPP, and the object's code as its FSRAR ID.
    ''' </summary>
    Private Sub ReadObjects()
        dgvObjects.Rows.Clear()
        ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT A.ID, A.ObjectID, O.Name, A.Address, A.KPP, O.Code FROM ObjectsAlko A INNER JOIN Objects O ON O.ID = A.ObjectID ORDER BY A.ID")
        For Each row As DataRow In ds.Tables(0).Rows
            dgvObjects.Rows.Add(row.ItemArray)
        Next
        ds = Nothing
    End Sub

    ''' <summary>
    ''' The journal is made for the dates of the two pickers, a declaration for a quarter of a
    ''' year: each shows its own fields where the other's lie.
    ''' </summary>
    Private Sub cmbDeclarationType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDeclarationType.SelectedIndexChanged
        Dim byDates As Boolean = CType(cmbDeclarationType.SelectedItem, ComboItem).Value = DeclarationTypes.Journal
        dtpDateStart.Visible = byDates
        dtpDateEnd.Visible = byDates
        cmbPeriod.Visible = Not byDates
        udYear.Visible = Not byDates
        lblYear.Visible = Not byDates
    End Sub

    ''' <summary>Blinks the notice that CheckforDictionary shows with the timer.</summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        lblInfo.Visible = Not lblInfo.Visible
    End Sub

    ''' <summary>
    ''' Edits the company's registration (code 999), or adds it when there is none: head and
    ''' accountant kept as "MOL^Accountant", the address as its ten parts joined by "^".
    ''' </summary>
    Private Sub btnChangeAddress_Click(sender As Object, e As EventArgs) Handles btnChangeAddress.Click
        Using form As New FieldsForm(btnChangeAddress.Text, CompanyCaptions.Concat(AddressCaptions).ToArray(), {Company, INN, KPP, Phone, Email, MOL, Accountant, City, CodeCountry, Indeks, CodeRegion, Raion, NaselPunkt, Street, Nomer, Korpus, Kvart, Litera})
            If form.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim v As String() = form.Values
            Dim values As Object() = {v(0), v(5) & "^" & v(6), v(7), String.Join("^", v, 8, 10), v(3), v(4), v(1), v(2)}
            If TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE registration SET company = ?, mol = ?, city = ?, address = ?, phone = ?, email = ?, bulstat = ?, taxno = ? WHERE code LIKE '999'", values) = 0 Then
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO registration (company, mol, city, address, phone, email, bulstat, taxno, code) VALUES (?, ?, ?, ?, ?, ?, ?, ?, '999')", values)
            End If
        End Using
        ReadCompanyInfo()
    End Sub

    ''' <summary>Adds a warehouse object not listed yet, with its KPP and address (the company's at first).</summary>
    Private Sub btnAddObject_Click(sender As Object, e As EventArgs) Handles btnAddObject.Click
        Dim objects As DataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Name FROM Objects WHERE ID NOT IN (SELECT ObjectID FROM ObjectsAlko) ORDER BY ID").Tables(0)
        If objects.Rows.Count = 0 Then Exit Sub
        Using form As New FieldsForm(btnAddObject.Text, ObjectCaptions.Concat(AddressCaptions).ToArray(), {KPP, CodeCountry, Indeks, CodeRegion, Raion, NaselPunkt, Street, Nomer, Korpus, Kvart, Litera}, objects)
            If form.ShowDialog(Me) = DialogResult.OK Then
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO ObjectsAlko (ObjectID, Address, KPP) VALUES (?, ?, ?)", form.SelectedValue, String.Join("^", form.Values, 1, 10), form.Values(0))
            End If
        End Using
        ReadObjects()
        Me.btnOK.Enabled = dgvObjects.Rows.Count <> 0
    End Sub

    Private Sub btnEditObject_Click(sender As Object, e As EventArgs) Handles btnEditObject.Click
        If dgvObjects.CurrentRow Is Nothing Then Exit Sub
        Dim row As DataGridViewRow = dgvObjects.CurrentRow
        Dim address As String() = (row.Cells(3).Value.ToString() & "^^^^^^^^^").Split("^"c)
        Using form As New FieldsForm(row.Cells(2).Value.ToString(), ObjectCaptions.Concat(AddressCaptions).ToArray(), {row.Cells(4).Value.ToString()}.Concat(address.Take(10)).ToArray())
            If form.ShowDialog(Me) = DialogResult.OK Then
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE ObjectsAlko SET Address = ?, KPP = ? WHERE ID = ?", String.Join("^", form.Values, 1, 10), form.Values(0), row.Cells(0).Value)
            End If
        End Using
        ReadObjects()
    End Sub

    Private Sub btnDeleteObject_Click(sender As Object, e As EventArgs) Handles btnDeleteObject.Click
        If dgvObjects.CurrentRow Is Nothing Then Exit Sub
        If MessageBox.Show("Желаете удалить подразделение: " & dgvObjects.CurrentRow.Cells(2).Value.ToString() & " ?", "Внимание!", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("DELETE FROM ObjectsAlko WHERE ID = ?", dgvObjects.CurrentRow.Cells(0).Value)
            ReadObjects()
            Me.btnOK.Enabled = dgvObjects.Rows.Count <> 0
        End If
    End Sub

    ''' <summary>Adds the partner chosen in the list to the licences, to be filled in and saved.</summary>
    Private Sub btnAddSupplierToTable_Click(sender As Object, e As EventArgs) Handles btnAddSupplierToTable.Click
        If cmbPartners.SelectedValue Is Nothing Then Exit Sub
        Dim partner As DataRow = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("SELECT Company, ID, Bulstat, TaxNo FROM partners WHERE ID = ?", New Object() {cmbPartners.SelectedValue}).Tables(0).Rows(0)
        dgvSuppliersLicenses.Rows.Add("", "", "", "", "", "", partner(0), partner(1), partner(2), partner(3), 0)
        WorkWithPartner = "add"
        dgvSuppliersLicenses.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgvSuppliersLicenses.ReadOnly = False
        Me.cmbPartners.Visible = False
        Me.btnAddSupplierToTable.Visible = False
    End Sub

    ''' <summary>
    ''' Writes the licences back as their six columns and the producer flag joined by "@": a
    ''' producer's into BankVATName; a supplier's into Note1 when the partner has a card number
    ''' (where the window reads it from), else into BankVATName.
    ''' </summary>
    Private Sub btnSaveSupplier_Click(sender As Object, e As EventArgs) Handles btnSaveSupplier.Click
        dgvSuppliersLicenses.EndEdit()
        For Each row As DataGridViewRow In dgvSuppliersLicenses.Rows
            Dim producer As String = If(Convert.ToString(row.Cells(10).Value) = "1", "1", "0")
            Dim licence As String = String.Join("@", Enumerable.Range(0, 6).Select(Function(i) Convert.ToString(row.Cells(i).Value))) & "@" & producer
            If producer = "1" OrElse TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET Note1 = ? WHERE ID = ? AND CardNumber <> ''", licence, row.Cells(7).Value) = 0 Then
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET BankVATName = ? WHERE ID = ?", licence, row.Cells(7).Value)
            End If
        Next
        EndSupplierEditing()
    End Sub

    Private Sub btnCancelSupplier_Click(sender As Object, e As EventArgs) Handles btnCancelSupplier.Click
        EndSupplierEditing()
    End Sub

    ''' <summary>Ends adding or editing: the buttons as before and the licences read again.</summary>
    Private Sub EndSupplierEditing()
        WorkWithPartner = ""
        Me.cmbPartners.Visible = False
        Me.btnAddSupplierToTable.Visible = False
        Me.btnAddLicenseSupplier.Enabled = True
        Me.btnEditLicenseSupplier.Enabled = True
        Me.btnDelLicenseSupplier.Enabled = True
        ReadPartnersLicenses()
    End Sub

End Class
