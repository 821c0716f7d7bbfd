' Exports sales, delivery and payment totals from the warehouse database into semicolon-separated
' files in the global exchange folder, for the date range and site chosen in the server settings.
' The constructor sets up the server's capabilities and calls Initialize, which registers the
' option captions and the exchange-method list. StartWorking reads the selected method, builds SQL
' with VAT and rounding settings, fills DataSets through the shared database connection and writes
' them as CSV files. The export runs once per start: StartWorking calls StopWorking itself when it
' finishes or fails, so Started is reset and the server can be started again.
Imports TelbebexUtilityCenter
Imports TelbebexUtilityCenter.GlobalData
Imports TelbebexUtilityCenter.MGPClasses
Imports TelbebexUtilityCenter.Managers
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms


''' <summary>
''' Device server whose work is a one-shot export run when the server is started; it keeps no
''' background activity between starts.
''' </summary>
Public Class WarehouseProExportToMegaSoft
    Inherits DeviceServer

#Region "Constants"

    Public Const SERVER_TYPE_NAME As String = "WarehousePro Export To MegaSoft"
#End Region
    ''' <summary>
    ''' Set from the configured server encoding each time StartWorking passes the database check;
    ''' the CSV writers below open with code page 1251 and do not use it.
    ''' </summary>
    Private Shared defString As Encoding
    ''' <summary>
    ''' Holds the result of the second exchange method; it is public and keeps the last result after
    ''' the export ends.
    ''' </summary>
    Public ds As New DataSet

    ''' <summary>
    ''' Sets the capability flags and licensing, prepares culture and the warehouse database link,
    ''' then calls Initialize so the option list exists as soon as the object is built.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ServerTypeID = 325


        ' Each underscore flag marks whether the matching setting applies to this server type; the
        ' True ones (site, start and end dates, exchange folder, option list and the two boolean
        ' options) are the settings StartWorking reads.
        _FileType = False
        _AutoStart = True
        _BaudRate = False
        _Clients = True
        _DataBits = False
        _Enabled = True
        _Interface = True
        _Parity = False
        _Permission = True
        _PortNumber = False
        _RequestInterval = False
        _ServerId = True
        _ServerName = True
        _ServerType = True
        _Started = True
        _StopBit = False
        _SupportedInterfaces = True
        _ECRSerialNumber = False
        _Liter = True
        _Partner = True
        _Object = False
        _RecordId = False
        _DecimalPlaces = False
        _ServerEncoding = False
        _ServerObject = True
        _ServerPartner = False
        _IPAddress = False
        _IPPort = False
        _Company = False
        _DatabasePath = False
        _DocumentType = False
        _StartDate = True
        _EndDate = True
        _GoodsGroup = False
        _GoodsGroupList = False
        _DocumentTypesList = False
        _GlobalExchangeFolder = True
        _AlternativeUnload = False
        _OptionList1 = True
        _BoolOption0 = True
        _BoolOption1 = True


        LicenseRequired = True
        ExtendedLicenseRequired = True

        ' MegaSoftConnection is the only interface offered for this server type.
        SupportedInterfaces = New List(Of Interfaces)() From {Interfaces.MegaSoftConnection}

        SetCulture()
        ' Opens the warehouse database link here too; StartWorking calls it again just before it
        ' runs the export queries.
        WHProInit(True)

        AssemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().ToString()
        FileTypes = New List(Of FileTypes) From {TelbebexUtilityCenter.FileTypes.Undefined}
        ' Must run last, after the culture is set, because it registers the translated captions
        ' and builds the option list.
        Initialize()
    End Sub

    ''' <summary>
    ''' Registers the option captions and the list of exchange methods.
    ''' </summary>
    Public Overrides Sub Initialize()
        ' Captions are keyed by ToString, which returns SERVER_TYPE_NAME; Remove before each Add
        ' lets Initialize run more than once without Add meeting a key that is already present.
        GlobalTranslateManager(Me.ToString()).bg.Remove("OptionList1")
        GlobalTranslateManager(Me.ToString()).bg.Add("OptionList1", "Метод на обмен")
        GlobalTranslateManager(Me.ToString()).bg.Remove("BoolOption0")
        GlobalTranslateManager(Me.ToString()).bg.Add("BoolOption0", "Закръгляне на стойностите до 2 знак")
        GlobalTranslateManager(Me.ToString()).bg.Remove("BoolOption1")
        GlobalTranslateManager(Me.ToString()).bg.Add("BoolOption1", "Аналитично-НЕ/Синтетично-ДА")
        ' The two item texts must match, character for character, the strings StartWorking
        ' compares against the entries of OptionList1; changing one without the other makes that
        ' method do nothing.
        Dim optionsView As New ListView()
        With optionsView
            .Items.Add("Доставки, продажби и разплащания")
            .Items.Add("Продажби, дебитни и кредитни известия")
            .CheckBoxes = True
            .MultiSelect = False
            .Scrollable = True
            .Height = 200
            .View = View.List
        End With
        ' The settings UI shows this list; the checked items come back through OptionList1 as a
        ' semicolon-separated string.
        ListViewOption1 = optionsView

    End Sub


    ''' <summary>
    ''' Runs the whole export synchronously and then stops the server, so a start means one export;
    ''' it shows message boxes and must run where UI is allowed.
    ''' </summary>
    Public Overrides Sub StartWorking()
        Dim VATPOS As Double
        Dim VATNEG As Double
        ' VAT mode flags used in the SQL as ABS(1 - flag). With prices stored without VAT
        ' (defaults 0 and 1): gross = price + 1*vat, net = price - 0*vat. With VATPrice on (1 and
        ' 0): gross = price + 0*vat, net = price - 1*vat. Example, price 12 and vat 2: off gives
        ' gross 14 and net 12; on gives gross 12 and net 10.
        VATPOS = 0
        VATNEG = 1
        Dim numberformatset As Integer
        ' The export SQL uses T-SQL functions such as convert(...,104) and ABS, so only database
        ' type 1 passes the check below.
        numberformatset = GlobalData.WHPro.dbApp.DatabaseType
        Dim vats As Boolean
        vats = GlobalData.WHPro.config.VATPrice
        Dim arounding As Boolean
        ' BoolOption0 decides the number of decimal places passed to every SQL Round call, through
        ' evcode below.
        arounding = BoolOption0

        ' Returns before the base start, so Started stays False and no state or log message is
        ' recorded for the refused run.
        If numberformatset <> 1 Then
            MsgBox("Експорта се поддържа само за база от данни тип: MSDE,MS Sql Server!", MsgBoxStyle.Exclamation, "Внимание")
            Return
        End If

        MyBase.StartWorking()
        ' EncodingDictionary is indexed by the configured ServerEncoding; an unknown key throws
        ' here, outside the Try block below.
        defString = Encoding.GetEncoding(EncodingDictionary(ServerEncoding))
        Dim x As Integer
        Dim tempObjectVar As String
        Dim mFile As String
        Dim mFile1 As String
        Dim mFile3 As String
        Dim mFile4 As String
        Dim evcode As Integer

        Try
            ' Guards against a second run while one is in progress; StopWorking at the end resets
            ' Started to False.
            If Started = False Then

                Started = True
                WHProInit(True)

                Managers.Logger.RegisterMessage(Me, "Started")
                ServerActiveState = ServerActiveState.Running


                ' When config.VATPrice is True the flags swap to the with-VAT mode described
                ' above.
                If vats = True Then
                    VATPOS = 1
                    VATNEG = 0
                End If

                Dim st As String

                ' An empty or single-space site name becomes the LIKE pattern "%", so rows of
                ' every site match; rows whose operation has no matching site still drop out
                ' because ob.name is then null.
                If ServerObject = "" Or ServerObject = " " Then
                    st = "%"
                Else
                    ' Single quotes are doubled so a site name such as O'Neil stays inside the SQL
                    ' string literal.
                    st = ServerObject.Replace("'", "''")
                End If

                Dim ds0 As New DataSet
                Dim ds1 As New DataSet
                Dim ds2 As New DataSet
                Dim ds3 As New DataSet
                ' File names combine the date (dd.MM.yyyy) with the site name. An
                ' empty site gives a name ending in "_.csv". A second run on the same day for the
                ' same site overwrites the file, because the writers open with append False.
                mFile = Path.Combine(GlobalExchangeFolder.ToString(), "ExportMSInvProd_" & Today.ToString("dd.MM.yyyy") & "_" &
                        ServerObject & ".csv")
                mFile1 = Path.Combine(GlobalExchangeFolder.ToString(), "ExportMSInvDost_" & Today.ToString("dd.MM.yyyy") & "_" &
                         ServerObject & ".csv")
                mFile3 = Path.Combine(GlobalExchangeFolder.ToString(), "ExportMSReceiptsSaleCash_" & Today.ToString("dd.MM.yyyy") & "_" &
                         ServerObject & ".csv")
                mFile4 = Path.Combine(GlobalExchangeFolder.ToString(), "ExportMSReceiptsSaleNoCash_" & Today.ToString("dd.MM.yyyy") & "_" &
                         ServerObject & ".csv")
                ' Used as the length argument of SQL Round: 10 decimal places by default, 2 when
                ' rounding is turned on.
                evcode = 10
                If arounding = True Then
                    evcode = 2
                End If


                Dim table() As String
                Dim mFile2 As String
                Dim iLen, i As Integer

                mFile2 = ""
                ' Only the first entry of the split list is acted on, because the loop leaves
                ' through an Exit For at the end of its first pass; an empty OptionList1 gives one
                ' empty entry that matches neither method.
                table = Regex.Split(OptionList1, ";")
                iLen = table.Length() - 1
                For i = 0 To iLen
                    If table(i).ToString() = "Доставки, продажби и разплащания" Then

                        ' True writes one row per invoice with zeros in the quantity and goods
                        ' columns; False adds quantity, goods name and goods code and groups per
                        ' goods line as well, giving one row per goods and quantity within each
                        ' invoice.
                        If BoolOption1 = True Then
                            ' Sales invoices: documents of types 2, 16, 27 and 34 within the date
                            ' range; types 27 and 34 enter the sums negated. Each row is invoice
                            ' number, T for PaymentType 1 and P for any other value, the date as
                            ' dd.mm.yyyy, 0, gross, net, VAT, four zeros, partner company and tax
                            ' number.
                            ds1 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut)  when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatOut*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],0,0,0,0,p.company,p.taxno from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join goods g on o.goodid=g.id left join Partners p on o.PartnerID=p.id Left join Objects Ob on o.objectid=ob.id where d.OperType in (2,16,27,34) and d.InvoiceDate>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") & "' and ob.name like '" & st &
                                    "' group by d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno")

                            ' Delivery invoices: document types 1 and 38 priced with PriceIn and
                            ' VatIn; operations whose sign is -1 enter negated instead of
                            ' depending on the type.
                            ds0 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.sign when -1 then -1*O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIN) else O.qtty*(o.PriceIN + (ABS(1 - " & VATPOS & " )) *o.VatIN) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.sign when -1 then -1*O.qtty*(o.PriceIN - (ABS(1 - " & VATNEG & " )) *o.VatIN) else O.qtty*(o.PriceIN - (ABS(1 - " & VATNEG & " )) *o.VatIN) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.sign when -1 then -1*o.VatIN*o.Qtty else o.VatIN*o.Qtty end)," & evcode & ") as [ДДС],0,0,0,0,p.company,p.taxno from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join goods g on o.goodid=g.id left join Partners p on o.PartnerID=p.id Left join Objects Ob on o.objectid=ob.id where d.OperType in (1,38) and d.InvoiceDate>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") & "' and ob.name like '" & st &
                                    "' group by d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno")

                            ' Sales with no document and payment type 1, grouped per day and
                            ' payment type. Every row carries the same number, '000100000'
                            ' followed by the EndDate month as an integer: for a March end date
                            ' "(03)" is cast to '3', giving '0001000003'. The date column is
                            ' EndDate, and the partner columns are fixed texts. Type 27 uses
                            ' PriceIn and VatIn, while 34 and the rest use PriceOut and VatOut.
                            ds3 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    " select '000100000'+cast((" & EndDate.ToString("MM") &
                                    ") as nvarchar),(case pp.Type when 1 then 'T' when 2 then 'P' else 'P' end),'" &
                                    EndDate.ToString("dd.MM.yyyy") & "',0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn - (ABS(1 - " & VATNEG & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatIn*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],0,0,0,0,'Клиент в брой',            '999999991' from Operations o left join payments pp on (o.acct=pp.acct and o.opertype=pp.opertype and pp.mode=-1) left join goods g on o.goodid=g.id Left join Objects Ob on o.objectid=ob.id where pp.type=1  and o.OperType in (2,16,27,34) and o.Date>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and o.Date<='" & EndDate.ToString("yyyy-MM-dd") &
                                    "' and o.acct not in (select acct from documents) and ob.name like '" & st &
                                    "' group by o.Date,pp.type")
                            ' Same as the previous query but for every payment type other than 1,
                            ' with the '000200000' prefix and its own fixed partner texts;
                            ' together the two split document-less sales by payment type.
                            ds2 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select '000200000'+cast((" & EndDate.ToString("MM") &
                                    ") as nvarchar),(case pp.Type when 1 then 'T' when 2 then 'P' else 'P' end),'" &
                                    EndDate.ToString("dd.MM.yyyy") & "',0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIn)  when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn - (ABS(1 - " & VATNEG & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatIn*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],0,0,0,0,'Свободни продажби с карта','999999995' from Operations o left join payments pp on (o.acct=pp.acct and o.opertype=pp.opertype and pp.mode=-1) left join goods g on o.goodid=g.id Left join Objects Ob on o.objectid=ob.id where pp.type<>1 and o.OperType in (2,16,27,34) and o.Date>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and o.Date<='" & EndDate.ToString("yyyy-MM-dd") &
                                    "' and o.acct not in (select acct from documents) and ob.name like '" & st &
                                    "' group by o.Date,pp.type")
                        Else
                            ' Per-goods form of the sales query: adds the summed signed quantity,
                            ' a 0, goods name and goods code, and groups by goods and o.qtty, so
                            ' lines of one invoice with the same goods and quantity are merged.
                            ds1 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatOut*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],Round(Sum(case o.opertype when 27 then -o.qtty when 34 then -o.qtty else o.qtty end)," & evcode & ") as qtty,0,g.name,g.code,p.company,p.taxno from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join goods g on o.goodid=g.id left join Partners p on o.PartnerID=p.id Left join Objects Ob on o.objectid=ob.id where d.OperType in (2,16,27,34) and d.InvoiceDate>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") & "' and ob.name like '" & st &
                                    "' group by g.name,g.code,o.qtty,d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno")

                            ' Per-goods form of the delivery query; quantity takes the same sign
                            ' rule as the amounts, negated where o.sign is -1.
                            ds0 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.sign when -1 then -1*O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIN) else O.qtty*(o.PriceIN + (ABS(1 - " & VATPOS & " )) *o.VatIN) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.sign when -1 then -1*O.qtty*(o.PriceIN - (ABS(1 - " & VATNEG & " )) *o.VatIN) else O.qtty*(o.PriceIN - (ABS(1 - " & VATNEG & " )) *o.VatIN) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.sign when -1 then -1*o.VatIN*o.Qtty else o.VatIN*o.Qtty end)," & evcode & ") as [ДДС],Round(Sum(case o.sign when -1 then -1*o.qtty else o.qtty end)," & evcode & ") as qtty,0,g.name,g.code,p.company,p.taxno from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join goods g on o.goodid=g.id left join Partners p on o.PartnerID=p.id Left join Objects Ob on o.objectid=ob.id where d.OperType in (1,38) and d.InvoiceDate>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") & "' and ob.name like '" & st &
                                    "' group by g.name,g.code,o.qtty,d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno")

                            ' Per-goods form of the document-less sales with payment type 1; rows
                            ' still carry the month-based number and EndDate.
                            ds3 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    " select '000100000'+cast((" & EndDate.ToString("MM") &
                                    ") as nvarchar),(case pp.Type when 1 then 'T' when 2 then 'P' else 'P' end),'" &
                                    EndDate.ToString("dd.MM.yyyy") & "',0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn - (ABS(1 - " & VATNEG & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatIn*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],Round(Sum(case o.opertype when 27 then -o.qtty when 34 then -o.qtty else o.qtty end)," & evcode & ") as qtty,0,g.name,g.code,'Клиент в брой',            '999999991' from Operations o left join payments pp on (o.acct=pp.acct and o.opertype=pp.opertype and pp.mode=-1) left join goods g on o.goodid=g.id Left join Objects Ob on o.objectid=ob.id where pp.type=1  and o.OperType in (2,16,27,34) and o.Date>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and o.Date<='" & EndDate.ToString("yyyy-MM-dd") &
                                    "' and o.acct not in (select acct from documents) and ob.name like '" & st &
                                    "' group by g.name,g.code,o.qtty,o.Date,pp.type")
                            ' Per-goods form of the document-less sales with any other payment
                            ' type.
                            ds2 =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select '000200000'+cast((" & EndDate.ToString("MM") &
                                    ") as nvarchar),(case pp.Type when 1 then 'T' when 2 then 'P' else 'P' end),'" &
                                    EndDate.ToString("dd.MM.yyyy") & "',0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn + (ABS(1 - " & VATPOS & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceIn - (ABS(1 - " & VATNEG & " )) *o.VatIn) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatIn*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],Round(Sum(case o.opertype when 27 then -o.qtty when 34 then -o.qtty else o.qtty end)," & evcode & ") as qtty,0,g.name,g.code,'Свободни продажби с карта','999999995' from Operations o left join payments pp on (o.acct=pp.acct and o.opertype=pp.opertype and pp.mode=-1) left join goods g on o.goodid=g.id Left join Objects Ob on o.objectid=ob.id where pp.type<>1 and o.OperType in (2,16,27,34) and o.Date>='" & StartDate.ToString("yyyy-MM-dd") &
                                    "' and o.Date<='" & EndDate.ToString("yyyy-MM-dd") &
                                    "' and o.acct not in (select acct from documents) and ob.name like '" & st &
                                    "' group by g.name,g.code,o.qtty,o.Date,pp.type")
                        End If


                        ' Writes the sales invoices. Opening with append False replaces any file
                        ' of the same name, and code page 1251 keeps the Cyrillic texts readable
                        ' in the output.
                        Dim sw0 As New StreamWriter(mFile, False, Encoding.GetEncoding(1251))
                        For Each dr As DataRow In ds1.Tables(0).Rows
                            For Each column As DataColumn In ds1.Tables(0).Columns
                                ' A column captioned PT is written as T when its value equals 1
                                ' and P otherwise; every other value is written with ToString
                                ' followed by ";", so each line also ends with a semicolon before
                                ' the line break.
                                If column.Caption = "PT" Then
                                    If dr(column) = 1 Then
                                        sw0.Write("T;")
                                    End If
                                    If dr(column) <> 1 Then
                                        sw0.Write("P;")
                                    End If
                                Else
                                    sw0.Write(dr(column).ToString() & ";")
                                End If
                                x = 1
                            Next column
                            sw0.Write(vbNewLine)
                        Next dr
                        ' Closing flushes the file; an exception in the loop above leaves the
                        ' writer open until it is collected.
                        sw0.Close()

                        ' Writes the delivery invoices to the second file name built above.
                        Dim sw2 As New StreamWriter(mFile1, False, Encoding.GetEncoding(1251))
                        For Each dr As DataRow In ds0.Tables(0).Rows
                            For Each column As DataColumn In ds0.Tables(0).Columns
                                If column.Caption = "PT" Then
                                    If dr(column) = 1 Then
                                        sw2.Write("T;")
                                    End If
                                    If dr(column) <> 1 Then
                                        sw2.Write("P;")
                                    End If
                                Else
                                    sw2.Write(dr(column).ToString() & ";")
                                End If
                                x = 2
                            Next column
                            sw2.Write(vbNewLine)
                        Next dr
                        sw2.Close()

                        ' Writes document-less sales with payment type 1, from ds3, to the third
                        ' file.
                        Dim sw4 As New StreamWriter(mFile3, False, Encoding.GetEncoding(1251))
                        For Each dr As DataRow In ds3.Tables(0).Rows
                            For Each column As DataColumn In ds3.Tables(0).Columns
                                If column.Caption = "PT" Then
                                    If dr(column) = 1 Then
                                        sw4.Write("T;")
                                    End If
                                    If dr(column) <> 1 Then
                                        sw4.Write("P;")
                                    End If
                                Else
                                    sw4.Write(dr(column).ToString() & ";")
                                End If
                                x = 3
                            Next column
                            sw4.Write(vbNewLine)
                        Next dr
                        sw4.Close()

                        ' Writes document-less sales with other payment types, from ds2, to the
                        ' fourth file; the writer and DataSet names are swapped relative to the
                        ' file order.
                        Dim sw3 As New StreamWriter(mFile4, False, Encoding.GetEncoding(1251))
                        For Each dr As DataRow In ds2.Tables(0).Rows
                            For Each column As DataColumn In ds2.Tables(0).Columns
                                If column.Caption = "PT" Then
                                    If dr(column) = 1 Then
                                        sw3.Write("T;")
                                    End If
                                    If dr(column) <> 1 Then
                                        sw3.Write("P;")
                                    End If
                                Else
                                    sw3.Write(dr(column).ToString() & ";")
                                End If
                                x = 4
                            Next column
                            sw3.Write(vbNewLine)
                        Next dr
                        sw3.Close()
                    End If
                    ' Second method: sales, debit and credit notes, written to a single file.
                    If table(i).ToString() = "Продажби, дебитни и кредитни известия" Then
                        If numberformatset = 0 Then

                            ds =
                                GlobalData.WHPro.dbApp.ExecuteDataset(
                                    "select d.invoicenumber,d.PaymentType as [PT],format(d.invoicedate,""dd.mm.yyyy""),0,Round(Sum(O.qtty*(o.PriceOut + ((1 - " & VATPOS & " )) *o.VatOut)),"& evcode &"),Round(Sum(O.qtty*(o.PriceOut - ((1 - " & VATNEG & " )) *o.VatOut)),"& evcode &"),Round(Sum(o.VatOut*o.Qtty)," & evcode & "),0,0,0,0,p.company,p.taxno from (((documents d left join Operations o on d.Acct=o.acct and d.OperType=o.OperType) left join Partners p on o.PartnerID=p.id) Left join Objects Ob on o.objectid=ob.id) where (d.OperType=2 or d.OperType=16 or d.opertype=26 or d.opertype=27 or d.opertype=34) and d.InvoiceDate>='" &
                                    StartDate.ToString("yyyy-MM-dd") & "' and d.InvoiceDate<='" &
                                    EndDate.ToString("yyyy-MM-dd") & "' and ob.name like  '" & st &
                                    "' group by d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno")

                        End If
                        ' Both forms group by d.opertype so that notes and sales of the same
                        ' invoice number stay on separate rows; the column is then dropped before
                        ' writing.
                        If BoolOption1 = True Then
                            tempObjectVar =
                                "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut + (ABS(1 - " &
                                VATPOS & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut - (ABS(1 - " &
                                VATNEG & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatOut*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],0,0,0,0,p.company,p.taxno,d.opertype as Opertype from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join Partners p on o.PartnerID=p.id left join objects ob on o.objectid=ob.id left join goods g on o.goodid = g.id where d.OperType in (2,16,27,34) and d.InvoiceDate>='" &
                                StartDate.ToString("yyyy-MM-dd") & "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") &
                                "' and ob.name like  '" & st &
                                "' group by d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno,d.opertype"
                        Else
                            ' Per-line form: writes each line's quantity rounded to 3 places, the
                            ' second goods name and the goods id, grouped per goods and quantity
                            ' within each document.
                            tempObjectVar =
                                "select d.invoicenumber,(case d.PaymentType when 1 then 'T' when 2 then 'P' else 'P' end),convert(nvarchar(10),d.invoicedate,104),0,Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut + (ABS(1 - " &
                                VATPOS & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) else O.qtty*(o.PriceOut + (ABS(1 - " & VATPOS & " )) *o.VatOut) end)," & evcode & ") as [Сума с ДДС],Round(Sum(case o.opertype when 27 then -O.qtty*(o.PriceOut - (ABS(1 - " &
                                VATNEG & " )) *o.VatOut) when 34 then -O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) else O.qtty*(o.PriceOut - (ABS(1 - " & VATNEG & " )) *o.VatOut) end)," & evcode & ") as [Сума без ДДС],Round(Sum(case o.opertype when 27 then -o.VatOut*o.Qtty when 34 then -o.VatOut*o.Qtty else o.VatOut*o.Qtty end)," & evcode & ") as [ДДС],Round(o.qtty,3),0,g.name2,o.goodid,p.company,p.taxno,d.opertype as Opertype from documents d  left join Operations o on d.Acct=o.acct and d.OperType=o.OperType left join Partners p on o.PartnerID=p.id left join objects ob on o.objectid=ob.id left join goods g on o.goodid = g.id where d.OperType in (2,16,27,34) and d.InvoiceDate>='" &
                                StartDate.ToString("yyyy-MM-dd") & "' and d.InvoiceDate<='" & EndDate.ToString("yyyy-MM-dd") &
                                "' and ob.name like  '" & st &
                                "' group by d.invoicenumber,d.paymenttype,d.InvoiceDate,p.Company,p.taxno,d.opertype, o.goodid, o.qtty, g.name2"
                        End If

                        If numberformatset = 1 Then
                            ds = GlobalData.WHPro.dbApp.ExecuteDataset(tempObjectVar)
                        End If

                        ' Removes the column that exists only for grouping; this throws if the
                        ' DataSet lacks an Opertype column, and the Catch below then logs the
                        ' error and stops the server.
                        ds.Tables(0).Columns.Remove("Opertype")
                        ' Same naming rule as the four files above, with the ExportMS_ prefix; a
                        ' second run on the same day for the same site replaces it.
                        mFile2 = Path.Combine(GlobalExchangeFolder.ToString(), "ExportMS_" & Today.ToString("dd.MM.yyyy") & "_" &
                                 ServerObject & ".csv")
                        Dim sw As New StreamWriter(mFile2, False, Encoding.GetEncoding(1251))
                        For Each dr As DataRow In ds.Tables(0).Rows
                            For Each column As DataColumn In ds.Tables(0).Columns
                                If column.Caption = "PT" Then
                                    If dr(column) = 1 Then
                                        sw.Write("T;")
                                    End If
                                    If dr(column) <> 1 Then
                                        sw.Write("P;")
                                    End If
                                Else
                                    sw.Write(dr(column).ToString() & ";")
                                End If
                                x = 5
                            Next column
                            sw.Write(vbNewLine)
                        Next dr
                        sw.Close()
                        MsgBox("Успешен експорт в файл: " & mFile2, vbOKOnly + vbInformation, "Информация")
                        ' Leaves the loop directly, so the later success message for the first
                        ' method is not shown after this one.
                        Exit For
                    End If
                    ' Reached only after the first method has written its four files; lists every
                    ' generated path.
                    If table(i).ToString() = "Доставки, продажби и разплащания" Then
                        MsgBox(
                            "Успешен експорт.Генерирани файлове:" & vbNewLine & mFile & vbNewLine & mFile1 & vbNewLine & mFile3 &
                            vbNewLine & mFile4, vbOKOnly + vbInformation, "Информация")
                    End If
                    ' Ends the loop after the first entry whatever it held.
                    Exit For
                Next i

                ' Resets the state before stopping, then StopWorking records Stopped and clears
                ' Started so the export can be started again.
                ServerActiveState = ServerActiveState.NotDefined
                StopWorking()
            End If
        Catch ex As Exception
            ' Any database, file or data error is logged and the server is stopped; the user gets
            ' no message box for a failed export.
            Logger.RegisterMessage(Me, ex)
            StopWorking()
        End Try
        ' Runs after every path that entered the Try, successful or failed.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Stops the work.
    ''' </summary>
    Public Overrides Sub StopWorking()
        Try
            If Started = True Then
                ' Cleared before the base stop so a new StartWorking is accepted even if the base
                ' stop throws.
                Started = False

                GC.Collect()
                MyBase.StopWorking()

                Managers.Logger.RegisterMessage(Me, "Stopped")
                ServerActiveState = ServerActiveState.Stopped
            End If
        Catch ex As Exception
            ' Rethrows to the caller; when StartWorking calls this from its Catch block, the
            ' exception leaves StartWorking.
            Throw
        End Try

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Also serves as the key for this server's captions in GlobalTranslateManager, used in
    ''' Initialize.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return SERVER_TYPE_NAME
    End Function
End Class
