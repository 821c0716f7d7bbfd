' Wraps device-manager drivers for a fiscal printer, customer displays and a scale, and turns cash
' receipts into driver calls. The constructor works out the country ID and the config path, stores
' the configuration, and then calls OpenDevices, which fills the driver fields that every other
' method reads. A receipt is printed in a fixed order: ReceiptNew, then item or text lines, then
' payments, a connection check, ReceiptPrint, and finally copying the driver's receipt ID, date
' and ECR ID back into the ECRReceipt. With the print-server driver, the methods write a
' separator-delimited command to InternalLog instead of printing. The display methods share
' AvailableDisplays, Display_Drivers and the AntiFlicker cache, all indexed by display number.
Option Strict On

Imports Telbebex.Common.CommonModule
Imports Telbebex.Resources
Imports Telbebex.Controls.ErrorReport
Imports System.IO

Namespace WarehousePro

Partial Public Class HardwareWrapper

#Region "Private constants"

    Private Const DeviceManagerVersion As String = "1.03"
    Private Const DeviceManagerConfig As String = "DeviceTestTool.config"
    Private Const DeviceManagerDictionary As String = "Dictionary_DTT.lng"
    ''' <summary>
    ''' Composite format pattern that takes a display index; the fiscal and scale descriptors are
    ''' fixed names.
    ''' </summary>
    Private Const DeviceDescriptorDisplay As String = "Display_{0}"
    Private Const DeviceDescriptorFiscal As String = "Fiscal_Printer_00"
    Private Const DeviceDescriptorScale As String = "Scale_00"

#End Region

#Region "Private variables"

    ''' <summary>
    ''' Sizes Display_Drivers and AntiFlicker when the fields are initialised, so valid display
    ''' indices are 0 to 9. Changing this value later does not resize either array.
    ''' </summary>
    Private SupportedDisplays As Integer = 10
    Private _DeviceTypes As DeviceManager.eDeviceTypes
    Private ReadOnly m_CountryDM As Short
    Private m_AppDataPath As String
    Private ReadOnly m_ConfigFileDM As String
    Private ReadOnly m_Config As Setup.Configuration
    Private ReadOnly m_dbApp As Data.Database

    ''' <summary>
    ''' Indexed by the display numbers held in AvailableDisplays; the display methods touch only
    ''' slots whose index is listed there.
    ''' </summary>
    Private Display_Drivers(SupportedDisplays - 1) As DeviceManager.FPMainClass
    Private Display_Driver As DeviceManager.FPMainClass
    Private FP_Driver As DeviceManager.FPMainClass
    Private Scale_Driver As DeviceManager.FPMainClass

    ''' <summary>
    ''' Holds the last text sent to each display, at the same index as Display_Drivers. Text equal
    ''' to the cached value is not sent again, and ClearDisplays resets the cache so the next text
    ''' always goes out.
    ''' </summary>
    Private AntiFlicker(SupportedDisplays - 1) As String
    ''' <summary>
    ''' Non-generic list whose items are unboxed to Integer in every display loop, so each item must
    ''' be an Integer in the range of Display_Drivers.
    ''' </summary>
    Private AvailableDisplays As New ArrayList
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Chains to the configuration-only constructor first, so OpenDevices runs while m_dbApp is
    ''' still Nothing. The print paths, the internal log and the VAT query all use m_dbApp, so they
    ''' need this overload.
    ''' </summary>
    Public Sub New(db As Data.Database, cfg As Setup.Configuration)
        Me.New(cfg)
        m_dbApp = db
    End Sub

    Public Sub New(cfg As Setup.Configuration)
        m_CountryDM = CShort(GetDeviceManagerCountryID(cfg.Country))
        ' GetDeviceTestToolPath creates the folder when it is missing and caches it in
        ' m_AppDataPath. The country ID and this path are set before OpenDevices runs, but
        ' m_Config is only set after the call.
        m_ConfigFileDM = Path.Combine(GetDeviceTestToolPath(), DeviceManagerConfig)
        m_Config = cfg
        OpenDevices()
    End Sub

#End Region

    Public Property DeviceTypes As DeviceManager.eDeviceTypes
        Get
            Return _DeviceTypes
        End Get
        Set
            _DeviceTypes = Value
        End Set
    End Property

    Public Property Message As String

    ''' <summary>
    ''' Prints one part of a split payment. When isLastPayment is True, the real item lines are
    ''' printed as fiscal items. Otherwise receipt.Total is spread over the account's VAT groups as
    ''' fiscal items, and the goods are listed only as non-fiscal text. In both cases the full set
    ''' of payments follows.
    ''' </summary>
    Public Function PrintPartialReceipt(receipt As CashReceipt, ecrData As ECRReceipt, isLastPayment As Boolean) As PrintResult
        Dim hasErrors As Boolean
        Dim totalSum As Double

        Dim LineNumber As Integer
        Dim Success As Boolean = True
        Dim fscmd As String = ""
        ' Chr(1) separates the fields of the print-server command; the command also starts with a
        ' separator, so the first field follows a leading Chr(1).
        Dim sep As String = Chr(1)

        Try
            If FP_Driver Is Nothing Then
                Return PrintResult.Failed
            End If
            ' Only the first source document's operation type and account are used, so SourceDocs
            ' must have at least one entry.
            Dim oper As TOperType = ecrData.SourceDocs(0).OperType
            Dim acct As Integer = ecrData.SourceDocs(0).Acct

            ' This path prints nothing and leaves ecrData untouched. The command goes only to
            ' InternalLog, and OK is returned unless the insert throws.
            If IsPrintServerDriver() Then

                fscmd = sep & "False" & sep ' TestMode

                fscmd = fscmd & acct & sep ' acct
                fscmd = fscmd & CInt(oper) & sep ' OperationType
                fscmd = fscmd & CInt(1) & sep ' Type=1 (fiscal receipt)
                fscmd = fscmd & CStr(Math.Abs(receipt.Total)) & sep ' Summ
                fscmd = fscmd & String.Empty & sep ' BarCode
                fscmd = fscmd & String.Empty & sep ' PrefixArray
                fscmd = fscmd & "False" & sep ' Reserved

                InsertIntoInternalLog(fscmd)

                Return PrintResult.OK
            End If

            InitFPScriptInfo(ecrData)

            With FP_Driver
                .ReceiptNew()
                Dim itemName As String
                If isLastPayment = True Then
                    If isLastPayment = Success Then

                        totalSum = 0
                        'Fiscal part
                        For Each row As ReceiptLine In receipt.ReceiptLines
                            itemName = row.PrintName
                            If (itemName Is Nothing) Or (itemName = String.Empty) Then
                                itemName = row.Name
                            End If
                            If Not row.IsText Then
                                ' The rounded values are written back into the caller's receipt
                                ' lines. Price is forced positive with 2 decimals and quantity
                                ' gets 3 decimals; VATValue is multiplied by 100 to give a
                                ' percentage, for example 0.2 becomes 20.
                                row.Price = MIRound(Math.Abs(CDbl(row.Price)), 2)
                                row.Quantity = MIRound(CDbl(row.Quantity), 3)
                                If row.VATCode Is Nothing Then row.VATCode = String.Empty

                                .ReceiptAddItem(row.Code, itemName, CDbl(row.Price), CDbl(row.Quantity), row.VATCode, CDbl(row.VATValue * 100),
                                            row.ItemDescription, 0, 0, 0, " ", CShort(row.ItemLabelType),
                                            row.ItemGTIN, row.ItemIdentifier, row.ItemSerial, row.ItemPrefix, CShort(row.GoodType + 1), CShort(row.PaymentType))

                                ' Adds up the rounded line amounts, for example 1.99 x 3 adds
                                ' 5.97. ReceiptPrint later uses this to compute the paid
                                ' difference.
                                totalSum += MIRound(CDec(CDbl(row.Price) * CDbl(row.Quantity)), 2)
                            Else
                                .ReceiptAddText(itemName)
                            End If
                            LineNumber = LineNumber + 1
                        Next
                    End If
                Else
                    Dim tbVATGroups As DataTable
                    ' Gives one row per VAT code whose SaleSum shares add up to receipt.Total; an
                    ' account with no operations gives no rows and so no fiscal items.
                    tbVATGroups = GetReceiptByVATGroups(receipt.Total, acct, oper)
                    For Each row As DataRow In tbVATGroups.Rows
                        ' VATValue here is the fraction from GetOperationGroupedByVAT, so it is
                        ' multiplied by 100 as on the item lines. The two trailing arguments are
                        ' the same as for the cash-receipt addition.
                        .ReceiptAddItem("", "ЧАСТИЧНО ПЛАЩАНЕ", CDbl(row("SaleSum")), 1, CStr(row("VATCode")), CDbl(row("VATValue")) * 100, "", 0, 0, 0, " ", -1, "", "", "", "", 1, 4)
                    Next
                    ' On this branch the items are text only, so they add nothing to the fiscal
                    ' total. totalSum is still summed, but the paid difference passed below is 0
                    ' when isLastPayment is False.
                    totalSum = 0
                    'Fiscal part
                    For Each row As ReceiptLine In receipt.ReceiptLines
                        itemName = row.PrintName
                        If (itemName Is Nothing) Or (itemName = String.Empty) Then
                            itemName = row.Name
                        End If
                        If Not row.IsText Then
                            row.Price = MIRound(Math.Abs(CDbl(row.Price)), 2)
                            row.Quantity = MIRound(CDbl(row.Quantity), 3)
                            ' Prints two text lines per item: first quantity and unit price, then
                            ' the name and line amount joined by the driver's <STRETCH> scripting.
                            .ReceiptAddText(Format(CDbl(row.Quantity), "0.000") & " x " & Format(CDbl(row.Price), "0.00"))
                            ' The name is cut so that name plus amount fits in NonFiscalSymbols -
                            ' 1 characters. For example, a width of 32 and the amount "12.50"
                            ' leave 32 - 1 - 5 = 26 characters for the name.
                            .ReceiptAddText(.DoScripting(Left(itemName, .NonFiscalSymbols - 1 - Len(Format(CDbl(row.Quantity * row.Price), "0.00"))) & "<STRETCH>" & Format(CDbl(row.Quantity * row.Price), "0.00"), .NonFiscalSymbols))
                            totalSum += MIRound(CDec(CDbl(row.Price) * CDbl(row.Quantity)), 2)
                        Else
                            .ReceiptAddText(itemName)
                        End If
                        LineNumber = LineNumber + 1
                    Next
                End If

                ' Payment types 0 to 8 are registered in a fixed order. An advance is added here
                ' as type 0, and again below as type 3 with the third argument True unless the
                ' operation is a group invoice.
                .ReceiptAddPayment(receipt.PaidCash, 0, False) ' Paid in cash
                If receipt.PaidAdvanced > 0 Then
                    .ReceiptAddPayment(receipt.PaidAdvanced, 0, False) ' Paid in cash - Advance
                End If
                .ReceiptAddPayment(receipt.PaidBank, 1, False) ' Paid in bank
                .ReceiptAddPayment(receipt.PaidCard, 2, False) ' Paid in card
                .ReceiptAddPayment(receipt.PaidVoucher, 3, False) ' Paid in coupon
                .ReceiptAddPayment(receipt.PaidElectronicPoints, 4, False) ' Paid with Electronic points
                .ReceiptAddPayment(receipt.PaidOther1, 5, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther2, 6, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther3, 7, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther4, 8, False) ' Paid other type

                If oper <> TOperType.Group_Invoice And receipt.PaidAdvanced > 0 Then
                    .ReceiptAddPayment(receipt.PaidAdvanced, 3, True, String.Empty) ' Paid in iCash - Advance
                End If

                ' The connection is checked only after the whole receipt has been built. A failure
                ' logs strPrintError for the active user and returns Failed without filling
                ' ecrData.
                If Not IsConnectedFP() Then
                    m_dbApp.ApplicationLog(Dictionary.GetResource("strPrintError"), m_Config.ActiveUserID)
                    Return PrintResult.Failed
                End If

                ' The first flag is True when the advance covers a positive total. The return flag
                ' is set for Cash operations, for credit notes under Regulation 18, or for a
                ' negative total. On the last payment the difference is items minus total, for
                ' example 100.00 - 99.50 = 0.50; ReceiptPrint's result overwrites totalSum.
                totalSum = .ReceiptPrint(receipt.Total > 0 AndAlso receipt.PaidAdvanced >= receipt.Total,
                                         oper = TOperType.Cash OrElse (m_Config.isRegulation18 AndAlso oper = TOperType.CreditNote) OrElse receipt.Total < 0, ' Return
                                         False, ' Cancel
                                         CDbl(IIf(isLastPayment, MIRound(totalSum - receipt.Total, 2), 0)), hasErrors, False) ' PaidDifference

                ecrData.ReceiptID = .ReceiptID
                ecrData.ReceiptDate = .ReceiptDate
                ecrData.ECRID = .ECRID
                ' Under Regulation 18 the description takes the unique sale number from the
                ' driver's script info; otherwise it is empty.
                ecrData.Description = If(m_Config.isRegulation18, DirectCast(.ScriptInfo, DeviceManager._FPScriptInfo).UniqueSaleNumber, String.Empty)

                ' Fallbacks when the driver gives no data: a receipt ID of 0 becomes the account
                ' number, and a date before 1900, such as an unset Date, becomes the current time.
                If ecrData.ReceiptID = 0 Then ecrData.ReceiptID = acct
                If ecrData.ReceiptDate.Year < 1900 Then ecrData.ReceiptDate = Now

                ' Driver state 108 is reported as Skipped after ecrData has already been filled,
                ' and any error flag is ignored.
                If .State = 108 Then
                    hasErrors = False
                    Return PrintResult.Skipped
                End If
            End With

            If hasErrors Then
                Return PrintResult.Failed
            Else
                Return PrintResult.OK
            End If
        Catch ex As System.Exception
            ' Any exception is shown through ShowError and turned into Failed, so callers get no
            ' exception from this method.
            ShowError(ex, NameOf(PrintPartialReceipt), "")
            Return PrintResult.Failed
        End Try
    End Function

    ''' <summary>
    ''' Prints a full receipt from its item lines. When the items come to less than the total, an
    ''' addition line makes up the difference. With Regulation 18 and dontPrintReceipt, nothing is
    ''' printed, but ecrData is still filled from the driver and marked as non-fiscal.
    ''' </summary>
    Public Function PrintReceipt(receipt As CashReceipt, ecrData As ECRReceipt, dontPrintReceipt As Boolean) As PrintResult
        Dim hasErrors As Boolean
        Dim totalSum As Double
        Dim VatPercent As Double

        Dim LineNumber As Integer
        Dim fscmd As String = ""
        Dim sep As String = Chr(1)

        Try
            If FP_Driver Is Nothing Then
                Return PrintResult.Failed
            End If

            Dim oper As TOperType = ecrData.SourceDocs(0).OperType
            Dim acct As Integer = ecrData.SourceDocs(0).Acct

            If IsPrintServerDriver() Then

                fscmd = sep & "False" & sep ' TestMode

                fscmd = fscmd & acct & sep ' acct
                fscmd = fscmd & CInt(oper) & sep ' OperationType
                fscmd = fscmd & CInt(1) & sep ' Type=1 (fiscal receipt)
                fscmd = fscmd & CStr(Math.Abs(receipt.Total)) & sep ' Summ
                fscmd = fscmd & String.Empty & sep ' BarCode
                fscmd = fscmd & String.Empty & sep ' PrefixArray
                fscmd = fscmd & "False" & sep ' Reserved

                InsertIntoInternalLog(fscmd)

                Return PrintResult.OK
            End If

            InitFPScriptInfo(ecrData)

            With FP_Driver
                Dim taxGroup As Object
                .ReceiptNew()
                Dim itemName As String

                totalSum = 0
                taxGroup = Nothing
                VatPercent = 0

                'Fiscal part
                For Each row In receipt.ReceiptLines
                    itemName = row.PrintName
                    If (itemName Is Nothing) Or (itemName = String.Empty) Then
                        itemName = row.Name
                    End If
                    If Not row.IsText Then
                        row.Price = MIRound(Math.Abs(CDbl(row.Price)), 2)
                        row.Quantity = MIRound(CDbl(row.Quantity), 3)
                        If row.VATCode Is Nothing Then row.VATCode = String.Empty

                        .ReceiptAddItem(row.Code, itemName, CDbl(row.Price), CDbl(row.Quantity), row.VATCode, CDbl(row.VATValue * 100),
                                    row.ItemDescription, 0, 0, 0, " ", CShort(row.ItemLabelType),
                                    row.ItemGTIN, row.ItemIdentifier, row.ItemSerial, row.ItemPrefix, CShort(row.GoodType + 1), CShort(row.PaymentType))

                        totalSum += MIRound(CDec(CDbl(row.Price) * CDbl(row.Quantity)), 2)
                        ' Only the last non-text line's VAT rate and code are kept, and the
                        ' addition line below uses them.
                        VatPercent = row.VATValue
                        taxGroup = row.VATCode
                    Else
                        .ReceiptAddText(itemName)
                    End If
                    LineNumber = LineNumber + 1
                Next

                'adds the difference between the receipt total and the sum of the items
                If oper <> TOperType.Group_Invoice AndAlso (MIRound(totalSum, 2) < MIRound(receipt.Total, 2) And Math.Abs(MIRound((receipt.Total - totalSum), 2)) > 0) Then
                    totalSum = Math.Abs(MIRound((receipt.Total - totalSum), 2))
                    .ReceiptAddItem("", Dictionary.GetResource("strCashReceiptAddition"), totalSum, 1, taxGroup.ToString(), CDbl(VatPercent * 100), "", 0, 0, 0, " ", -1, "", "", "", "", 1, 4)
                End If

                Dim TaxGroupNonFiscalTxt As String = String.Empty

                ' For Macedonia, Bulgaria and Romania, the VAT code of the goods row with ID 1 is
                ' read. Any result that is not a string gives an empty text, which is passed with
                ' the advance payment below.
                If (m_Config.Country = TCountry.Macedonia Or m_Config.Country = TCountry.Bulgaria OrElse m_Config.Country = TCountry.Romania) Then
                    Dim sql_qTaxGroup As String
                    sql_qTaxGroup = "SELECT v.Code FROM goods g, vatgroups v WHERE g.TaxGroup = v.ID AND g.ID = 1"

                    Dim res As Object = m_dbApp.ExecuteScalar(sql_qTaxGroup)
                    TaxGroupNonFiscalTxt = If(TypeOf res Is String, res, String.Empty).ToString
                End If

                .ReceiptAddPayment(receipt.PaidCash, 0, False) ' Paid in cash
                If receipt.PaidAdvanced > 0 Then

                    .ReceiptAddPayment(receipt.PaidAdvanced, 0, False) ' Paid in cash - Advance
                End If
                .ReceiptAddPayment(receipt.PaidBank, 1, False) ' Paid in bank
                .ReceiptAddPayment(receipt.PaidCard, 2, False) ' Paid in card
                .ReceiptAddPayment(receipt.PaidVoucher, 3, False) ' Paid in coupon
                .ReceiptAddPayment(receipt.PaidElectronicPoints, 4, False) ' Paid with Electronic points
                .ReceiptAddPayment(receipt.PaidOther1, 5, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther2, 6, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther3, 7, False) ' Paid other type
                .ReceiptAddPayment(receipt.PaidOther4, 8, False) ' Paid other type

                If oper <> TOperType.Group_Invoice And receipt.PaidAdvanced > 0 Then
                    .ReceiptAddPayment(receipt.PaidAdvanced, 3, True, TaxGroupNonFiscalTxt) ' Paid in iCash - Advance
                End If

                ' When no physical print is wanted, both the connection check and ReceiptPrint are
                ' skipped, so hasErrors stays False and the result is OK.
                If m_Config.isRegulation18 AndAlso dontPrintReceipt Then
                    ecrData.ReceiptType = ReceiptTypes.NonFiscalReceipt
                Else

                    If Not IsConnectedFP() Then
                        m_dbApp.ApplicationLog(Dictionary.GetResource("strPrintError"), m_Config.ActiveUserID)
                        Return PrintResult.Failed
                    End If

                    ' Unlike PrintPartialReceipt, the credit-note return case here depends on the
                    ' country being Bulgaria, not on isRegulation18, and the paid difference is
                    ' always 0.
                    totalSum = .ReceiptPrint(receipt.Total > 0 AndAlso receipt.PaidAdvanced >= receipt.Total,
                                         oper = TOperType.Cash OrElse (m_Config.Country = TCountry.Bulgaria AndAlso oper = TOperType.CreditNote) OrElse receipt.Total < 0,
                                         False, 0, hasErrors, False)
                End If

                ecrData.ReceiptID = .ReceiptID
                ecrData.ReceiptDate = .ReceiptDate
                ecrData.ECRID = .ECRID
                ecrData.Description = If(m_Config.isRegulation18, DirectCast(.ScriptInfo, DeviceManager._FPScriptInfo).UniqueSaleNumber, String.Empty)

                If ecrData.ReceiptID = 0 Then ecrData.ReceiptID = acct
                If ecrData.ReceiptDate.Year < 1900 Then ecrData.ReceiptDate = Now

                If .State = 108 Then
                    hasErrors = False
                    Return PrintResult.Skipped
                End If
            End With

            If hasErrors Then
                Return PrintResult.Failed
            Else
                Return PrintResult.OK
            End If
        Catch ex As System.Exception
            ShowError(ex, NameOf(PrintReceipt), "")
            Return PrintResult.Failed
        End Try

    End Function

    ''' <summary>
    ''' Returns False when there is no driver or when the configured device has ID 0; only then does
    ''' it ask the driver whether it is connected.
    ''' </summary>
    Public Function IsConnectedFP() As Boolean

        If FP_Driver Is Nothing Then Return False

        With FP_Driver
            If DirectCast(.Device, DeviceManager._FPDeviceItem).ID = 0 Then Return False
            Return CBool(.IsConnected)
        End With
    End Function

    Public Function GetFPSerial() As String
        With FP_Driver
            Return CType(.Serial, String)
        End With
    End Function


    ''' <summary>
    ''' Reads the fiscal memory ID from the driver's script info, which must be a _FPScriptInfo for
    ''' the cast to succeed.
    ''' </summary>
    Public Function GetFiscalMemory() As String
        Dim res As String
        With FP_Driver
            Dim tempScript As DeviceManager._FPScriptInfo = DirectCast(.ScriptInfo, DeviceManager._FPScriptInfo)

            res = CType(tempScript.FMID, String)
        End With
        Return res
    End Function

    ''' <summary>
    ''' Builds a log line of the form "PrintServer-&lt;ip&gt;:FR&lt;command&gt;", with the command
    ''' passed through ParseInputParameter. An empty printer IP is replaced by "Server01".
    ''' </summary>
    Private Sub InsertIntoInternalLog(message As String)
        ' Insert errors are passed on, so the print-server path returns Failed.
        Dim strPrinterIP As String = FP_Driver.IP

        message = "FR" & message
        message = m_dbApp.ParseInputParameter(message, False)
        If String.IsNullOrEmpty(strPrinterIP) Then strPrinterIP = "Server01"
        message = "PrintServer-" & strPrinterIP & ":" + message
        Dim query As String =
            "INSERT INTO InternalLog (Message) VALUES ('" & message & "')"

        m_dbApp.ExecuteNonQuery(query)
    End Sub

    ''' <summary>
    ''' Splits amount over VAT codes in proportion to the account's sales. For example, sales of 60
    ''' in group A and 40 in group B with an amount of 50 give a factor of 50 percent, so the parts
    ''' are 30 and 20. An empty sales table returns the three columns with no rows.
    ''' </summary>
    Private Function GetReceiptByVATGroups(amount As Double, DocNumber As Integer, operType As Integer) As DataTable
        Dim tbSales As DataTable = GetOperationGroupedByVAT(DocNumber, operType)
        Dim tbReceiptByVAT As New DataTable
        tbReceiptByVAT.Columns.Add(New DataColumn("SaleSum", GetType(Double)))
        tbReceiptByVAT.Columns.Add(New DataColumn("VATCode", GetType(String)))
        tbReceiptByVAT.Columns.Add(New DataColumn("VATValue", GetType(Double)))
        If tbSales.Rows.Count = 0 Then Return tbReceiptByVAT
        Dim listOfSaleSum As New SortedDictionary(Of String, Double)
        Dim totalSum As Double = 0
        ' Distinct VAT codes come from DefaultView.ToTable(True, ...). totalSum adds the unrounded
        ' group sums, while the dictionary stores them rounded to 2 decimals.
        For Each row As DataRow In tbSales.DefaultView.ToTable(True, "VATCode").Rows
            If Not listOfSaleSum.ContainsKey(CStr(row("VATCode"))) Then
                totalSum += CDbl(tbSales.Compute("SUM([SaleSum])", String.Format("VATCode = '{0}'", CStr(row("VATCode"))).ToString()))
                listOfSaleSum.Add(CStr(row("VATCode")), MIRound(CDbl(tbSales.Compute("SUM([SaleSum])", String.Format("VATCode = '{0}'", CStr(row("VATCode"))).ToString())), 2))
            End If
        Next
        ' Expresses amount as a percentage of all sales, so each group's share is its sum times
        ' this factor divided by 100.
        Dim percentFromTotalAmount As Double = (amount * 100) / totalSum
        Dim totalDistributedSum As Double = 0
        Dim partSum As Double = 0
        Dim counter As Integer = 0
        For Each elementOfList As KeyValuePair(Of String, Double) In listOfSaleSum
            partSum = MIRound((elementOfList.Value * percentFromTotalAmount) / 100, 2)
            totalDistributedSum += partSum
            ' Rounding leftovers go to the last group in sorted key order, when the rounded parts
            ' differ from amount. For example, three groups of 10.00 each with an
            ' amount of 10.00 give 3.33 + 3.33 + 3.33 = 9.99, so the last part becomes 3.34.
            If (counter = listOfSaleSum.Count - 1) AndAlso (MIRound(totalDistributedSum, 2) <> MIRound(amount, 2)) Then
                partSum += MIRound(amount - totalDistributedSum, 2)
            End If
            Dim newRow As DataRow = tbReceiptByVAT.NewRow()
            newRow("SaleSum") = partSum
            newRow("VATCode") = elementOfList.Key
            ' The VAT rate is taken from the first sales row with this code;
            ' GetOperationGroupedByVAT gives that rate as a fraction.
            newRow("VATValue") = CDbl(tbSales.Select($"VATCode = '{ elementOfList.Key}'")(0)("VATValue"))
            tbReceiptByVAT.Rows.Add(newRow)
            counter += 1
        Next
        Return tbReceiptByVAT
    End Function

    ''' <summary>
    ''' Sums each VAT group's sale value for one account and operation type, with the VAT rate
    ''' divided by 100. The VATPrice setting is embedded as an integer in the expression; for
    ''' example, a value of 0 gives Qtty * (PriceOut + VATOut).
    ''' </summary>
    Private Function GetOperationGroupedByVAT(Acct As Long, Opertype As Integer) As DataTable
        Dim sql_SelectOper As String
        Dim tbSales As New DataTable
        sql_SelectOper = "SELECT SUM(o.Qtty*(o.PriceOut + o.VATOut * (1 + (" & CInt(m_Config.VATPrice) & ")))) AS [SaleSum], vg.Code AS VATCode, vg.VATValue/100 AS VatValue "
        sql_SelectOper = sql_SelectOper & " FROM ((operations o "
        sql_SelectOper = sql_SelectOper & " LEFT JOIN goods g ON g.ID = o.GoodID)"
        sql_SelectOper = sql_SelectOper & " LEFT JOIN vatgroups vg ON vg.ID = g.TaxGroup)"
        sql_SelectOper = sql_SelectOper & " WHERE Acct = ? AND OperType = ?"
        sql_SelectOper = sql_SelectOper & " GROUP BY vg.Code, vg.VATValue"
        Try
            ' Account and operation type are passed as positional ? parameters in query order. On
            ' failure the error is shown and an empty table with no columns is returned.
            tbSales = m_dbApp.ExecuteDataset(sql_SelectOper, Acct, Opertype).Tables(0).Copy
        Catch ex As Exception
            ShowError(ex, NameOf(GetOperationGroupedByVAT), "")
        End Try
        Return tbSales
    End Function

#Region "Display"

    ''' <summary>
    ''' Clears every listed display and resets its AntiFlicker entry. On Error Resume Next lets the
    ''' loop go on to the next display after a failure.
    ''' </summary>
    Public Sub ClearDisplays()
        On Error Resume Next
        For Each deviceID As Integer In AvailableDisplays
            AntiFlicker(deviceID) = Nothing
            Display_Drivers(deviceID).DisplayClearText()
        Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Shows two lines: the name padded or cut to the display width, then "qty x price" roughly
    ''' centred. The price has the discount percent applied, for example 10 with 15 percent off
    ''' shows 8.50.
    ''' </summary>
    Public Sub DisplaySendItem(Name As String, Price As Decimal, Quantity As Decimal, discount As Decimal)
        On Error Resume Next

        Dim DisplaySymbols As Integer, Qty As String, Prc As String
        Dim Width As Integer, PaddingLeft As Integer
        Dim strText As String

        For Each deviceID As Integer In AvailableDisplays
            DisplaySymbols = Display_Drivers(deviceID).DisplaySymbols
            Prc = Format(Price * (1 - (discount / 100)), "0.00")
            ' Whole quantities show without decimals, for example "2", and others with three, for
            ' example "1.500".
            If CLng(Quantity) = Quantity Then
                Qty = Format(Quantity, "0")
            Else
                Qty = Format(Quantity, "0.000")
            End If

            ' Quantity and price are padded to the longer of the two, with quantity left-aligned
            ' and price right-aligned.
            Width = Len(Prc)
            If Len(Qty) > Width Then
                Width = Len(Qty)
            End If

            Prc = IIf(Prc.Length <= Width, String.Format("{0," & Width & "}", Prc), Prc).ToString()
            Qty = IIf(Qty.Length <= Width, String.Format("{0,-" & Width & "}", Qty), Qty).ToString()

            strText = Qty & " x " & Prc
            ' Right-aligning in this many characters roughly centres the text. For example, "2
            ' x 8.50" is 11 characters; on a 20-character display 10 + 5 + 1 = 16 gives 5 leading
            ' spaces.
            PaddingLeft = DisplaySymbols \ 2 + strText.Length \ 2 + 1

            strText = If(strText.Length <= DisplaySymbols, String.Format($"{{0,{PaddingLeft}}}", strText), strText.Substring(0, DisplaySymbols))

            strText = If(Name.Length <= DisplaySymbols,
                  String.Format($"{{0,-{DisplaySymbols}}}", Name) & Chr(13) & Chr(10) & strText,
                  Name.Substring(0, DisplaySymbols) & Chr(13) & Chr(10) & strText)

            If strText = AntiFlicker(deviceID) Then Exit Sub

            AntiFlicker(deviceID) = strText
            Display_Drivers(deviceID).DisplaySetText((strText))
        Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Like the other driver-name checks, this casts FP_Driver.Device to _FPDeviceItem, so
    ''' FP_Driver must be set before it is called.
    ''' </summary>
    Public Function IsKKMToolDriver() As Boolean
        Dim deviceDriver As String = DirectCast(FP_Driver.Device, DeviceManager._FPDeviceItem).Driver
        Return deviceDriver = "FPKKMTool"
    End Function

    Public Function IsMerckuryDriver() As Boolean
        Dim deviceDriver As String = DirectCast(FP_Driver.Device, DeviceManager._FPDeviceItem).Driver
        Return deviceDriver = "FPMercuryMSK"
    End Function

    ''' <summary>
    ''' Limits the text to two display lines and puts CRLF after the first. On a 20-character
    ''' display, 30 characters become 20 + CRLF + 10, and 50 characters are first cut to 40.
    ''' </summary>
    Public Sub DisplaySetText(text As String)
        On Error Resume Next


        For Each deviceID As Integer In AvailableDisplays

            Dim DisplaySymbols As Integer = Display_Drivers(deviceID).DisplaySymbols

            Dim strText As String = text
            If strText.Length > 2 * DisplaySymbols Then
                strText = strText.Substring(0, 2 * DisplaySymbols)
            End If
            If strText.Length > DisplaySymbols Then
                strText = strText.Insert(DisplaySymbols, Chr(13) & Chr(10))
            End If

            If strText = AntiFlicker(deviceID) Then Exit Sub

            AntiFlicker(deviceID) = strText
            Display_Drivers(deviceID).DisplaySetText(strText)

        Next
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' In both print methods this check runs only after the FP_Driver null check.
    ''' </summary>
    Public Function IsPrintServerDriver() As Boolean
        Dim deviceDriver As String = DirectCast(FP_Driver.Device, DeviceManager._FPDeviceItem).Driver
        Return deviceDriver = "FPPrintServer"
    End Function

    ''' <summary>
    ''' Sends the same total text, with the resource label and two decimals, to each listed display,
    ''' skipping any display whose cached text already matches.
    ''' </summary>
    Public Sub DisplaySendTotal(Total As Double)
        On Error Resume Next

        Dim strText As String = String.Format("{0}: {1}", Dictionary.GetResource("strTotalSum"), Format(Total, "0.00"))

        For Each deviceID As Integer In AvailableDisplays
            If strText = AntiFlicker(deviceID) Then Exit Sub
            AntiFlicker(deviceID) = strText
            Display_Drivers(deviceID).DisplaySetText(strText)
        Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Unlike ClearDisplays, this leaves AntiFlicker as it is, so sending the same text again after
    ''' a clear is skipped.
    ''' </summary>
    Public Sub DisplayClearText()
        On Error Resume Next
        For Each deviceID As Integer In AvailableDisplays
            Display_Drivers(deviceID).DisplayClearText()
        Next
        On Error GoTo 0
    End Sub

#End Region

#Region "Scales"
    ''' <summary>
    ''' Returns 0 when no scale driver is open or when the scale call throws.
    ''' </summary>
    Public Function GetQuantity(price As Double, description As String, groupCode As String) As Double
        Dim res As Double = 0

        Try
            If Scale_Driver IsNot Nothing Then
                res = Scale_Driver.ScaleGetQuantity(price, description)
            End If
        Catch ex As Exception
            res = 0
        End Try
        Return res
    End Function

#End Region

    ''' <summary>
    ''' Builds the tool folder under the common application-data directory on the first call,
    ''' creating it if missing. Later calls return the cached path without checking the disk.
    ''' </summary>
    Public Function GetDeviceTestToolPath() As String
        If String.IsNullOrEmpty(m_AppDataPath) Then
            m_AppDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Telbebex", "Device Test Tool")

            If Not Directory.Exists(m_AppDataPath) Then
                Directory.CreateDirectory(m_AppDataPath)
            End If
        End If
        Return m_AppDataPath
    End Function

End Class

End Namespace
