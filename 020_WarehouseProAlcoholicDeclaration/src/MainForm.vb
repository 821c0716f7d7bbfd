' Declares the main Windows Forms window as a designer-generated partial class. Its controls are
' held as WithEvents fields, and many string and integer fields hold company, contact, period and
' address details as state the form's methods share. Dispose releases the component container
' before the base form is torn down. The constructor only calls InitializeComponent, so any later
' setup of these fields or controls has to follow that call.
Imports Telbebex.Data.Database
Imports System.Data.SqlClient
Imports System.Data.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs even if disposing the component
        ' container throws.
        Try
            ' components stays Nothing when no container was created. disposing is False on the
            ' finalizer path, where other managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base form is disposed last, so the form's components are released before the
            ' form itself.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events through Handles clauses. Replacing
    ''' a field's object moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents chbPrint As CheckBox
    Friend WithEvents lblPeriod As Label
    Friend WithEvents lblYear As Label
    Friend WithEvents lblNumber As Label
    Friend WithEvents chbIsCorrectionType As CheckBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblPrinter As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpDateEnd As DateTimePicker
    Friend WithEvents dtpDateStart As DateTimePicker
    Friend WithEvents lblSelectObject As Label
    Friend WithEvents PCompany As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents lblDigit2 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents lblDigit3 As Label
    Friend WithEvents lblLicenses As Label
    Friend WithEvents Panel7 As Panel
    Friend WithEvents lblDigit4 As Label
    Friend WithEvents Panel9 As Panel
    Friend WithEvents lblDigit5 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents lblDepartments As Label
    Friend WithEvents btnAddObject As Button
    Friend WithEvents btnEditObject As Button
    Friend WithEvents btnDeleteObject As Button
    Friend WithEvents Panel6 As Panel
    Friend WithEvents lblCompanyLicenses As Label
    Friend WithEvents PInfoError As Panel
    Friend WithEvents lblInfoError As Label
    ''' <summary>
    ''' These column fields hold grid column objects and are separate from the DataSet fields below.
    ''' </summary>
    Friend WithEvents colSuppliersLicensesSerial As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesNumber As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesDateFrom As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesDateTo As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesType As DataGridViewComboBoxColumn
    Friend WithEvents colSuppliersLicensesIssuedBy As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesName As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesID As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesINN As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesKPP As DataGridViewTextBoxColumn
    Friend WithEvents colSuppliersLicensesProducer As DataGridViewCheckBoxColumn
    Friend WithEvents colCompanyLicensesSerial As DataGridViewTextBoxColumn
    Friend WithEvents colCompanyLicensesNumber As DataGridViewTextBoxColumn
    Friend WithEvents colCompanyLicensesDateFrom As DataGridViewTextBoxColumn
    Friend WithEvents colCompanyLicensesDateTo As DataGridViewTextBoxColumn
    Friend WithEvents colCompanyLicensesType As DataGridViewComboBoxColumn
    Friend WithEvents colCompanyLicensesIssuedBy As DataGridViewTextBoxColumn

    Dim Version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    ''' <summary>
    ''' Each form instance gets its own two empty DataSets, so data loaded in one window is not
    ''' shared with another.
    ''' </summary>
    Dim ds1 As New DataSet
    Dim ds As New DataSet
    Dim WorkWithPartner As String = ""
    Dim WorkWithObject As String = ""

    Dim Company As String = ""
    Dim MOL As String = ""
    Dim Accountant As String = ""
    ''' <summary>
    ''' The empty-string defaults mean code reading these values before they are filled gets ""
    ''' rather than Nothing.
    ''' </summary>
    Dim Email As String = "" '& ; по умолчанию пустая строка
    Dim KPP As String = "" '& ; по умолчанию пустая строка
    Dim INN As String = ""
    Dim Phone As String = "" '& ; по умолчанию пустая строка

    Dim selectedYear As String = String.Empty '& ; по умолчанию пустая строка
    Dim datata As String = "" '& ; по умолчанию пустая строка

    Dim PreviousDate As String = "" '& ; по умолчанию пустая строка
    Dim PreviousPurchPeriod As String = "" '& ; по умолчанию пустая строка
    Dim PreviousPurchPeriod1 As String = "" '& ; по умолчанию пустая строка
    Dim StartDate As String = "" '& ; по умолчанию пустая строка
    Dim EndDate As String = "" '& ; по умолчанию пустая строка

    ''' <summary>
    ''' GlobalCounter starts at 15 rather than 0, while periodIndex starts at 0.
    ''' </summary>
    Dim GlobalCounter As Integer = 15
    Dim periodIndex As Integer = 0

    ''' <summary>
    ''' CodeCountry is the only address field with a non-empty default. All other address parts
    ''' start as "".
    ''' </summary>
    Private CodeCountry As String = "643"
    Private PostCode As String = ""
    Private CodeRegion As String = ""
    Private Raion As String = ""
    Private City As String = ""
    Private NaselPunkt As String = ""
    Private Street As String = ""
    Private Indeks As String = ""
    Private Nomer As String = ""
    Private Korpus As String = ""
    Private Litera As String = ""
    Private Kvart As String = ""

    ''' <summary>
    ''' InitializeComponent must run first, before any code touches the WithEvents controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
