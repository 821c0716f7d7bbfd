Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Schema
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Partial Public Class MainForm

    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.chbPrint = New System.Windows.Forms.CheckBox()
        Me.cmbPeriod = New System.Windows.Forms.ComboBox()
        Me.lblPeriod = New System.Windows.Forms.Label()
        Me.chbExportToXML = New System.Windows.Forms.CheckBox()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.dgvCompanyLicenses = New System.Windows.Forms.DataGridView()
        Me.colCompanyLicensesSerial = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCompanyLicensesNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCompanyLicensesDateFrom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCompanyLicensesDateTo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCompanyLicensesType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colCompanyLicensesIssuedBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dtpDateEnd = New System.Windows.Forms.DateTimePicker()
        Me.dtpDateStart = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbDeclarationType = New System.Windows.Forms.ComboBox()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me.cmbPrinters = New System.Windows.Forms.ComboBox()
        Me.cbSelectObject = New System.Windows.Forms.ComboBox()
        Me.cmbPartners = New System.Windows.Forms.ComboBox()
        Me.btnCancelSupplier = New System.Windows.Forms.Button()
        Me.btnSaveSupplier = New System.Windows.Forms.Button()
        Me.btnDelLicenseSupplier = New System.Windows.Forms.Button()
        Me.btnEditLicenseSupplier = New System.Windows.Forms.Button()
        Me.btnAddLicenseSupplier = New System.Windows.Forms.Button()
        Me.dgvSuppliersLicenses = New System.Windows.Forms.DataGridView()
        Me.colSuppliersLicensesSerial = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesDateFrom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesDateTo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colSuppliersLicensesIssuedBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesINN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesKPP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuppliersLicensesProducer = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.lblMol = New System.Windows.Forms.Label()
        Me.lblSelectObject = New System.Windows.Forms.Label()
        Me.tbCorrectionNumber = New System.Windows.Forms.TextBox()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.chbIsCorrectionType = New System.Windows.Forms.CheckBox()
        Me.chbIsFirstType = New System.Windows.Forms.CheckBox()
        Me.dgvObjects = New System.Windows.Forms.DataGridView()
        Me.colObjectsID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObjectsObjectiD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObjectsName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObjectsAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObjectsKPP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObjectsFsrarID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PCompany = New System.Windows.Forms.Panel()
        Me.btnChangeAddress = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PLicenseCompany = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.lblCompanyLicenses = New System.Windows.Forms.Label()
        Me.btnAddLicense = New System.Windows.Forms.Button()
        Me.btnEditLicense = New System.Windows.Forms.Button()
        Me.btnDelLicense = New System.Windows.Forms.Button()
        Me.btnSaveLicense = New System.Windows.Forms.Button()
        Me.btnCancelLicense = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblDigit2 = New System.Windows.Forms.Label()
        Me.PLicencePartner = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnAddSupplierToTable = New System.Windows.Forms.Button()
        Me.lblLicenses = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblDigit3 = New System.Windows.Forms.Label()
        Me.PObjects = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.chbEdit = New System.Windows.Forms.CheckBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblDepartments = New System.Windows.Forms.Label()
        Me.btnAddObject = New System.Windows.Forms.Button()
        Me.btnEditObject = New System.Windows.Forms.Button()
        Me.btnDeleteObject = New System.Windows.Forms.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.lblDigit4 = New System.Windows.Forms.Label()
        Me.PExportPrint = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.lblDigit5 = New System.Windows.Forms.Label()
        Me.chbIsNullType = New System.Windows.Forms.CheckBox()
        Me.udYear = New System.Windows.Forms.NumericUpDown()
        Me.PInfoError = New System.Windows.Forms.Panel()
        Me.rtbInfoError = New System.Windows.Forms.RichTextBox()
        Me.lblInfoError = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dgvCompanyLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvSuppliersLicenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PCompany.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PLicenseCompany.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PLicencePartner.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.PObjects.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.PExportPrint.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.udYear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PInfoError.SuspendLayout()
        Me.SuspendLayout()
        '
        'chbPrint
        '
        Me.chbPrint.AutoSize = True
        Me.chbPrint.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chbPrint.ForeColor = System.Drawing.Color.Black
        Me.chbPrint.Location = New System.Drawing.Point(700, 7)
        Me.chbPrint.Name = "chbPrint"
        Me.chbPrint.Size = New System.Drawing.Size(67, 17)
        Me.chbPrint.TabIndex = 2
        Me.chbPrint.Text = "Печать"
        Me.chbPrint.UseVisualStyleBackColor = True
        Me.chbPrint.Visible = False
        '
        'cmbPeriod
        '
        Me.cmbPeriod.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPeriod.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriod.FormattingEnabled = True
        Me.cmbPeriod.Items.AddRange(New Object() {"I квартал", "II квартал", "III квартал", "IV квартал"})
        Me.cmbPeriod.Location = New System.Drawing.Point(121, 28)
        Me.cmbPeriod.Name = "cmbPeriod"
        Me.cmbPeriod.Size = New System.Drawing.Size(104, 21)
        Me.cmbPeriod.TabIndex = 5
        '
        'lblPeriod
        '
        Me.lblPeriod.AutoSize = True
        Me.lblPeriod.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPeriod.ForeColor = System.Drawing.Color.Black
        Me.lblPeriod.Location = New System.Drawing.Point(40, 32)
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.Size = New System.Drawing.Size(56, 13)
        Me.lblPeriod.TabIndex = 6
        Me.lblPeriod.Text = "Период:"
        '
        'chbExportToXML
        '
        Me.chbExportToXML.AutoSize = True
        Me.chbExportToXML.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chbExportToXML.ForeColor = System.Drawing.Color.Black
        Me.chbExportToXML.Location = New System.Drawing.Point(588, 7)
        Me.chbExportToXML.Name = "chbExportToXML"
        Me.chbExportToXML.Size = New System.Drawing.Size(101, 17)
        Me.chbExportToXML.TabIndex = 8
        Me.chbExportToXML.Text = "Экспорт XML"
        Me.chbExportToXML.UseVisualStyleBackColor = True
        Me.chbExportToXML.Visible = True
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblYear.ForeColor = System.Drawing.Color.Black
        Me.lblYear.Location = New System.Drawing.Point(231, 33)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(33, 13)
        Me.lblYear.TabIndex = 9
        Me.lblYear.Text = "Год:"
        '
        'dgvCompanyLicenses
        '
        Me.dgvCompanyLicenses.AllowUserToAddRows = False
        Me.dgvCompanyLicenses.AllowUserToDeleteRows = False
        Me.dgvCompanyLicenses.AllowUserToResizeRows = False
        Me.dgvCompanyLicenses.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvCompanyLicenses.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.dgvCompanyLicenses.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvCompanyLicenses.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvCompanyLicenses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCompanyLicenses.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCompanyLicensesSerial, Me.colCompanyLicensesNumber, Me.colCompanyLicensesDateFrom, Me.colCompanyLicensesDateTo, Me.colCompanyLicensesType, Me.colCompanyLicensesIssuedBy})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ActiveCaption
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvCompanyLicenses.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvCompanyLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCompanyLicenses.Location = New System.Drawing.Point(38, 26)
        Me.dgvCompanyLicenses.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvCompanyLicenses.Name = "dgvCompanyLicenses"
        Me.dgvCompanyLicenses.ReadOnly = True
        Me.dgvCompanyLicenses.RowHeadersVisible = False
        Me.dgvCompanyLicenses.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCompanyLicenses.Size = New System.Drawing.Size(734, 65)
        Me.dgvCompanyLicenses.TabIndex = 12
        '
        'colCompanyLicensesSerial
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCompanyLicensesSerial.DefaultCellStyle = DataGridViewCellStyle3
        Me.colCompanyLicensesSerial.FillWeight = 78.0!
        Me.colCompanyLicensesSerial.HeaderText = "Серия"
        Me.colCompanyLicensesSerial.MaxInputLength = 50
        Me.colCompanyLicensesSerial.MinimumWidth = 78
        Me.colCompanyLicensesSerial.Name = "colCompanyLicensesSerial"
        Me.colCompanyLicensesSerial.ReadOnly = True
        '
        'colCompanyLicensesNumber
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCompanyLicensesNumber.DefaultCellStyle = DataGridViewCellStyle4
        Me.colCompanyLicensesNumber.FillWeight = 79.0!
        Me.colCompanyLicensesNumber.HeaderText = "Номер"
        Me.colCompanyLicensesNumber.MaxInputLength = 50
        Me.colCompanyLicensesNumber.MinimumWidth = 79
        Me.colCompanyLicensesNumber.Name = "colCompanyLicensesNumber"
        Me.colCompanyLicensesNumber.ReadOnly = True
        '
        'colCompanyLicensesDateFrom
        '
        Me.colCompanyLicensesDateFrom.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "d"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.colCompanyLicensesDateFrom.DefaultCellStyle = DataGridViewCellStyle5
        Me.colCompanyLicensesDateFrom.FillWeight = 80.0!
        Me.colCompanyLicensesDateFrom.HeaderText = "С даты"
        Me.colCompanyLicensesDateFrom.MaxInputLength = 10
        Me.colCompanyLicensesDateFrom.MinimumWidth = 80
        Me.colCompanyLicensesDateFrom.Name = "colCompanyLicensesDateFrom"
        Me.colCompanyLicensesDateFrom.ReadOnly = True
        Me.colCompanyLicensesDateFrom.Width = 80
        '
        'colCompanyLicensesDateTo
        '
        Me.colCompanyLicensesDateTo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Format = "d"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.colCompanyLicensesDateTo.DefaultCellStyle = DataGridViewCellStyle6
        Me.colCompanyLicensesDateTo.FillWeight = 80.0!
        Me.colCompanyLicensesDateTo.HeaderText = "До даты"
        Me.colCompanyLicensesDateTo.MaxInputLength = 10
        Me.colCompanyLicensesDateTo.MinimumWidth = 80
        Me.colCompanyLicensesDateTo.Name = "colCompanyLicensesDateTo"
        Me.colCompanyLicensesDateTo.ReadOnly = True
        Me.colCompanyLicensesDateTo.Width = 80
        '
        'colCompanyLicensesType
        '
        Me.colCompanyLicensesType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCompanyLicensesType.DefaultCellStyle = DataGridViewCellStyle7
        Me.colCompanyLicensesType.DropDownWidth = 25
        Me.colCompanyLicensesType.FillWeight = 30.0!
        Me.colCompanyLicensesType.HeaderText = "Тип"
        Me.colCompanyLicensesType.Items.AddRange(New Object() {"01", "02", "03", "04", "05", "06", "07", "08", "10", "11"})
        Me.colCompanyLicensesType.MaxDropDownItems = 11
        Me.colCompanyLicensesType.MinimumWidth = 30
        Me.colCompanyLicensesType.Name = "colCompanyLicensesType"
        Me.colCompanyLicensesType.ReadOnly = True
        Me.colCompanyLicensesType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCompanyLicensesType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colCompanyLicensesType.Width = 45
        '
        'colCompanyLicensesIssuedBy
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCompanyLicensesIssuedBy.DefaultCellStyle = DataGridViewCellStyle8
        Me.colCompanyLicensesIssuedBy.FillWeight = 90.0!
        Me.colCompanyLicensesIssuedBy.HeaderText = "Кем выдана"
        Me.colCompanyLicensesIssuedBy.MaxInputLength = 256
        Me.colCompanyLicensesIssuedBy.MinimumWidth = 90
        Me.colCompanyLicensesIssuedBy.Name = "colCompanyLicensesIssuedBy"
        Me.colCompanyLicensesIssuedBy.ReadOnly = True
        '
        'dtpDateEnd
        '
        Me.dtpDateEnd.CustomFormat = "yyyy-MM-dd"
        Me.dtpDateEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateEnd.Location = New System.Drawing.Point(233, 29)
        Me.dtpDateEnd.MaxDate = New Date(2100, 12, 31, 0, 0, 0, 0)
        Me.dtpDateEnd.MinDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.dtpDateEnd.Name = "dtpDateEnd"
        Me.dtpDateEnd.Size = New System.Drawing.Size(104, 20)
        Me.dtpDateEnd.TabIndex = 29
        Me.dtpDateEnd.Value = New Date(2016, 1, 1, 0, 1, 0, 0)
        '
        'dtpDateStart
        '
        Me.dtpDateStart.CustomFormat = "yyyy-MM-dd"
        Me.dtpDateStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateStart.Location = New System.Drawing.Point(121, 29)
        Me.dtpDateStart.MaxDate = New Date(2100, 12, 31, 0, 0, 0, 0)
        Me.dtpDateStart.MinDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.dtpDateStart.Name = "dtpDateStart"
        Me.dtpDateStart.Size = New System.Drawing.Size(104, 20)
        Me.dtpDateStart.TabIndex = 28
        Me.dtpDateStart.Value = New Date(2016, 1, 1, 0, 1, 0, 0)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(40, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Тип:"
        '
        'cmbDeclarationType
        '
        Me.cmbDeclarationType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbDeclarationType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbDeclarationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDeclarationType.FormattingEnabled = True
        Me.cmbDeclarationType.Location = New System.Drawing.Point(121, 4)
        Me.cmbDeclarationType.Name = "cmbDeclarationType"
        Me.cmbDeclarationType.Size = New System.Drawing.Size(461, 21)
        Me.cmbDeclarationType.TabIndex = 22
        '
        'lblPrinter
        '
        Me.lblPrinter.AutoSize = True
        Me.lblPrinter.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPrinter.ForeColor = System.Drawing.Color.Black
        Me.lblPrinter.Location = New System.Drawing.Point(40, 55)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(60, 13)
        Me.lblPrinter.TabIndex = 9
        Me.lblPrinter.Text = "Принтер:"
        Me.lblPrinter.Visible = False
        '
        'cmbPrinters
        '
        Me.cmbPrinters.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPrinters.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrinters.FormattingEnabled = True
        Me.cmbPrinters.Items.AddRange(New Object() {"Коми"})
        Me.cmbPrinters.Location = New System.Drawing.Point(121, 52)
        Me.cmbPrinters.Name = "cmbPrinters"
        Me.cmbPrinters.Size = New System.Drawing.Size(217, 21)
        Me.cmbPrinters.TabIndex = 8
        Me.cmbPrinters.Visible = False
        '
        'cbSelectObject
        '
        Me.cbSelectObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSelectObject.FormattingEnabled = True
        Me.cbSelectObject.Location = New System.Drawing.Point(401, 47)
        Me.cbSelectObject.Name = "cbSelectObject"
        Me.cbSelectObject.Size = New System.Drawing.Size(177, 21)
        Me.cbSelectObject.TabIndex = 24
        '
        'cmbPartners
        '
        Me.cmbPartners.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbPartners.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbPartners.Font = New System.Drawing.Font("Verdana", 10.0!)
        Me.cmbPartners.FormattingEnabled = True
        Me.cmbPartners.Items.AddRange(New Object() {"I квартал", "I-II квартал", "I-II-III квартал", "I-II-III-IV квартал"})
        Me.cmbPartners.Location = New System.Drawing.Point(333, 1)
        Me.cmbPartners.Name = "cmbPartners"
        Me.cmbPartners.Size = New System.Drawing.Size(359, 24)
        Me.cmbPartners.TabIndex = 20
        Me.cmbPartners.Visible = False
        '
        'btnCancelSupplier
        '
        Me.btnCancelSupplier.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancelSupplier.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnCancelSupplier.Location = New System.Drawing.Point(264, -1)
        Me.btnCancelSupplier.Name = "btnCancelSupplier"
        Me.btnCancelSupplier.Size = New System.Drawing.Size(69, 28)
        Me.btnCancelSupplier.TabIndex = 18
        Me.btnCancelSupplier.Text = "Отмена"
        Me.btnCancelSupplier.UseVisualStyleBackColor = False
        Me.btnCancelSupplier.Visible = False
        '
        'btnSaveSupplier
        '
        Me.btnSaveSupplier.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnSaveSupplier.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnSaveSupplier.Location = New System.Drawing.Point(197, -1)
        Me.btnSaveSupplier.Name = "btnSaveSupplier"
        Me.btnSaveSupplier.Size = New System.Drawing.Size(69, 28)
        Me.btnSaveSupplier.TabIndex = 17
        Me.btnSaveSupplier.Text = "Запись"
        Me.btnSaveSupplier.UseVisualStyleBackColor = False
        Me.btnSaveSupplier.Visible = False
        '
        'btnDelLicenseSupplier
        '
        Me.btnDelLicenseSupplier.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnDelLicenseSupplier.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnDelLicenseSupplier.Location = New System.Drawing.Point(130, -1)
        Me.btnDelLicenseSupplier.Name = "btnDelLicenseSupplier"
        Me.btnDelLicenseSupplier.Size = New System.Drawing.Size(69, 28)
        Me.btnDelLicenseSupplier.TabIndex = 16
        Me.btnDelLicenseSupplier.Text = "Удалить"
        Me.btnDelLicenseSupplier.UseVisualStyleBackColor = False
        '
        'btnEditLicenseSupplier
        '
        Me.btnEditLicenseSupplier.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnEditLicenseSupplier.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnEditLicenseSupplier.Location = New System.Drawing.Point(0, -1)
        Me.btnEditLicenseSupplier.Name = "btnEditLicenseSupplier"
        Me.btnEditLicenseSupplier.Size = New System.Drawing.Size(132, 28)
        Me.btnEditLicenseSupplier.TabIndex = 15
        Me.btnEditLicenseSupplier.Text = "Изменить"
        Me.btnEditLicenseSupplier.UseVisualStyleBackColor = False
        '
        'btnAddLicenseSupplier
        '
        Me.btnAddLicenseSupplier.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnAddLicenseSupplier.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnAddLicenseSupplier.Location = New System.Drawing.Point(-1, -1)
        Me.btnAddLicenseSupplier.Name = "btnAddLicenseSupplier"
        Me.btnAddLicenseSupplier.Size = New System.Drawing.Size(69, 28)
        Me.btnAddLicenseSupplier.TabIndex = 14
        Me.btnAddLicenseSupplier.Text = "Добавить"
        Me.btnAddLicenseSupplier.UseVisualStyleBackColor = False
        Me.btnAddLicenseSupplier.Visible = False
        '
        'dgvSuppliersLicenses
        '
        Me.dgvSuppliersLicenses.AllowUserToAddRows = False
        Me.dgvSuppliersLicenses.AllowUserToDeleteRows = False
        Me.dgvSuppliersLicenses.AllowUserToResizeRows = False
        Me.dgvSuppliersLicenses.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvSuppliersLicenses.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.dgvSuppliersLicenses.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSuppliersLicenses.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.dgvSuppliersLicenses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSuppliersLicenses.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSuppliersLicensesSerial, Me.colSuppliersLicensesNumber, Me.colSuppliersLicensesDateFrom, Me.colSuppliersLicensesDateTo, Me.colSuppliersLicensesType, Me.colSuppliersLicensesIssuedBy, Me.colSuppliersLicensesName, Me.colSuppliersLicensesID, Me.colSuppliersLicensesINN, Me.colSuppliersLicensesKPP, Me.colSuppliersLicensesProducer})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.ActiveCaption
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvSuppliersLicenses.DefaultCellStyle = DataGridViewCellStyle10
        Me.dgvSuppliersLicenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSuppliersLicenses.Location = New System.Drawing.Point(38, 26)
        Me.dgvSuppliersLicenses.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvSuppliersLicenses.Name = "dgvSuppliersLicenses"
        Me.dgvSuppliersLicenses.ReadOnly = True
        Me.dgvSuppliersLicenses.RowHeadersVisible = False
        Me.dgvSuppliersLicenses.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvSuppliersLicenses.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSuppliersLicenses.Size = New System.Drawing.Size(734, 107)
        Me.dgvSuppliersLicenses.TabIndex = 12
        '
        'colSuppliersLicensesSerial
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colSuppliersLicensesSerial.DefaultCellStyle = DataGridViewCellStyle11
        Me.colSuppliersLicensesSerial.FillWeight = 45.0!
        Me.colSuppliersLicensesSerial.HeaderText = "Серия"
        Me.colSuppliersLicensesSerial.MaxInputLength = 50
        Me.colSuppliersLicensesSerial.MinimumWidth = 45
        Me.colSuppliersLicensesSerial.Name = "colSuppliersLicensesSerial"
        Me.colSuppliersLicensesSerial.ReadOnly = True
        '
        'colSuppliersLicensesNumber
        '
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colSuppliersLicensesNumber.DefaultCellStyle = DataGridViewCellStyle12
        Me.colSuppliersLicensesNumber.FillWeight = 45.0!
        Me.colSuppliersLicensesNumber.HeaderText = "Номер"
        Me.colSuppliersLicensesNumber.MaxInputLength = 50
        Me.colSuppliersLicensesNumber.MinimumWidth = 45
        Me.colSuppliersLicensesNumber.Name = "colSuppliersLicensesNumber"
        Me.colSuppliersLicensesNumber.ReadOnly = True
        '
        'colSuppliersLicensesDateFrom
        '
        Me.colSuppliersLicensesDateFrom.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle13.Format = "d"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.colSuppliersLicensesDateFrom.DefaultCellStyle = DataGridViewCellStyle13
        Me.colSuppliersLicensesDateFrom.FillWeight = 60.0!
        Me.colSuppliersLicensesDateFrom.HeaderText = "С даты"
        Me.colSuppliersLicensesDateFrom.MaxInputLength = 10
        Me.colSuppliersLicensesDateFrom.MinimumWidth = 60
        Me.colSuppliersLicensesDateFrom.Name = "colSuppliersLicensesDateFrom"
        Me.colSuppliersLicensesDateFrom.ReadOnly = True
        Me.colSuppliersLicensesDateFrom.Width = 70
        '
        'colSuppliersLicensesDateTo
        '
        Me.colSuppliersLicensesDateTo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.Format = "d"
        DataGridViewCellStyle14.NullValue = Nothing
        Me.colSuppliersLicensesDateTo.DefaultCellStyle = DataGridViewCellStyle14
        Me.colSuppliersLicensesDateTo.FillWeight = 60.0!
        Me.colSuppliersLicensesDateTo.HeaderText = "До даты"
        Me.colSuppliersLicensesDateTo.MaxInputLength = 10
        Me.colSuppliersLicensesDateTo.MinimumWidth = 60
        Me.colSuppliersLicensesDateTo.Name = "colSuppliersLicensesDateTo"
        Me.colSuppliersLicensesDateTo.ReadOnly = True
        Me.colSuppliersLicensesDateTo.Width = 75
        '
        'colSuppliersLicensesType
        '
        Me.colSuppliersLicensesType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colSuppliersLicensesType.DefaultCellStyle = DataGridViewCellStyle15
        Me.colSuppliersLicensesType.DropDownWidth = 25
        Me.colSuppliersLicensesType.FillWeight = 30.0!
        Me.colSuppliersLicensesType.HeaderText = "Тип"
        Me.colSuppliersLicensesType.Items.AddRange(New Object() {"01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11"})
        Me.colSuppliersLicensesType.MaxDropDownItems = 11
        Me.colSuppliersLicensesType.MinimumWidth = 30
        Me.colSuppliersLicensesType.Name = "colSuppliersLicensesType"
        Me.colSuppliersLicensesType.ReadOnly = True
        Me.colSuppliersLicensesType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSuppliersLicensesType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSuppliersLicensesType.Width = 45
        '
        'colSuppliersLicensesIssuedBy
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSuppliersLicensesIssuedBy.DefaultCellStyle = DataGridViewCellStyle16
        Me.colSuppliersLicensesIssuedBy.HeaderText = "Кем выдана"
        Me.colSuppliersLicensesIssuedBy.MaxInputLength = 256
        Me.colSuppliersLicensesIssuedBy.MinimumWidth = 100
        Me.colSuppliersLicensesIssuedBy.Name = "colSuppliersLicensesIssuedBy"
        Me.colSuppliersLicensesIssuedBy.ReadOnly = True
        '
        'colSuppliersLicensesName
        '
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSuppliersLicensesName.DefaultCellStyle = DataGridViewCellStyle17
        Me.colSuppliersLicensesName.FillWeight = 150.0!
        Me.colSuppliersLicensesName.HeaderText = "Поставщик"
        Me.colSuppliersLicensesName.MaxInputLength = 256
        Me.colSuppliersLicensesName.MinimumWidth = 150
        Me.colSuppliersLicensesName.Name = "colSuppliersLicensesName"
        Me.colSuppliersLicensesName.ReadOnly = True
        '
        'colSuppliersLicensesID
        '
        Me.colSuppliersLicensesID.FillWeight = 20.0!
        Me.colSuppliersLicensesID.HeaderText = "SupplierID"
        Me.colSuppliersLicensesID.MaxInputLength = 100
        Me.colSuppliersLicensesID.MinimumWidth = 20
        Me.colSuppliersLicensesID.Name = "colSuppliersLicensesID"
        Me.colSuppliersLicensesID.ReadOnly = True
        Me.colSuppliersLicensesID.Visible = False
        '
        'colSuppliersLicensesINN
        '
        Me.colSuppliersLicensesINN.FillWeight = 70.0!
        Me.colSuppliersLicensesINN.HeaderText = "ИНН"
        Me.colSuppliersLicensesINN.MaxInputLength = 30
        Me.colSuppliersLicensesINN.MinimumWidth = 70
        Me.colSuppliersLicensesINN.Name = "colSuppliersLicensesINN"
        Me.colSuppliersLicensesINN.ReadOnly = True
        '
        'colSuppliersLicensesKPP
        '
        Me.colSuppliersLicensesKPP.FillWeight = 65.0!
        Me.colSuppliersLicensesKPP.HeaderText = "КПП"
        Me.colSuppliersLicensesKPP.MaxInputLength = 30
        Me.colSuppliersLicensesKPP.MinimumWidth = 65
        Me.colSuppliersLicensesKPP.Name = "colSuppliersLicensesKPP"
        Me.colSuppliersLicensesKPP.ReadOnly = True
        '
        'colSuppliersLicensesProducer
        '
        Me.colSuppliersLicensesProducer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colSuppliersLicensesProducer.FalseValue = "0"
        Me.colSuppliersLicensesProducer.FillWeight = 60.0!
        Me.colSuppliersLicensesProducer.HeaderText = "Про-ль"
        Me.colSuppliersLicensesProducer.IndeterminateValue = "0"
        Me.colSuppliersLicensesProducer.MinimumWidth = 50
        Me.colSuppliersLicensesProducer.Name = "colSuppliersLicensesProducer"
        Me.colSuppliersLicensesProducer.ReadOnly = True
        Me.colSuppliersLicensesProducer.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colSuppliersLicensesProducer.ToolTipText = "Производитель"
        Me.colSuppliersLicensesProducer.TrueValue = "1"
        Me.colSuppliersLicensesProducer.Width = 50
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCompany.ForeColor = System.Drawing.Color.Black
        Me.lblCompany.Location = New System.Drawing.Point(40, 0)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(169, 16)
        Me.lblCompany.TabIndex = 2
        Me.lblCompany.Text = "Фирма: Не заполнено"
        '
        'lblMol
        '
        Me.lblMol.AutoSize = True
        Me.lblMol.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMol.ForeColor = System.Drawing.Color.Black
        Me.lblMol.Location = New System.Drawing.Point(40, 17)
        Me.lblMol.Name = "lblMol"
        Me.lblMol.Size = New System.Drawing.Size(226, 16)
        Me.lblMol.TabIndex = 0
        Me.lblMol.Text = "Руководитель: Не заполнено"
        '
        'lblSelectObject
        '
        Me.lblSelectObject.AutoSize = True
        Me.lblSelectObject.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSelectObject.ForeColor = System.Drawing.SystemColors.Window
        Me.lblSelectObject.Location = New System.Drawing.Point(346, 53)
        Me.lblSelectObject.Name = "lblSelectObject"
        Me.lblSelectObject.Size = New System.Drawing.Size(55, 13)
        Me.lblSelectObject.TabIndex = 26
        Me.lblSelectObject.Text = "Объект:"
        Me.lblSelectObject.Visible = False
        '
        'tbCorrectionNumber
        '
        Me.tbCorrectionNumber.Location = New System.Drawing.Point(465, 50)
        Me.tbCorrectionNumber.MaxLength = 3
        Me.tbCorrectionNumber.Name = "tbCorrectionNumber"
        Me.tbCorrectionNumber.Size = New System.Drawing.Size(98, 20)
        Me.tbCorrectionNumber.TabIndex = 3
        Me.tbCorrectionNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblNumber
        '
        Me.lblNumber.AutoSize = True
        Me.lblNumber.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumber.ForeColor = System.Drawing.Color.Black
        Me.lblNumber.Location = New System.Drawing.Point(438, 51)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(21, 14)
        Me.lblNumber.TabIndex = 2
        Me.lblNumber.Text = "№"
        '
        'chbIsCorrectionType
        '
        Me.chbIsCorrectionType.AutoSize = True
        Me.chbIsCorrectionType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chbIsCorrectionType.ForeColor = System.Drawing.Color.Black
        Me.chbIsCorrectionType.Location = New System.Drawing.Point(211, 51)
        Me.chbIsCorrectionType.Name = "chbIsCorrectionType"
        Me.chbIsCorrectionType.Size = New System.Drawing.Size(129, 17)
        Me.chbIsCorrectionType.TabIndex = 1
        Me.chbIsCorrectionType.Text = "Корректирующая"
        Me.chbIsCorrectionType.UseVisualStyleBackColor = True
        '
        'chbIsFirstType
        '
        Me.chbIsFirstType.AutoSize = True
        Me.chbIsFirstType.Checked = True
        Me.chbIsFirstType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbIsFirstType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chbIsFirstType.ForeColor = System.Drawing.Color.Black
        Me.chbIsFirstType.Location = New System.Drawing.Point(115, 51)
        Me.chbIsFirstType.Name = "chbIsFirstType"
        Me.chbIsFirstType.Size = New System.Drawing.Size(90, 17)
        Me.chbIsFirstType.TabIndex = 0
        Me.chbIsFirstType.Text = "Первичная"
        Me.chbIsFirstType.UseVisualStyleBackColor = True
        '
        'dgvObjects
        '
        Me.dgvObjects.AllowUserToAddRows = False
        Me.dgvObjects.AllowUserToDeleteRows = False
        Me.dgvObjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvObjects.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.dgvObjects.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvObjects.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle18
        Me.dgvObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvObjects.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colObjectsID, Me.colObjectsObjectiD, Me.colObjectsName, Me.colObjectsAddress, Me.colObjectsKPP, Me.colObjectsFsrarID})
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.ActiveCaption
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvObjects.DefaultCellStyle = DataGridViewCellStyle19
        Me.dgvObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvObjects.Location = New System.Drawing.Point(38, 26)
        Me.dgvObjects.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvObjects.Name = "dgvObjects"
        Me.dgvObjects.ReadOnly = True
        Me.dgvObjects.RowHeadersVisible = False
        Me.dgvObjects.Size = New System.Drawing.Size(734, 65)
        Me.dgvObjects.TabIndex = 0
        '
        'colObjectsID
        '
        Me.colObjectsID.HeaderText = "ID"
        Me.colObjectsID.MaxInputLength = 15
        Me.colObjectsID.Name = "colObjectsID"
        Me.colObjectsID.ReadOnly = True
        Me.colObjectsID.Visible = False
        '
        'colObjectsObjectiD
        '
        Me.colObjectsObjectiD.HeaderText = "ObjectID"
        Me.colObjectsObjectiD.Name = "colObjectsObjectiD"
        Me.colObjectsObjectiD.ReadOnly = True
        Me.colObjectsObjectiD.Visible = False
        '
        'colObjectsName
        '
        Me.colObjectsName.FillWeight = 350.0!
        Me.colObjectsName.HeaderText = "Наименование"
        Me.colObjectsName.MaxInputLength = 254
        Me.colObjectsName.MinimumWidth = 350
        Me.colObjectsName.Name = "colObjectsName"
        Me.colObjectsName.ReadOnly = True
        '
        'colObjectsAddress
        '
        Me.colObjectsAddress.HeaderText = "Адрес"
        Me.colObjectsAddress.MaxInputLength = 512
        Me.colObjectsAddress.Name = "colObjectsAddress"
        Me.colObjectsAddress.ReadOnly = True
        Me.colObjectsAddress.Visible = False
        '
        'colObjectsKPP
        '
        Me.colObjectsKPP.HeaderText = "КПП"
        Me.colObjectsKPP.MaxInputLength = 9
        Me.colObjectsKPP.MinimumWidth = 100
        Me.colObjectsKPP.Name = "colObjectsKPP"
        Me.colObjectsKPP.ReadOnly = True
        '
        'colObjectsFsrarID
        '
        Me.colObjectsFsrarID.HeaderText = "ФСРАР ИД"
        Me.colObjectsFsrarID.Name = "colObjectsFsrarID"
        Me.colObjectsFsrarID.ReadOnly = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'PCompany
        '
        Me.PCompany.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PCompany.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PCompany.Controls.Add(Me.btnChangeAddress)
        Me.PCompany.Controls.Add(Me.Panel1)
        Me.PCompany.Controls.Add(Me.lblCompany)
        Me.PCompany.Controls.Add(Me.lblMol)
        Me.PCompany.Dock = System.Windows.Forms.DockStyle.Top
        Me.PCompany.Location = New System.Drawing.Point(0, 0)
        Me.PCompany.Name = "PCompany"
        Me.PCompany.Size = New System.Drawing.Size(774, 37)
        Me.PCompany.TabIndex = 28
        '
        'btnChangeAddress
        '
        Me.btnChangeAddress.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnChangeAddress.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnChangeAddress.FlatAppearance.BorderColor = System.Drawing.Color.DeepSkyBlue
        Me.btnChangeAddress.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChangeAddress.Image = My.Resources.Resources.pencil
        Me.btnChangeAddress.Location = New System.Drawing.Point(586, 0)
        Me.btnChangeAddress.Name = "btnChangeAddress"
        Me.btnChangeAddress.Size = New System.Drawing.Size(186, 35)
        Me.btnChangeAddress.TabIndex = 23
        Me.btnChangeAddress.Text = "Изменить"
        Me.btnChangeAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnChangeAddress.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnChangeAddress.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(38, 35)
        Me.Panel1.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.Window
        Me.Label6.Location = New System.Drawing.Point(6, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(28, 29)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "1"
        '
        'PLicenseCompany
        '
        Me.PLicenseCompany.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PLicenseCompany.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PLicenseCompany.Controls.Add(Me.dgvCompanyLicenses)
        Me.PLicenseCompany.Controls.Add(Me.Panel6)
        Me.PLicenseCompany.Controls.Add(Me.Panel3)
        Me.PLicenseCompany.Dock = System.Windows.Forms.DockStyle.Top
        Me.PLicenseCompany.Enabled = False
        Me.PLicenseCompany.Location = New System.Drawing.Point(0, 37)
        Me.PLicenseCompany.Name = "PLicenseCompany"
        Me.PLicenseCompany.Size = New System.Drawing.Size(774, 93)
        Me.PLicenseCompany.TabIndex = 29
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel6.Controls.Add(Me.lblCompanyLicenses)
        Me.Panel6.Controls.Add(Me.btnAddLicense)
        Me.Panel6.Controls.Add(Me.btnEditLicense)
        Me.Panel6.Controls.Add(Me.btnDelLicense)
        Me.Panel6.Controls.Add(Me.btnSaveLicense)
        Me.Panel6.Controls.Add(Me.btnCancelLicense)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(38, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(734, 26)
        Me.Panel6.TabIndex = 33
        '
        'lblCompanyLicenses
        '
        Me.lblCompanyLicenses.AutoSize = True
        Me.lblCompanyLicenses.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblCompanyLicenses.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCompanyLicenses.ForeColor = System.Drawing.Color.Black
        Me.lblCompanyLicenses.Location = New System.Drawing.Point(557, 0)
        Me.lblCompanyLicenses.Name = "lblCompanyLicenses"
        Me.lblCompanyLicenses.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblCompanyLicenses.Size = New System.Drawing.Size(177, 21)
        Me.lblCompanyLicenses.TabIndex = 36
        Me.lblCompanyLicenses.Text = "Лицензии организации"
        Me.lblCompanyLicenses.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAddLicense
        '
        Me.btnAddLicense.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnAddLicense.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnAddLicense.Location = New System.Drawing.Point(-1, -1)
        Me.btnAddLicense.Name = "btnAddLicense"
        Me.btnAddLicense.Size = New System.Drawing.Size(69, 28)
        Me.btnAddLicense.TabIndex = 31
        Me.btnAddLicense.Text = "Добавить"
        Me.btnAddLicense.UseVisualStyleBackColor = False
        '
        'btnEditLicense
        '
        Me.btnEditLicense.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnEditLicense.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnEditLicense.Location = New System.Drawing.Point(66, -1)
        Me.btnEditLicense.Name = "btnEditLicense"
        Me.btnEditLicense.Size = New System.Drawing.Size(69, 28)
        Me.btnEditLicense.TabIndex = 32
        Me.btnEditLicense.Text = "Изменить"
        Me.btnEditLicense.UseVisualStyleBackColor = False
        '
        'btnDelLicense
        '
        Me.btnDelLicense.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnDelLicense.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnDelLicense.Location = New System.Drawing.Point(133, -1)
        Me.btnDelLicense.Name = "btnDelLicense"
        Me.btnDelLicense.Size = New System.Drawing.Size(69, 28)
        Me.btnDelLicense.TabIndex = 33
        Me.btnDelLicense.Text = "Удалить"
        Me.btnDelLicense.UseVisualStyleBackColor = False
        '
        'btnSaveLicense
        '
        Me.btnSaveLicense.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnSaveLicense.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnSaveLicense.Location = New System.Drawing.Point(200, -1)
        Me.btnSaveLicense.Name = "btnSaveLicense"
        Me.btnSaveLicense.Size = New System.Drawing.Size(69, 28)
        Me.btnSaveLicense.TabIndex = 34
        Me.btnSaveLicense.Text = "Запись"
        Me.btnSaveLicense.UseVisualStyleBackColor = False
        Me.btnSaveLicense.Visible = False
        '
        'btnCancelLicense
        '
        Me.btnCancelLicense.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancelLicense.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnCancelLicense.Location = New System.Drawing.Point(267, -1)
        Me.btnCancelLicense.Name = "btnCancelLicense"
        Me.btnCancelLicense.Size = New System.Drawing.Size(69, 28)
        Me.btnCancelLicense.TabIndex = 35
        Me.btnCancelLicense.Text = "Отмена"
        Me.btnCancelLicense.UseVisualStyleBackColor = False
        Me.btnCancelLicense.Visible = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel3.Controls.Add(Me.lblDigit2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(38, 91)
        Me.Panel3.TabIndex = 1
        '
        'lblDigit2
        '
        Me.lblDigit2.AutoSize = True
        Me.lblDigit2.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDigit2.ForeColor = System.Drawing.SystemColors.Window
        Me.lblDigit2.Location = New System.Drawing.Point(6, 4)
        Me.lblDigit2.Name = "lblDigit2"
        Me.lblDigit2.Size = New System.Drawing.Size(28, 29)
        Me.lblDigit2.TabIndex = 29
        Me.lblDigit2.Text = "2"
        '
        'PLicencePartner
        '
        Me.PLicencePartner.AllowDrop = True
        Me.PLicencePartner.AutoScroll = True
        Me.PLicencePartner.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PLicencePartner.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PLicencePartner.Controls.Add(Me.dgvSuppliersLicenses)
        Me.PLicencePartner.Controls.Add(Me.Panel2)
        Me.PLicencePartner.Controls.Add(Me.Panel5)
        Me.PLicencePartner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PLicencePartner.Enabled = False
        Me.PLicencePartner.Location = New System.Drawing.Point(0, 130)
        Me.PLicencePartner.Name = "PLicencePartner"
        Me.PLicencePartner.Size = New System.Drawing.Size(774, 135)
        Me.PLicencePartner.TabIndex = 30
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel2.Controls.Add(Me.btnEditLicenseSupplier)
        Me.Panel2.Controls.Add(Me.btnAddLicenseSupplier)
        Me.Panel2.Controls.Add(Me.btnAddSupplierToTable)
        Me.Panel2.Controls.Add(Me.btnDelLicenseSupplier)
        Me.Panel2.Controls.Add(Me.btnSaveSupplier)
        Me.Panel2.Controls.Add(Me.btnCancelSupplier)
        Me.Panel2.Controls.Add(Me.cmbPartners)
        Me.Panel2.Controls.Add(Me.lblLicenses)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(38, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(734, 26)
        Me.Panel2.TabIndex = 31
        '
        'btnAddSupplierToTable
        '
        Me.btnAddSupplierToTable.Font = New System.Drawing.Font("Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnAddSupplierToTable.Image = My.Resources.Resources.Down
        Me.btnAddSupplierToTable.Location = New System.Drawing.Point(692, -1)
        Me.btnAddSupplierToTable.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAddSupplierToTable.Name = "btnAddSupplierToTable"
        Me.btnAddSupplierToTable.Size = New System.Drawing.Size(28, 28)
        Me.btnAddSupplierToTable.TabIndex = 21
        Me.btnAddSupplierToTable.UseVisualStyleBackColor = True
        Me.btnAddSupplierToTable.Visible = False
        '
        'lblLicenses
        '
        Me.lblLicenses.AutoSize = True
        Me.lblLicenses.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblLicenses.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblLicenses.ForeColor = System.Drawing.Color.Black
        Me.lblLicenses.Location = New System.Drawing.Point(421, 0)
        Me.lblLicenses.Name = "lblLicenses"
        Me.lblLicenses.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblLicenses.Size = New System.Drawing.Size(313, 21)
        Me.lblLicenses.TabIndex = 30
        Me.lblLicenses.Text = "Лицензии поставщиков\производителей"
        Me.lblLicenses.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel5.Controls.Add(Me.lblDigit3)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(38, 133)
        Me.Panel5.TabIndex = 1
        '
        'lblDigit3
        '
        Me.lblDigit3.AutoSize = True
        Me.lblDigit3.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDigit3.ForeColor = System.Drawing.SystemColors.Window
        Me.lblDigit3.Location = New System.Drawing.Point(6, 4)
        Me.lblDigit3.Name = "lblDigit3"
        Me.lblDigit3.Size = New System.Drawing.Size(28, 29)
        Me.lblDigit3.TabIndex = 29
        Me.lblDigit3.Text = "3"
        '
        'PObjects
        '
        Me.PObjects.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PObjects.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PObjects.Controls.Add(Me.dgvObjects)
        Me.PObjects.Controls.Add(Me.Panel4)
        Me.PObjects.Controls.Add(Me.Panel7)
        Me.PObjects.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PObjects.Enabled = False
        Me.PObjects.Location = New System.Drawing.Point(0, 265)
        Me.PObjects.Name = "PObjects"
        Me.PObjects.Size = New System.Drawing.Size(774, 93)
        Me.PObjects.TabIndex = 31
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel4.Controls.Add(Me.chbEdit)
        Me.Panel4.Controls.Add(Me.lblInfo)
        Me.Panel4.Controls.Add(Me.lblDepartments)
        Me.Panel4.Controls.Add(Me.btnAddObject)
        Me.Panel4.Controls.Add(Me.btnEditObject)
        Me.Panel4.Controls.Add(Me.btnDeleteObject)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(38, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(734, 26)
        Me.Panel4.TabIndex = 32
        '
        'chbEdit
        '
        Me.chbEdit.AutoSize = True
        Me.chbEdit.Checked = True
        Me.chbEdit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbEdit.Location = New System.Drawing.Point(207, 4)
        Me.chbEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.chbEdit.Name = "chbEdit"
        Me.chbEdit.Size = New System.Drawing.Size(75, 17)
        Me.chbEdit.TabIndex = 32
        Me.chbEdit.Text = "Редакция"
        Me.chbEdit.UseVisualStyleBackColor = True
        Me.chbEdit.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.Window
        Me.lblInfo.Location = New System.Drawing.Point(223, 7)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(492, 16)
        Me.lblInfo.TabIndex = 29
        Me.lblInfo.Text = "Перезапустите Telbebex Склад Pro для применения настроек!"
        Me.lblInfo.Visible = False
        '
        'lblDepartments
        '
        Me.lblDepartments.AutoSize = True
        Me.lblDepartments.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblDepartments.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDepartments.ForeColor = System.Drawing.Color.Black
        Me.lblDepartments.Location = New System.Drawing.Point(609, 0)
        Me.lblDepartments.Name = "lblDepartments"
        Me.lblDepartments.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblDepartments.Size = New System.Drawing.Size(125, 21)
        Me.lblDepartments.TabIndex = 31
        Me.lblDepartments.Text = "Подразделения"
        Me.lblDepartments.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAddObject
        '
        Me.btnAddObject.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnAddObject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnAddObject.Location = New System.Drawing.Point(-1, -1)
        Me.btnAddObject.Name = "btnAddObject"
        Me.btnAddObject.Size = New System.Drawing.Size(69, 28)
        Me.btnAddObject.TabIndex = 27
        Me.btnAddObject.Text = "Добавить"
        Me.btnAddObject.UseVisualStyleBackColor = False
        '
        'btnEditObject
        '
        Me.btnEditObject.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnEditObject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnEditObject.Location = New System.Drawing.Point(66, -1)
        Me.btnEditObject.Name = "btnEditObject"
        Me.btnEditObject.Size = New System.Drawing.Size(69, 28)
        Me.btnEditObject.TabIndex = 28
        Me.btnEditObject.Text = "Изменить"
        Me.btnEditObject.UseVisualStyleBackColor = False
        '
        'btnDeleteObject
        '
        Me.btnDeleteObject.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnDeleteObject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnDeleteObject.Location = New System.Drawing.Point(133, -1)
        Me.btnDeleteObject.Name = "btnDeleteObject"
        Me.btnDeleteObject.Size = New System.Drawing.Size(69, 28)
        Me.btnDeleteObject.TabIndex = 30
        Me.btnDeleteObject.Text = "Удалить"
        Me.btnDeleteObject.UseVisualStyleBackColor = False
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel7.Controls.Add(Me.lblDigit4)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(38, 91)
        Me.Panel7.TabIndex = 1
        '
        'lblDigit4
        '
        Me.lblDigit4.AutoSize = True
        Me.lblDigit4.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDigit4.ForeColor = System.Drawing.SystemColors.Window
        Me.lblDigit4.Location = New System.Drawing.Point(6, 4)
        Me.lblDigit4.Name = "lblDigit4"
        Me.lblDigit4.Size = New System.Drawing.Size(28, 29)
        Me.lblDigit4.TabIndex = 29
        Me.lblDigit4.Text = "4"
        '
        'PExportPrint
        '
        Me.PExportPrint.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PExportPrint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PExportPrint.Controls.Add(Me.chbIsFirstType)
        Me.PExportPrint.Controls.Add(Me.chbIsCorrectionType)
        Me.PExportPrint.Controls.Add(Me.btnOK)
        Me.PExportPrint.Controls.Add(Me.Panel9)
        Me.PExportPrint.Controls.Add(Me.tbCorrectionNumber)
        Me.PExportPrint.Controls.Add(Me.dtpDateStart)
        Me.PExportPrint.Controls.Add(Me.lblNumber)
        Me.PExportPrint.Controls.Add(Me.cmbDeclarationType)
        Me.PExportPrint.Controls.Add(Me.lblPrinter)
        Me.PExportPrint.Controls.Add(Me.chbIsNullType)
        Me.PExportPrint.Controls.Add(Me.Label1)
        Me.PExportPrint.Controls.Add(Me.cmbPrinters)
        Me.PExportPrint.Controls.Add(Me.cmbPeriod)
        Me.PExportPrint.Controls.Add(Me.chbPrint)
        Me.PExportPrint.Controls.Add(Me.lblPeriod)
        Me.PExportPrint.Controls.Add(Me.udYear)
        Me.PExportPrint.Controls.Add(Me.lblYear)
        Me.PExportPrint.Controls.Add(Me.chbExportToXML)
        Me.PExportPrint.Controls.Add(Me.cbSelectObject)
        Me.PExportPrint.Controls.Add(Me.PInfoError)
        Me.PExportPrint.Controls.Add(Me.dtpDateEnd)
        Me.PExportPrint.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PExportPrint.Enabled = False
        Me.PExportPrint.Location = New System.Drawing.Point(0, 358)
        Me.PExportPrint.Name = "PExportPrint"
        Me.PExportPrint.Size = New System.Drawing.Size(774, 79)
        Me.PExportPrint.TabIndex = 32
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnOK.Enabled = False
        Me.btnOK.FlatAppearance.BorderColor = System.Drawing.Color.DeepSkyBlue
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        Me.btnOK.Location = New System.Drawing.Point(586, 27)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(186, 46)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Выполнить"
        Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel9.Controls.Add(Me.lblDigit5)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(38, 77)
        Me.Panel9.TabIndex = 1
        '
        'lblDigit5
        '
        Me.lblDigit5.AutoSize = True
        Me.lblDigit5.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDigit5.ForeColor = System.Drawing.SystemColors.Window
        Me.lblDigit5.Location = New System.Drawing.Point(6, 4)
        Me.lblDigit5.Name = "lblDigit5"
        Me.lblDigit5.Size = New System.Drawing.Size(28, 29)
        Me.lblDigit5.TabIndex = 29
        Me.lblDigit5.Text = "5"
        '
        'chbIsNullType
        '
        Me.chbIsNullType.AutoSize = True
        Me.chbIsNullType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chbIsNullType.ForeColor = System.Drawing.Color.Black
        Me.chbIsNullType.Location = New System.Drawing.Point(344, 51)
        Me.chbIsNullType.Name = "chbIsNullType"
        Me.chbIsNullType.Size = New System.Drawing.Size(76, 17)
        Me.chbIsNullType.TabIndex = 31
        Me.chbIsNullType.Text = "Нулевая"
        Me.chbIsNullType.UseVisualStyleBackColor = True
        '
        'udYear
        '
        Me.udYear.Location = New System.Drawing.Point(262, 29)
        Me.udYear.Maximum = New Decimal(New Integer() {2030, 0, 0, 0})
        Me.udYear.Minimum = New Decimal(New Integer() {2010, 0, 0, 0})
        Me.udYear.Name = "udYear"
        Me.udYear.Size = New System.Drawing.Size(75, 20)
        Me.udYear.TabIndex = 33
        Me.udYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.udYear.Value = New Decimal(New Integer() {2010, 0, 0, 0})
        '
        'PInfoError
        '
        Me.PInfoError.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PInfoError.Controls.Add(Me.lblSelectObject)
        Me.PInfoError.Controls.Add(Me.rtbInfoError)
        Me.PInfoError.Controls.Add(Me.lblInfoError)
        Me.PInfoError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PInfoError.Location = New System.Drawing.Point(0, 0)
        Me.PInfoError.Name = "PInfoError"
        Me.PInfoError.Size = New System.Drawing.Size(772, 77)
        Me.PInfoError.TabIndex = 30
        Me.PInfoError.Visible = False
        '
        'rtbInfoError
        '
        Me.rtbInfoError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbInfoError.Location = New System.Drawing.Point(0, 0)
        Me.rtbInfoError.Margin = New System.Windows.Forms.Padding(0)
        Me.rtbInfoError.Name = "rtbInfoError"
        Me.rtbInfoError.ReadOnly = True
        Me.rtbInfoError.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbInfoError.Size = New System.Drawing.Size(772, 77)
        Me.rtbInfoError.TabIndex = 32
        Me.rtbInfoError.Text = ""
        Me.rtbInfoError.Visible = False
        '
        'lblInfoError
        '
        Me.lblInfoError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfoError.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfoError.ForeColor = System.Drawing.Color.DarkRed
        Me.lblInfoError.Location = New System.Drawing.Point(0, 0)
        Me.lblInfoError.Name = "lblInfoError"
        Me.lblInfoError.Size = New System.Drawing.Size(772, 77)
        Me.lblInfoError.TabIndex = 0
        Me.lblInfoError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 300
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(774, 437)
        Me.Controls.Add(Me.PLicencePartner)
        Me.Controls.Add(Me.PObjects)
        Me.Controls.Add(Me.PExportPrint)
        Me.Controls.Add(Me.PLicenseCompany)
        Me.Controls.Add(Me.PCompany)
        Me.MinimumSize = New System.Drawing.Size(790, 474)
        Me.Name = "MainForm"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Алкогольная декларация"
        CType(Me.dgvCompanyLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvSuppliersLicenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PCompany.ResumeLayout(False)
        Me.PCompany.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PLicenseCompany.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PLicencePartner.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.PObjects.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.PExportPrint.ResumeLayout(False)
        Me.PExportPrint.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        CType(Me.udYear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PInfoError.ResumeLayout(False)
        Me.PInfoError.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
