' Builds the DataSets that printed documents are filled from: invoices, received invoices,
' receipts, payments, advance payments, price change lists and revaluation lists. Each public
' entry point turns a document number into one or more operation accounts, with their dates,
' partners and operator, and passes them to GetDocumentData. GetDocumentData fills the named
' tables MyCompany, Partner, OperationHeader, Payment, VatGroups, Configuration and
' OperationDetails from SQL that private helpers assemble piece by piece. Receipts and payments
' for some configured countries go to GetUSADocumentData instead, which fills a different set of
' tables. The instance fields docType, paidAmount, paymentDocNo and objectPriceGroup keep their
' values from one call to the next, so the order of calls on the same instance changes what later
' documents show.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Resources
Imports Telbebex.Setup

Public Class DocumentsSource
    ''' <summary>
    ''' Every query in the class runs through this connection. The "?" placeholders in each SQL
    ''' string are bound in order from the parameter values passed with it.
    ''' </summary>
    Private dbConnection As Database
    ''' <summary>
    ''' Supplies country, language, VAT mode, price visibility, decimal places, logo path and the
    ''' active user, all of which steer the queries below.
    ''' </summary>
    Private config As Configuration
    ''' <summary>
    ''' The value -1 means no paid amount was given, and GetPaymentStatement then sums the payments
    ''' table itself. GetPaymentData and GetAdvancePaymentData set this field and nothing resets it,
    ''' so later documents built on the same instance reuse the last value.
    ''' </summary>
    Private paidAmount As Double = -1
    ''' <summary>
    ''' The value -1 means no payment document. Only GetPaymentData sets it, and GetDocumentData
    ''' reads it only for the Russia country setting, where it replaces the SrcDocID column.
    ''' </summary>
    Private paymentDocNo As Long = -1
    ''' <summary>
    ''' Stays Nothing until GetObjectPriceGroup first runs, which then caches it. It is never
    ''' cleared, so every later document on this instance reuses the first price group found.
    ''' </summary>
    Private objectPriceGroup As String
    ''' <summary>
    ''' Only GetInvoiceData sets this. GetDocumentData reads it to choose the documents subquery, so
    ''' the other entry points get whatever the last invoice call left here, or the enum's default
    ''' value when there was none.
    ''' </summary>
    Private docType As TDocumentType

#Region " Class Functions "
    ''' <summary>
    ''' Only stores the two references and runs no queries, so both must be ready before any Get
    ''' method is called.
    ''' </summary>
    Public Sub New(ByVal dbConn As Database, ByVal cfg As Configuration)
        dbConnection = dbConn
        config = cfg
    End Sub


    ''' <summary>
    ''' Finds every document account that shares the given invoice number, reads one date, partner
    ''' and operator for each, and passes them to GetDocumentData as an invoice. partnerID is used
    ''' only to decide whether the document is OSS and does not filter which documents are found.
    ''' </summary>
    Public Function GetInvoiceData(ByVal operType As TOperType, ByVal docNumber As String, ByVal groupData As Boolean, _
                                   ByVal partnerID As Long) As DataSet
        Dim sqlCmd As String
        Dim reader As IDataReader
        Dim docNumberList As New List(Of Integer)
        Dim docDatesList As New List(Of Date)
        Dim docPartnerList As New List(Of Integer)
        Dim serverPartnerID As Object
        Dim serverOperatorID As Integer
        ' Stays Nothing unless exactly one account is found. In that case GetDocumentData picks
        ' the registration row for the active user instead of the operator.
        Dim functionOperatorID As Integer? = Nothing

        sqlCmd = "SELECT Note2 FROM Partners WHERE ID = ?"
        serverPartnerID = dbConnection.ExecuteScalar(sqlCmd, New Object() {partnerID})
        ' The document type is OSS when the partner's Note2 starts with "OSS=". This choice
        ' selects both the documents query and the operations query below. Only sales are OSS
        ' documents; a missing partner or a NULL Note2 reads as empty text.
        docType = IIf(operType = TOperType.otSale AndAlso Regex.Match(Convert.ToString(serverPartnerID), "^OSS\=(.*)").Success, TDocumentType.dtOSS, TDocumentType.dtStandart)

        ' Default parameters fill the two OperType placeholders with operType itself. The three
        ' status values fill the DocumentType IN list of the standard query. Sale with
        ' delivery-production-from-stock, and delivery with delivery-consig-acct, are each widened
        ' to their pair so that one invoice number can cover both types.
        Dim opTypeParams As Object() = {CInt(operType), CInt(operType), docNumber, CInt(TOperStatus.osGroupPart), CInt(TOperStatus.osSaved), CInt(TOperStatus.osDeleted)}
        If operType = TOperType.otSale Or operType = TOperType.otDeliveryProductionFromStock Then
            opTypeParams = {CInt(TOperType.otSale), CInt(TOperType.otDeliveryProductionFromStock), docNumber, CInt(TOperStatus.osGroupPart), CInt(TOperStatus.osSaved), CInt(TOperStatus.osDeleted)}
        ElseIf operType = TOperType.otDelivery OrElse operType = TOperType.otDeliveryConsigAcct Then
            opTypeParams = {CInt(TOperType.otDelivery), CInt(TOperType.otDeliveryConsigAcct), docNumber, CInt(TOperStatus.osGroupPart), CInt(TOperStatus.osSaved), CInt(TOperStatus.osDeleted)}
        End If

        ' docType can be OSS only for sales, so this branch always builds the OSS query. It swaps
        ' in three parameters: sale type, invoice number and the OSS document type.
        If docType = TDocumentType.dtOSS Then
            If operType = TOperType.otSale Then
                opTypeParams = {CInt(TOperType.otSale), docNumber, CInt(TDocumentType.dtOSS)}
                sqlCmd = "SELECT Acct FROM documents WHERE OperType = ? AND InvoiceNumber = ? AND DocumentType = ?"
            End If
        Else
            sqlCmd = "SELECT Acct FROM documents WHERE OperType IN (?, ?) AND InvoiceNumber = ? AND DocumentType IN (?, ?, ?)"
        End If

        Try
            ' Collects every Acct that matches. The query sets no order, so the order of the
            ' accounts, and of the dates built from them, follows whatever the database returns.
            reader = dbConnection.ExecuteReader(sqlCmd, opTypeParams)
            While reader.Read()
                docNumberList.Add(reader("Acct"))
            End While
            reader.Close()

            ' Each account gets one date and one partner, in the same position as in
            ' docNumberList. An account that has no operations row adds nothing, and the lists are
            ' then no longer aligned by index.
            For Each acct As Integer In docNumberList
                opTypeParams = {CInt(operType), CInt(operType), acct}
                If operType = TOperType.otSale Or operType = TOperType.otDeliveryProductionFromStock Then
                    opTypeParams = {CInt(TOperType.otSale), CInt(TOperType.otDeliveryProductionFromStock), acct}
                ElseIf operType = TOperType.otDelivery OrElse operType = TOperType.otDeliveryConsigAcct Then
                    opTypeParams = {CInt(TOperType.otDelivery), CInt(TOperType.otDeliveryConsigAcct), acct}
                End If

                If docType = TDocumentType.dtOSS Then
                    opTypeParams = {CInt(TOperType.otSale), acct}
                    sqlCmd = "SELECT [Date], PartnerID, OperatorID FROM operations WHERE OperType = ? AND Acct = ? GROUP BY [Date], PartnerID, OperatorID"
                Else
                    sqlCmd = "SELECT [Date], PartnerID, OperatorID FROM operations WHERE OperType IN (?, ?) AND Acct = ? GROUP BY [Date], PartnerID, OperatorID"
                End If
                reader = dbConnection.ExecuteReader(sqlCmd, opTypeParams)
                ' Only the first grouped row is read. If an account's operations carry several
                ' dates, partners or operators, the other groups are ignored.
                If reader.Read() Then
                    docDatesList.Add(reader("Date"))
                    docPartnerList.Add(reader("PartnerID"))
                    serverOperatorID = reader("OperatorID")
                End If
                reader.Close()
            Next
            ' With a single account its operator's registration supplies the company header. With
            ' several accounts, or none, the active user's registration is used.
            If docNumberList.Count = 1 Then
                functionOperatorID = serverOperatorID
            End If
        Catch ex As Exception
        End Try
        ' Runs even after a failure inside the Try, with whatever the lists hold by then.
        ' GetDocumentData turns empty arrays into account 0 and today's date.
        Return GetDocumentData(operType, docNumberList.ToArray, docDatesList.ToArray, docPartnerList.ToArray, True, groupData, docNumber, functionOperatorID)
    End Function

    ''' <summary>
    ''' Does what GetInvoiceData does for invoices received from a partner, except that documents
    ''' are found only when their operations belong to partnerID. OSS is never checked here, so
    ''' docType keeps the value from the last GetInvoiceData call.
    ''' </summary>
    Public Function GetReceivedInvoiceData(ByVal operType As TOperType, ByVal docNumber As String, ByVal partnerID As Integer, ByVal groupData As Boolean) As DataSet
        Dim sqlCmd As String
        Dim reader As IDataReader
        Dim docNumberList As New List(Of Integer)
        Dim docDatesList As New List(Of Date)
        Dim docPartnerList As New List(Of Integer)
        Dim serverOperatorID As Integer
        Dim functionOperatorID As Integer? = Nothing

        ' Received invoice numbers are matched only together with the given partner, so the same
        ' number from another partner is not picked up. Each document counts once, however many
        ' operation lines it has.
        sqlCmd = "SELECT DISTINCT o.Acct FROM " & _
            "(SELECT OperType, Acct, InvoiceNumber FROM documents WHERE OperType = " & CInt(operType) & _
            " AND InvoiceNumber = ?) d, " & _
            "operations o WHERE d.OperType = " & CInt(operType) & _
            " AND d.Acct = o.Acct AND o.PartnerID = " & partnerID

        Try
            reader = dbConnection.ExecuteReader(sqlCmd, New Object() {docNumber})
            While reader.Read()
                docNumberList.Add(reader("Acct"))
            End While
            reader.Close()

            ' The per-account query does not filter by partner again, so the partner read back is
            ' the first one grouped for that account.
            For Each acct As Integer In docNumberList
                ' Types outside the two pairs put operType into both IN placeholders, which works
                ' out to a plain equality test.
                Dim opTypeParams As Object() = {CInt(operType), CInt(operType), acct}
                If operType = TOperType.otSale Or operType = TOperType.otDeliveryProductionFromStock Then
                    opTypeParams = New Object() {CInt(TOperType.otSale), CInt(TOperType.otDeliveryProductionFromStock), acct}
                ElseIf operType = TOperType.otDelivery Or operType = TOperType.otDeliveryConsigAcct Then
                    opTypeParams = New Object() {CInt(TOperType.otDelivery), CInt(TOperType.otDeliveryConsigAcct), acct}
                End If

                ' The statement stays the same on every pass, and only the parameters change per
                ' account.
                sqlCmd = "SELECT [Date], PartnerID, OperatorID FROM operations WHERE OperType IN (?, ?) AND Acct = ? GROUP BY [Date], PartnerID, OperatorID"
                reader = dbConnection.ExecuteReader(sqlCmd, opTypeParams)
                If reader.Read() Then
                    docDatesList.Add(reader("Date"))
                    docPartnerList.Add(reader("PartnerID"))
                    serverOperatorID = reader("OperatorID")
                End If
                reader.Close()
            Next
            ' The operator is passed on only for a single account, as in GetInvoiceData.
            If docNumberList.Count = 1 Then
                functionOperatorID = serverOperatorID
            End If
        Catch ex As Exception
        End Try
        Return GetDocumentData(operType, docNumberList.ToArray, docDatesList.ToArray, docPartnerList.ToArray, True, groupData, docNumber, functionOperatorID)
    End Function

    ''' <summary>
    ''' Builds a non-invoice document for one account. The USA, Custom and Canada country settings
    ''' go to the separate US layout and skip everything below.
    ''' </summary>
    Public Function GetReceiptData(ByVal operType As TOperType, ByVal docNumber As Integer) As DataSet
        Select Case config.Country
            Case TCountry.ctUSA, TCountry.ctCustom, TCountry.ctCanada
                Return GetUSADocumentData(operType, docNumber)
        End Select

        ' Three scalar queries on the same operation rows give the date, partner and operator.
        ' Each takes the first value its query returns.
        Dim date_ As Date = CDate(dbConnection.ExecuteScalar("SELECT [Date] FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))
        Dim partnerID As Integer = CInt(dbConnection.ExecuteScalar("SELECT PartnerID FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))
        ' operatorID always holds a value here, so GetDocumentData picks the registration row from
        ' this operation's operator.
        Dim operatorID As Integer? = CInt(dbConnection.ExecuteScalar("SELECT OperatorID FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))

        ' isInvoice is False, so totals come from GetDocumentTotal and the header query LEFT JOINs
        ' a single account. The empty invoice number is never bound.
        Return GetDocumentData(operType, New Integer() {docNumber}, New Date() {date_}, New Integer() {partnerID}, False, False, String.Empty, operatorID)
    End Function

    ''' <summary>
    ''' Stores the paid amount and payment document number before the country check, so both values
    ''' stay on the instance whichever path runs. Leaving paymentDocNo out resets it to -1.
    ''' </summary>
    Public Function GetPaymentData(ByVal operType As TOperType, ByVal docNumber As Integer, ByVal paidAmount As Double, Optional ByVal paymentDocNo As Long = -1) As DataSet
        Me.paidAmount = paidAmount
        Me.paymentDocNo = paymentDocNo
        Select Case config.Country
            Case TCountry.ctUSA, TCountry.ctCustom, TCountry.ctCanada
                Return GetUSADocumentData(operType, docNumber)
        End Select

        ' Same lookups as GetReceiptData. The stored paidAmount reaches the output later, through
        ' GetPaymentStatement, when the Payment table is filled.
        Dim date_ As Date = CDate(dbConnection.ExecuteScalar("SELECT [Date] FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))
        Dim partnerID As Integer = CInt(dbConnection.ExecuteScalar("SELECT PartnerID FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))
        Dim operatorID As Integer? = CInt(dbConnection.ExecuteScalar("SELECT OperatorID FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(operType), docNumber}))


        Return GetDocumentData(operType, New Integer() {docNumber}, New Date() {date_}, New Integer() {partnerID}, False, False, String.Empty, operatorID)
    End Function

    ''' <summary>
    ''' Builds the document for an advance payment. The partner comes from the payments table, while
    ''' the date and operator come from operations. paymentDocNo is left as it was.
    ''' </summary>
    Public Function GetAdvancePaymentData(ByVal docNumber As Integer, Optional ByVal paidAmount As Double = -1) As DataSet
        Me.paidAmount = paidAmount
        Dim partnerID As Integer = CInt(dbConnection.ExecuteScalar("SELECT PartnerID FROM payments WHERE OperType = ? AND Acct = ?", New Object() {CInt(TOperType.otAdvancePayment), docNumber}))
        Dim date_ As Date = CDate(dbConnection.ExecuteScalar("SELECT [Date] FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(TOperType.otAdvancePayment), docNumber}))
        Dim operatorID As Integer? = CInt(dbConnection.ExecuteScalar("SELECT OperatorID FROM operations WHERE OperType = ? AND Acct = ?", New Object() {CInt(TOperType.otAdvancePayment), docNumber}))

        ' The advance-payment type makes GetDocumentData take the partner and the header from
        ' payments rather than operations.
        Return GetDocumentData(TOperType.otAdvancePayment, New Integer() {docNumber}, New Date() {date_}, New Integer() {partnerID}, False, False, String.Empty, operatorID)
    End Function

    ''' <summary>
    ''' Builds a price-change print set from the company registration and the rows of the form's
    ''' first table. Current and original values come from each row's DataRowVersion, so every row
    ''' needs an Original version. Rows added since the last AcceptChanges have none, and reading
    ''' that version throws.
    ''' </summary>
    Public Function GetChangePricesData(ByRef changePricesFormDataSet As DataSet) As DataSet
        Dim dataSet As New ChangePricesDataSet
        Dim myCompanyRow As ChangePricesDataSet.MyCompanyRow
        Dim itemPricesRow As ChangePricesDataSet.ItemPricesRow
        Dim reader As IDataReader
        Dim sqlCmd As String
        Dim regID As Integer = config.GetObjectRegID(config.ActiveUserID)

        ' A positive registration ID selects that row. Otherwise the rows flagged IsDefault = -1
        ' are used, and each of them becomes a MyCompany row.
        Dim whereClause As String = If(regID > 0, "ID = " & regID.ToString, "IsDefault = -1")

        ' The user's name comes from a subquery on the active user, so every company row carries
        ' it.
        sqlCmd = "SELECT Company, MOL, Bulstat, City, Address, Phone, Fax, Email," & _
            " TaxNo AS VatID, BankCode, BankName, BankAcct AS BankAccount, Note1, Note2, " & _
            " (SELECT Name FROM users WHERE ID=" & config.ActiveUserID & ") AS UserName" & _
            " FROM registration WHERE " & whereClause
        reader = dbConnection.ExecuteReader(sqlCmd)
        While reader.Read()
            myCompanyRow = dataSet.MyCompany.NewMyCompanyRow()
            myCompanyRow.CompanyName = reader("Company").ToString()
            myCompanyRow.MOL = reader("MOL").ToString()
            myCompanyRow.Bulstat = reader("Bulstat").ToString()
            myCompanyRow.City = reader("City").ToString()
            myCompanyRow.Address = reader("Address").ToString()
            myCompanyRow.Phone = reader("Phone").ToString()
            myCompanyRow.Fax = reader("Fax").ToString()
            myCompanyRow.Email = reader("Email").ToString()
            myCompanyRow.VatID = reader("VatID").ToString()
            myCompanyRow.BankCode = reader("BankCode").ToString()
            myCompanyRow.BankName = reader("BankName").ToString()
            myCompanyRow.BankAccount = reader("BankAccount").ToString()
            myCompanyRow.Note1 = reader("Note1").ToString()
            myCompanyRow.Note2 = reader("Note2").ToString()
            myCompanyRow.UserName = reader("UserName").ToString()
            dataSet.MyCompany.Rows.Add(myCompanyRow)
        End While
        reader.Close()

        ' One ItemPrices row per form row, in form order. Code, Name, TaxGroup, ID and PriceOut1
        ' to PriceOut10 must exist as columns.
        For Each row As DataRow In changePricesFormDataSet.Tables(0).Rows
            itemPricesRow = dataSet.ItemPrices.NewItemPricesRow

            itemPricesRow.Code = row("Code")
            itemPricesRow.Name = row("Name")
            ' One VAT lookup per item, by the row's TaxGroup.
            itemPricesRow.VATPercent = CDbl(dbConnection.ExecuteScalar("SELECT VATValue FROM VATGroups WHERE ID = ?", New Object() {row("TaxGroup")}))

            itemPricesRow.PriceOut1 = row("PriceOut1")
            itemPricesRow.PriceOut2 = row("PriceOut2")
            itemPricesRow.PriceOut3 = row("PriceOut3")
            itemPricesRow.PriceOut4 = row("PriceOut4")
            itemPricesRow.PriceOut5 = row("PriceOut5")
            itemPricesRow.PriceOut6 = row("PriceOut6")
            itemPricesRow.PriceOut7 = row("PriceOut7")
            itemPricesRow.PriceOut8 = row("PriceOut8")
            itemPricesRow.PriceOut9 = row("PriceOut9")
            itemPricesRow.PriceOut10 = row("PriceOut10")

            ' The Original version holds the price as it was before the form's edits, and the
            ' current version is the edited price.
            itemPricesRow.OldPriceOut1 = row("PriceOut1", DataRowVersion.Original)
            itemPricesRow.OldPriceOut2 = row("PriceOut2", DataRowVersion.Original)
            itemPricesRow.OldPriceOut3 = row("PriceOut3", DataRowVersion.Original)
            itemPricesRow.OldPriceOut4 = row("PriceOut4", DataRowVersion.Original)
            itemPricesRow.OldPriceOut5 = row("PriceOut5", DataRowVersion.Original)
            itemPricesRow.OldPriceOut6 = row("PriceOut6", DataRowVersion.Original)
            itemPricesRow.OldPriceOut7 = row("PriceOut7", DataRowVersion.Original)
            itemPricesRow.OldPriceOut8 = row("PriceOut8", DataRowVersion.Original)
            itemPricesRow.OldPriceOut9 = row("PriceOut9", DataRowVersion.Original)
            itemPricesRow.OldPriceOut10 = row("PriceOut10", DataRowVersion.Original)

            ' The selected price is always the PriceOut2 column, whichever prices were changed.
            itemPricesRow.SelectedPrice = row("PriceOut2")
            itemPricesRow.OldSelectedPrice = row("PriceOut2", DataRowVersion.Original)

            ' Stock is summed over all store rows for the item. A failed sum gives 0.
            itemPricesRow.Qtty = CDec(GetItemQuantityForAllLocations(CInt(row("ID"))))

            dataSet.ItemPrices.Rows.Add(itemPricesRow)
        Next

        Return dataSet
    End Function

    ''' <summary>
    ''' Builds a revaluation preview in which the new price is computed in SQL. The PriceOutN
    ''' columns hold current goods prices. OldPriceOutN holds the revalued value for the target
    ''' column and a copy of the current price for the others. Any failure returns an empty plain
    ''' DataSet, not a ChangePricesDataSet.
    ''' </summary>
    Public Function GetRevaluationPrintDataSet(ByVal targetPrice As String, ByVal sourcePrice As String, _
        ByVal revaluation As TRevaluation, ByVal revaluationValue As Double, _
       ByVal selectedGroupInfo As TGroupResult, ByVal inclSubGroups As Boolean, ByVal goodID As Integer) As DataSet

        Dim sql As String
        Dim whereClause As String
        Dim groupClause As String
        Dim groupParams As Object() = New Object() {}
        Dim searchGroupID As Integer
        Dim dataSet As New ChangePricesDataSet
        Dim itemPricesRow As ChangePricesDataSet.ItemPricesRow
        Dim regID As Integer = config.GetObjectRegID(config.ActiveUserID)

        Dim regIdParam As String = If(regID > 0, "ID = " & regID.ToString, "IsDefault = -1")

        Dim result As DataSet
        Try
            ' Aliases such as CompanyName and BankAccount line up with MyCompany's column names,
            ' because ImportRow below copies values by column name.
            sql = String.Format("SELECT Company AS CompanyName, MOL, Bulstat, City, Address, Phone, Fax, Email," & _
                " TaxNo AS VatID, BankCode, BankName, BankAcct AS BankAccount, Note1, Note2," & _
                " (SELECT Name FROM users WHERE ID={0}) AS UserName FROM registration WHERE {1}", _
                config.ActiveUserID, regIdParam)

            Dim selectMyCompany As DataSet = dbConnection.ExecuteDataset(sql)
            For Each row As DataRow In selectMyCompany.Tables(0).Rows
                dataSet.MyCompany.ImportRow(row)
            Next

            groupClause = String.Empty
            whereClause = String.Empty
            ' Both the selected group ID and g.GroupID are compared as absolute values, so a
            ' negative stored ID matches its positive form.
            searchGroupID = Math.Abs(selectedGroupInfo.ID)

            If searchGroupID > 0 Then
                ' With subgroups, every group whose Code starts with the selected code is
                ' included. Code "01" matches "01", "0105" and "0199". Without subgroups only the
                ' exact group matches. An ID of 0 applies no group filter.
                If inclSubGroups Then
                    groupClause = " AND ABS(g.GroupID) IN (SELECT ID FROM goodsgroups WHERE Code LIKE ?)"
                    groupParams = New Object() {selectedGroupInfo.Code & "%"}
                Else
                    groupClause = " AND ABS(g.GroupID) = " & searchGroupID.ToString
                End If
            End If

            ' A positive goodID narrows the list to one item. Zero or a negative value lists every
            ' item that passes the group filter.
            If goodID > 0 Then
                whereClause = " AND g.ID = " & goodID.ToString
            End If

            sql = String.Format("SELECT g.Code, g.Name, g.Measure1 AS Measure, " & _
            "g.PriceOut1 AS PriceOut1, g.PriceOut2 AS PriceOut2, g.PriceOut3 AS PriceOut3, g.PriceOut4 AS PriceOut4, g.PriceOut5 AS PriceOut5, g.PriceOut6 AS PriceOut6, " & _
            "g.PriceOut7 AS PriceOut7, g.PriceOut8 AS PriceOut8, g.PriceOut9 AS PriceOut9, g.PriceOut10 AS PriceOut10, ")

            Dim priceOutStatement As New StringBuilder

            ' Only the column whose name ends in the loop index gets the revalued expression. For
            ' targetPrice "PriceOut3" that is OldPriceOut3, and the other nine copy the current
            ' price. "PriceOut10" ends with "10" but not with "1", so index 1 does not match it.
            For index As Integer = 1 To 10
                If targetPrice.EndsWith(index.ToString) Then
                    priceOutStatement.Append(GetPriceRevaluationColumn(targetPrice, sourcePrice, revaluation, revaluationValue) & " AS OldPriceOut" & index.ToString)
                Else
                    priceOutStatement.Append("g.PriceOut" & index.ToString & " AS OldPriceOut" & index.ToString)
                End If
                priceOutStatement.Append(",")
            Next

            ' OldSelectedPrice always carries the revalued target price and SelectedPrice the
            ' current one, so a report can show both side by side.
            priceOutStatement.Append(GetPriceRevaluationColumn(targetPrice, sourcePrice, revaluation, revaluationValue) & " AS OldSelectedPrice,")
            ' Quantity is summed from store. The store join sits in the WHERE clause, so goods
            ' with no store row are left out of the list.
            sql &= priceOutStatement.ToString() & " SUM(s.Qtty) AS Qtty,"
            sql &= targetPrice & " AS SelectedPrice, v.VATValue AS VATPercent"
            ' targetPrice goes first in GROUP BY because SelectedPrice selects it without
            ' aggregation. The other grouped columns are the goods and VAT fields kept per item.
            sql &= String.Format(" FROM goods g, store s, vatgroups v " &
                "WHERE s.GoodID = g.ID{0}{1} AND g.TaxGroup = v.ID " &
                "GROUP BY {2}, g.Code, g.Name, g.Measure1, g.PriceIn, g.PriceOut1, g.PriceOut2, g.PriceOut3, g.PriceOut4, g.PriceOut5, g.PriceOut6, g.PriceOut7, g.PriceOut8, g.PriceOut9, g.PriceOut10, v.VATValue", groupClause, whereClause, targetPrice)

            ' groupParams holds the LIKE pattern only in the subgroup case, and is empty
            ' otherwise, to match the placeholders in the SQL.
            Dim reader As DataSet = dbConnection.ExecuteDataset(sql, groupParams)
            For Each row As DataRow In reader.Tables(0).Rows
                itemPricesRow = dataSet.ItemPrices.NewItemPricesRow
                itemPricesRow.Code = row("Code")
                itemPricesRow.Name = row("Name")
                itemPricesRow.Measure = row("Measure")
                itemPricesRow.VATPercent = row("VATPercent")
                itemPricesRow.PriceOut1 = row("PriceOut1")
                itemPricesRow.PriceOut2 = row("PriceOut2")
                itemPricesRow.PriceOut3 = row("PriceOut3")
                itemPricesRow.PriceOut4 = row("PriceOut4")
                itemPricesRow.PriceOut5 = row("PriceOut5")
                itemPricesRow.PriceOut6 = row("PriceOut6")
                itemPricesRow.PriceOut7 = row("PriceOut7")
                itemPricesRow.PriceOut8 = row("PriceOut8")
                itemPricesRow.PriceOut9 = row("PriceOut9")
                itemPricesRow.PriceOut10 = row("PriceOut10")
                itemPricesRow.OldPriceOut1 = row("OldPriceOut1")
                itemPricesRow.OldPriceOut2 = row("OldPriceOut2")
                itemPricesRow.OldPriceOut3 = row("OldPriceOut3")
                itemPricesRow.OldPriceOut4 = row("OldPriceOut4")
                itemPricesRow.OldPriceOut5 = row("OldPriceOut5")
                itemPricesRow.OldPriceOut6 = row("OldPriceOut6")
                itemPricesRow.OldPriceOut7 = row("OldPriceOut7")
                itemPricesRow.OldPriceOut8 = row("OldPriceOut8")
                itemPricesRow.OldPriceOut9 = row("OldPriceOut9")
                itemPricesRow.OldPriceOut10 = row("OldPriceOut10")
                itemPricesRow.SelectedPrice = row("SelectedPrice")
                itemPricesRow.OldSelectedPrice = row("OldSelectedPrice")
                itemPricesRow.Qtty = row("Qtty")
                dataSet.ItemPrices.Rows.Add(itemPricesRow)
            Next
            result = dataSet
        Catch ex As Exception
            ' Callers get an empty DataSet rather than an exception, so a failed query reaches the
            ' report as no data.
            result = New DataSet
        End Try
        Return result
    End Function
#End Region

#Region " Support Functions "
    ''' <summary>
    ''' Returns an SQL expression that turns the current g.&lt;targetPrice&gt; into the revalued
    ''' price, rounded to the configured price decimal places. An unknown revaluation kind returns
    ''' an empty string.
    ''' </summary>
    Private Function GetPriceRevaluationColumn(ByVal targetPrice As String, ByVal sourcePrice As String, _
        ByVal revaluation As TRevaluation, ByVal revaluationValue As Double) As String
        Dim function_ As String = String.Empty

        Select Case revaluation
            Case TRevaluation.SubtractAtFixedAmount
                ' Fixed amounts are added to or subtracted from the price. Price 10 minus 1.5
                ' gives ROUND(g.PriceOut2 - 1.5, n), which is 8.5.
                function_ = String.Format("ROUND(g.{0} - {1}, {2})", targetPrice, revaluationValue, config.DecimalPlacesPrice)
            Case TRevaluation.AddAtFixedAmount
                function_ = String.Format("ROUND(g.{0} + {1}, {2})", targetPrice, revaluationValue, config.DecimalPlacesPrice)
            Case TRevaluation.MulInReverse
                ' Dividing by zero is avoided by returning the literal 0.0 as the new price.
                If revaluationValue = 0 Then
                    function_ = "0.0"
                Else
                    function_ = String.Format("ROUND(g.{0} / {1}, {2})", targetPrice, revaluationValue, config.DecimalPlacesPrice)
                End If
            Case TRevaluation.Mul
                function_ = String.Format("ROUND(g.{0} * {1}, {2})", targetPrice, revaluationValue, config.DecimalPlacesPrice)
            Case TRevaluation.IncIn
                ' Divides by 1 plus the percentage to remove a markup. With 20, a price of 120
                ' becomes 120 / 1.2 = 100.
                function_ = String.Format("ROUND(g.{0} / {1}, {2})", targetPrice, 1 + revaluationValue / 100, config.DecimalPlacesPrice)
            Case TRevaluation.DecIn
                ' Divides by 1 minus the percentage. With 20, a price of 80 becomes 80 / 0.8 =
                ' 100.
                function_ = String.Format("ROUND(g.{0} / {1}, {2})", targetPrice, 1 - revaluationValue / 100, config.DecimalPlacesPrice)
            Case TRevaluation.MulPerc
                ' Multiplies by 1 plus the percentage. With 20, a price of 100 becomes 100 * 1.2 =
                ' 120.
                function_ = String.Format("ROUND(g.{0} * {1}, {2})", targetPrice, 1 + revaluationValue / 100, config.DecimalPlacesPrice)
            Case Else
                function_ = String.Empty
        End Select

        Return function_
    End Function

    ''' <summary>
    ''' Fills the document DataSet in a fixed order: MyCompany, Partner, OperationHeader, Payment,
    ''' VatGroups, Configuration, OperationDetails, then the logo column. Totals, VAT and details
    ''' cover every account in docNumbers. The partner, the documents subquery, the non-invoice
    ''' header and the payment rows use only the first account. isInvoice switches between invoice
    ''' and single-document totals and header joins.
    ''' </summary>
    Private Function GetDocumentData(ByVal operType As TOperType, ByVal docNumbers As Integer(), ByVal dates As Date(),
                                     ByVal partnerID As Integer(), ByVal isInvoice As Boolean, ByVal groupInvoiceData As Boolean,
                                     ByVal invoiceNumber As String, ByVal operatorID As Integer?) As DataSet
        Dim sql As String
        Dim itemsList As String
        Dim documentData As New DataSet
        Dim hasDiscount As Boolean


        ' Extend arrays, if no items are passed
        If docNumbers.Length = 0 Then
            ' An empty account list becomes a single account 0, so the first-element lookups and
            ' the IN lists below still get one parameter each.
            ReDim docNumbers(0)
        End If

        If dates.Length = 0 Then
            ' Without dates the document is dated today, so the ReceiptsInfo text can still be
            ' built.
            dates = New Date() {Date.Now.Date}
        End If

        If partnerID.Length = 0 Then
            ReDim partnerID(0)
        End If

        ' These Object arrays are sized now but filled only after the partner query. The
        ' placeholder list built next depends only on their length.
        Dim docNumbersArray(docNumbers.GetLength(0) - 1) As Object
        Dim partnerIDArray(partnerID.GetLength(0) - 1) As Object

        ' One "?" per account. Three accounts give "?, ?, ?", reused by the VatGroups query.
        itemsList = GetParamsStatement(docNumbersArray)
        ' The operation name is embedded as a quoted SQL literal after passing through
        ' ParseInputParameter. The N prefix is added only for OleDb connections.
        Dim operTypeName As String = "'" & dbConnection.ParseInputParameter(CommonModule.GetOperationName(operType), False) & "'"
        If config.DatabaseType = TDBAccessType.OleDb Then
            operTypeName = "N" & operTypeName
        End If

        documentData.Tables.Clear()

        Dim regID As Integer
        ' The registration row follows the document's operator when one is known, otherwise the
        ' active user.
        If operatorID.HasValue Then
            regID = config.GetObjectRegID(operatorID.Value)
        Else
            regID = config.GetObjectRegID(config.ActiveUserID)
        End If
        Dim whereClause As String = If(regID > 0, "ID = " & regID.ToString, "IsDefault = -1")

        sql = "SELECT Code, Company, City, MOL, Address, Phone, Fax, Email," & _
            " Bulstat, TaxNo AS VatID, BankCode, BankName," & _
            " BankAcct AS BankAccount, BankVATAcct, Note1, Note2 FROM registration WHERE " & whereClause
        dbConnection.FillDataset(sql, documentData, New String() {"MyCompany"})

        ' An advance payment takes its partner from the payments row with Mode = 1. Every other
        ' type joins operations. The GROUP BY over all selected columns collapses the many
        ' operation lines of one account into a single partner row.
        If operType = TOperType.otAdvancePayment Then
            sql = "SELECT p.Code, p.Company, p.Company2 AS DisplayCompany, p.City, p.City2 AS DisplayCity," & _
                " p.MOL, p.MOL2 AS DisplayMOL, p.Address, p.Address2 AS DisplayAddress, p.Phone, p.Phone2 AS DisplayPhone," & _
                " p.Fax, p.Email, p.Bulstat, p.TaxNo AS VatID, p.PaymentDays, p.BankCode, p.BankName," & _
                " p.BankAcct AS BankAccount, p.BankVatName AS BankVatName, p.BankVatAcct AS BankVATAcct," & _
                " p.Discount AS [Discount], p.CardNumber, p.Note1, p.Note2, p.PriceGroup AS PriceGroup" & _
                " FROM partners p, payments paym" & _
                " WHERE p.ID = paym.PartnerID AND paym.Mode = 1 AND paym.OperType = ? AND paym.Acct = ?" & _
                " GROUP BY p.Code, p.Company, p.Company2, p.City, p.City2, p.MOL, p.MOL2, p.Address," & _
                " p.Address2, p.Phone, p.Phone2, p.Fax, p.Email, p.Bulstat, p.TaxNo, p.PaymentDays, p.BankCode, p.BankName," & _
                " p.BankAcct, p.BankVatName, p.BankVatAcct, p.Discount, p.CardNumber, p.Note1, p.Note2, p.PriceGroup"
        Else
            sql = "SELECT p.Code, p.Company, p.Company2 AS DisplayCompany, p.City, p.City2 AS DisplayCity," & _
            " p.MOL, p.MOL2 AS DisplayMOL, p.Address, p.Address2 AS DisplayAddress, p.Phone, p.Phone2 AS DisplayPhone," & _
            " p.Fax, p.Email, p.Bulstat, p.TaxNo AS VatID, p.PaymentDays, p.BankCode, p.BankName," & _
            " p.BankAcct AS BankAccount, p.BankVatName AS BankVatName, p.BankVatAcct AS BankVATAcct," & _
            " p.Discount AS [Discount], p.CardNumber, p.Note1, p.Note2, p.PriceGroup AS PriceGroup" & _
            " FROM partners p, operations o" & _
            " WHERE p.ID = o.PartnerID AND o.OperType = ? AND o.Acct = ?" & _
            " GROUP BY p.Code, p.Company, p.Company2, p.City, p.City2, p.MOL, p.MOL2, p.Address," & _
            " p.Address2, p.Phone, p.Phone2, p.Fax, p.Email, p.Bulstat, p.TaxNo, p.PaymentDays, p.BankCode, p.BankName," & _
            " p.BankAcct, p.BankVatName, p.BankVatAcct, p.Discount, p.CardNumber, p.Note1, p.Note2, p.PriceGroup"
        End If

        ' Unhandled. If docNumbers.Length > 1 then the Vendor will be shown from the 1st document only, may be wrong!
        dbConnection.FillDataset(sql, documentData, New String() {"Partner"}, CInt(operType), docNumbers(0))
        ' hasDiscount is true when the partner's Note2 starts with "OSS=". From here on it
        ' switches the invoice header's DocumentType filter, the VAT grouping and the details
        ' query to their OSS forms.
        If documentData.Tables("Partner").Rows.Count > 0 Then
            hasDiscount = Regex.Match(documentData.Tables("Partner").Rows(0)("Note2").ToString(), "^OSS\=(.*)").Success
        End If

        Dim docDate_s As New StringBuilder

        ' The copies include the padding from above, so the Object arrays match docNumbers and
        ' partnerID element for element.
        docNumbers.CopyTo(docNumbersArray, 0)
        partnerID.CopyTo(partnerIDArray, 0)

        Dim invTotal, vFTotal As Double
        Dim invTotalStr, vFTotalStr, VATTotalStr As String

        ' Invoices take one total over the paired operation types, and vFTotal stays 0. Other
        ' documents also compute vFTotal with hasDiscount False, which gives the total before line
        ' discounts.
        If isInvoice Then
            invTotal = GetInvoiceTotal(operType, docNumbersArray)
            vFTotal = 0
        Else
            invTotal = GetDocumentTotal(operType, docNumbersArray)
            vFTotal = GetDocumentTotal(operType, docNumbersArray, False)
        End If

        ' Amounts are written out in words from their absolute value, so a negative total on a
        ' credit note reads as positive. The numeric Total column keeps the sign.
        invTotalStr = "'" & dbConnection.ParseInputParameter(NumberToText.Convert(Math.Abs(invTotal), config.Language, config.Country), False) & "'"
        vFTotalStr = "'" & dbConnection.ParseInputParameter(NumberToText.Convert(Math.Abs(vFTotal), config.Language, config.Country), False) & "'"
        If config.DatabaseType = TDBAccessType.OleDb Then
            invTotalStr = "N" & invTotalStr
            vFTotalStr = "N" & vFTotalStr
        End If

        VATTotalStr = String.Empty
        ' Advance payments skip the VAT words. Their header uses its own select list, which does
        ' not read this value.
        If operType <> TOperType.otAdvancePayment Then
            VATTotalStr = "'" & dbConnection.ParseInputParameter(NumberToText.Convert(Math.Abs(VATSum(operType, docNumbersArray)), config.Language, config.Country), False) & "'"
            If config.DatabaseType = TDBAccessType.OleDb Then
                VATTotalStr = "N" & VATTotalStr
            End If
        End If

        ' The English words always use the English language with the UK country setting, whatever
        ' the configured language.
        Dim invTotalEng As String = NumberToText.Convert(Math.Abs(invTotal), TLanguage.laEnglish, TCountry.ctUK)
        ' Pairs each account with its date at the same index. Accounts 15 and 16 give "15 /
        ' dd.MM.yyyy, 16 / dd.MM.yyyy" with the two dates filled in.
        For index As Integer = 0 To docNumbers.GetLength(0) - 1
            If index = docNumbers.GetLength(0) - 1 Then
                docDate_s.Append(CStr(docNumbers(index)) & " / " & dates(index).ToString("dd.MM.yyyy"))
            Else
                docDate_s.Append(CStr(docNumbers(index)) & " / " & dates(index).ToString("dd.MM.yyyy") & ", ")
            End If
        Next

        ' The defaults read Place, Provider and SrcDocID from the documents subquery and the
        ' operations. Transfers out replace Place with the source object's name as a literal.
        ' Complex production replaces Provider with the active user's name. A failure in either
        ' lookup sets both to a single-space literal.
        Dim placeField As String = "d.Place"
        Dim provider As String = "d.Provider"
        Dim maxSrcDocID As String = "MIN(o.SrcDocID)"
        Try
            Select Case operType
                Case TOperType.otTransferSendOut
                    placeField = GetObjectFromStatement(docNumbers(0))
                    If config.DatabaseType = TDBAccessType.OleDb Then
                        placeField = "N" & placeField
                    End If

                Case TOperType.otComplexProduction, TOperType.otComplexProductionConsigAcct
                    Dim userName As String = CStr(dbConnection.ExecuteScalar("SELECT Name FROM users WHERE ID = ?", config.ActiveUserID)).Trim
                    provider = "'" & dbConnection.ParseInputParameter(userName, False) & "'"
            End Select

            ' For the Russia country setting, a payment document number passed to GetPaymentData
            ' becomes the literal SrcDocID.
            If config.Country = TCountry.ctRussia AndAlso paymentDocNo > -1 Then
                maxSrcDocID = paymentDocNo.ToString
            End If
        Catch retEx As Exception
            placeField = "' '"
            provider = "' '"
        End Try

        ' Placeholder 1 is a whole "expression AS [Note]," fragment, which is why it has no alias
        ' of its own here. Placeholders 6, 9 and 10 are wrapped in plain quotes, while 4, 5 and 11
        ' arrive already quoted, with the N prefix where needed.
        sql = String.Format("SELECT {0} AS OperationName, o.OperType, o.Acct AS ReceiptNo," & _
            " CONVERT(char, o.Date, 104) AS ReceiptDate, {1}" & ControlChars.NewLine &
            "         obj.Code AS ObjectCode, obj.Name2 AS ObjectName," & _
            " u.Code AS OperatorCode, u.Name2 AS OperatorName, {2} AS SrcDocID," & _
            " {3} AS Total, {4} AS ToWords, {5} AS ToWordsNoDiscount, '{6}' AS ToWordsEnglish," & ControlChars.NewLine &
            "         d.InvoiceNumber AS InvoiceNo, CONVERT(char, d.InvoiceDate, 104) AS InvoiceDate, CONVERT(char, d.TaxDate, 104) AS TaxDate," & ControlChars.NewLine &
            "         d.ExternalInvoiceNumber AS ToInvoiceDocNo, CONVERT(char, d.ExternalInvoiceDate, 104) AS ToInvoiceDate, d.Recipient, d.EGN, {7} AS IssuedBy," & ControlChars.NewLine &
            "         d.Reason, d.Description AS [Description], {8} AS Place, '{9}' AS ReceiptsInfo, '{10}' AS OperDescription, {11} AS VATToWords", New Object() _
            {operTypeName, GetNoteExpression(isInvoice, operType, docNumbersArray), maxSrcDocID, invTotal,
             invTotalStr, vFTotalStr, invTotalEng, provider, placeField, docDate_s.ToString, GetOperDescription(operType), VATTotalStr})

        ' Lists every non-aggregated header column, so each account and invoice combination yields
        ' one header row.
        Dim groupStatement As String = " GROUP BY o.OperType, o.Acct, o.Date, obj.Code, obj.Name2, u.Code, u.Name2, d.InvoiceNumber," & _
            " d.InvoiceDate, d.TaxDate, d.ExternalInvoiceNumber, d.ExternalInvoiceDate, d.Recipient, d.EGN, d.Provider, d.Reason, d.Description, d.Place"

        Dim documentsStatement As String
        ' Reads document header fields only for the first account, grouped so that identical
        ' header values give one row. MAX(Acct) and MIN(OperType) become DocNo and DocOperType,
        ' which the header joins on. The OSS form also carries DocumentType so the invoice header
        ' can filter on it.
        If docType = TDocumentType.dtOSS Then
            documentsStatement = "(SELECT MAX(Acct) AS DocNo, MIN(OperType) AS DocOperType, InvoiceNumber, InvoiceDate," &
                " DocumentType, " &
                " TaxDate, ExternalInvoiceNumber, ExternalInvoiceDate, Recipient, EGN, Provider, Reason, [Description], Place " &
                " FROM documents WHERE " & GetOperTypeStatement("documents", operType, True) & " AND documents.Acct = " & docNumbers(0) &
                " GROUP BY InvoiceNumber, InvoiceDate, DocumentType, TaxDate, ExternalInvoiceNumber, ExternalInvoiceDate, Recipient, EGN, Provider, Reason," &
                " [Description], Place) d"
        Else
            documentsStatement = "(SELECT MAX(Acct) AS DocNo, MIN(OperType) AS DocOperType, InvoiceNumber, InvoiceDate," &
                " TaxDate, ExternalInvoiceNumber, ExternalInvoiceDate, Recipient, EGN, Provider, Reason, [Description], Place" &
                " FROM documents WHERE " & GetOperTypeStatement("documents", operType, True) & " AND documents.Acct = " & docNumbers(0) &
                " GROUP BY InvoiceNumber, InvoiceDate, TaxDate, ExternalInvoiceNumber, ExternalInvoiceDate, Recipient, EGN, Provider, Reason," &
                " [Description], Place) d"
        End If

        ' Invoice headers use inner joins, so a header row appears only where the user, object and
        ' documents rows all exist. Every account is listed in the IN clause, and the invoice
        ' number is tested as well.
        If isInvoice Then
            sql = String.Format("{0} FROM operations o, users u, objects obj, {1}" & ControlChars.NewLine &
                    "                    WHERE o.OperatorID = u.ID AND o.ObjectID = obj.ID AND d.DocOperType = o.OperType AND d.DocNo = o.Acct" & ControlChars.NewLine &
                    "                    {2}" & ControlChars.NewLine &
                    "                    AND {3} AND o.Acct IN ({4})" & ControlChars.NewLine &
                    "                    AND InvoiceNumber = ?" & ControlChars.NewLine &
                    "                    {5}",
                    sql, documentsStatement, CStr(IIf(hasDiscount, String.Format(" AND d.DocumentType = {0}", CInt(TDocumentType.dtOSS)), String.Empty)), GetOperTypeStatement("o", operType, True), GetParamsStatement(docNumbersArray), groupStatement)
            ' The parameters follow the order of the placeholders: accounts first, then the
            ' invoice number. Two accounts give {acct1, acct2, invoiceNumber}.
            Dim headerParams(docNumbersArray.Length) As Object
            docNumbersArray.CopyTo(headerParams, 0)
            headerParams(docNumbersArray.Length) = invoiceNumber
            dbConnection.FillDataset(sql, documentData, New String() {"OperationHeader"}, headerParams)
        Else
            ' Other documents LEFT JOIN the user, the object and the documents subquery, so a
            ' header row appears even without those rows, for the first account only.
            If operType <> TOperType.otAdvancePayment Then
                sql = String.Format("{0} FROM ((operations o LEFT JOIN users u ON o.OperatorID = u.ID) LEFT JOIN objects obj ON o.ObjectID = obj.ID) LEFT JOIN {1}" &
            " ON (d.DocOperType = o.OperType AND d.DocNo = o.Acct)" &
            " WHERE " & GetOperTypeStatement("o", operType, True) & " AND o.Acct = ? {2}", sql, documentsStatement, groupStatement)
            Else
                ' The advance-payment header comes from payments. Constant zeros and spaces stand
                ' in for the columns it lacks, so the table has the same column names as the other
                ' headers.
                sql = String.Format("SELECT paym.OperType, paym.Acct AS ReceiptNo, CONVERT(char, paym.Date, 104) AS ReceiptDate," &
                                    " obj.Name AS ObjectName, u.Code AS OperatorCode, u.Name AS OperatorName, 0 AS SrcDocID," &
                                    " 0 AS Total, ' ' AS ToWords, ' ' AS ToWordsNoDiscount, ' ' AS ToWordsEnglish," &
                                    " ' ' AS InvoiceNo, ' ' AS InvoiceDate, ' ' AS TaxDate," &
                                    " ' ' AS ToInvoiceDocNo, ' ' AS ToInvoiceDate, ' ' AS Recipient, ' ' AS EGN , ' ' AS IssuedBy," &
                                    " ' ' AS Reason, ' ' AS [Description], ' ' AS Place, ' ' AS ReceiptsInfo, ' ' AS OperDescription, ' ' AS VATToWords" &
                                    " FROM ((payments paym LEFT JOIN users u ON paym.UserID = u.ID) LEFT JOIN objects obj ON paym.ObjectID = obj.ID)" &
                                    " LEFT JOIN {0} ON (d.DocOperType = paym.OperType AND d.DocNo = paym.Acct)" &
                                    " WHERE " & GetOperTypeStatement("paym", operType, True) & " AND paym.Acct = ?" &
                                    " GROUP BY paym.OperType, paym.Acct, paym.Date, obj.Name, u.Code, u.Name", _
                                    documentsStatement)
            End If

            dbConnection.FillDataset(sql, documentData, New String() {"OperationHeader"}, docNumbers(0))
        End If

        ' One Payment row per due date. GetPaymentStatement adds PaidAmount, Balance,
        ' AdvancePayment, PartnerAdvanceBalance, Sign and the words as literal columns, so every
        ' row repeats the same values.
        sql = "SELECT CONVERT(char, p.EndDate, 104) AS DueDate, MIN(pt.Name) AS PaymentType, " &
            GetPaymentStatement(operType, docNumbersArray, partnerIDArray) & " FROM payments p, paymenttypes pt" &
            " WHERE p.Type = pt.ID AND " & GetOperTypeStatement("p", operType, False) & " AND p.Acct = ?" &
            " GROUP BY p.EndDate, p.OperType, p.Acct"
        dbConnection.FillDataset(sql, documentData, New String() {"Payment"}, docNumbers(0))

        ' For invoices the first row's payment type is replaced by the one stored on the
        ' documents. The column is made writable first, because assigning to a ReadOnly DataColumn
        ' throws.
        If isInvoice AndAlso documentData.Tables("Payment").Rows.Count > 0 Then
            documentData.Tables("Payment").Columns("PaymentType").ReadOnly = False
            documentData.Tables("Payment").Rows(0)("PaymentType") = GetPaymentTypeFromDocuments(operType, docNumbersArray)
        End If

        ' Standard documents total VAT per goods VAT group. OSS documents group by a rate worked
        ' out from each line's own prices instead.
        If Not hasDiscount Then
            sql = String.Format("SELECT vg.Name, vg.VATValue AS VATPercent, SUM(o.Qtty * o.PriceOut) AS SubTotal, SUM(o.Qtty * o.VatOut) AS VATSubTotal" & ControlChars.NewLine &
            "            FROM vatgroups vg, operations o, goods g" & ControlChars.NewLine &
            "            WHERE vg.ID = g.TaxGroup AND g.ID = o.GoodID AND {0} AND o.Acct IN ({1})" & ControlChars.NewLine &
            "            GROUP BY vg.Name, vg.VATValue", GetOperTypeStatement("o", operType, False), itemsList)
        Else
            ' With VAT-inclusive prices the rate is (PriceOut / (PriceOut - VatOut) - 1) * 100, so
            ' 120 and 20 give 20. Otherwise it is VatOut * 100 / PriceOut, so 100 and 20 give 20,
            ' and a PriceOut of 0 is replaced by 1 to avoid dividing by zero. The Name column
            ' turns the rate into text, with CSTR on OleDb and CAST AS varchar(10) otherwise, and
            ' appends "%".
            If config.VATPrice Then
                sql = String.Format("SELECT {0}(ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2) {1}) + '%' AS Name " &
                                    ", ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2) AS VATPercent, SUM(o.Qtty * o.PriceOut) AS SubTotal, SUM(o.Qtty * o.VatOut) AS VATSubTotal" & ControlChars.NewLine &
                    "            FROM operations o, goods g" & ControlChars.NewLine &
                       "            WHERE g.ID = o.GoodID AND {2} AND o.Acct IN ({3})" & ControlChars.NewLine &
                       "            GROUP BY ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2)", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)"), GetOperTypeStatement("o", operType, False), itemsList)
            Else
                sql = String.Format("SELECT {0}(ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2) {1}) + '%' AS Name" &
                                    ", ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2) AS VATPercent, SUM(o.Qtty * o.PriceOut) AS SubTotal, SUM(o.Qtty * o.VatOut) AS VATSubTotal" & ControlChars.NewLine &
                    "            FROM operations o, goods g" & ControlChars.NewLine &
                       "            WHERE g.ID = o.GoodID AND {2} AND o.Acct IN ({3})" & ControlChars.NewLine &
                       "            GROUP BY ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2)", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)"), GetOperTypeStatement("o", operType, False), itemsList)
            End If
        End If

        ' The account values fill the "?" list that was built into itemsList.
        dbConnection.FillDataset(sql, documentData, New String() {"VatGroups"}, docNumbersArray)

        ' Booleans become 0 or 1 through Math.Abs, because CInt(True) is -1 in Visual Basic. For
        ' Belarus, prices count as VAT-included also when the company is not VAT-registered.
        If config.Country = TCountry.ctBelarus Then
            Dim isVATIncluded As Integer = Math.Abs(CInt(config.VATPrice OrElse Not config.VATRegistration))
            sql = String.Format("SELECT {0} AS IsVATIncluded, {1} AS IsPriceInHidden, {2} AS CurrentUserID, {3} AS IsLotsEnabled FROM [system]",
                                isVATIncluded, Math.Abs(CInt(config.HideDeliveryPrices)),
                                config.ActiveUserID, Math.Abs(CInt(config.Lot)))
        Else
            ' Waste and write-off documents under regulation 18 get the literal 2 for
            ' IsLotsEnabled instead of 0 or 1.
            If (config.isRegulation18 And (operType = TOperType.otWaste Or operType = TOperType.otGoodsWriteOff)) Then
                sql = String.Format("SELECT {0} AS IsVATIncluded, {1} AS IsPriceInHidden, {2} AS CurrentUserID, {3} AS IsLotsEnabled FROM [system]",
                                    Math.Abs(CInt(config.VATPrice)),
                                    Math.Abs(CInt(config.HideDeliveryPrices)),
                                    config.ActiveUserID, "2")
            Else
                sql = String.Format("SELECT {0} AS IsVATIncluded, {1} AS IsPriceInHidden, {2} AS CurrentUserID, {3} AS IsLotsEnabled FROM [system]",
                                    Math.Abs(CInt(config.VATPrice)),
                                    Math.Abs(CInt(config.HideDeliveryPrices)),
                                    config.ActiveUserID, Math.Abs(CInt(config.Lot)))
            End If

        End If

        dbConnection.FillDataset(sql, documentData, New String() {"Configuration"})

        ' Production lists are grouped by the production query. All other types use the details
        ' query, whose shape depends on grouping, revaluation and OSS.
        If operType = TOperType.otProduction Then
            sql = GetProductionDetailsSQL(operType, docNumbersArray)
        Else
            sql = GetOperationDetailsSQL(operType, groupInvoiceData, docNumbersArray, hasDiscount)
        End If

        ' The account values fill the IN list of whichever details query was built.
        dbConnection.FillDataset(sql, documentData, New String() {"OperationDetails"}, docNumbersArray)

        ' Runs last because AddLogoColumn writes into the first header row, which exists only
        ' after the header query has filled the table.
        AddLogoColumn(documentData.Tables("OperationHeader"))
        Return documentData
    End Function

    ''' <summary>
    ''' Sums quantity times VAT over the given accounts. Incoming types use VatIn, and all others
    ''' use VatOut. A NULL sum, as with no matching rows, gives 0. Any other result is rounded to 2
    ''' places with MIRound.
    ''' </summary>
    Private Function VATSum(ByVal operType As TOperType, ByVal Acct As Object()) As Double
        Dim sql As String = String.Empty
        Dim Sum As Object
        Select Case operType
            Case TOperType.otDelivery, TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote,
                 TOperType.otDeliveryConsig, TOperType.otDeliveryConsigAcct, TOperType.otDeliveryBackConsig
                sql = "SELECT SUM(o.Qtty * o.VatIn) FROM operations as o" & _
                                " WHERE " & GetOperTypeStatement("o", operType, False) & _
                                " AND o.Acct IN (" & GetParamsStatement(Acct) & ")"
            Case Else

                sql = "SELECT SUM(o.Qtty * o.VatOut) FROM operations as o" & _
                                " WHERE " & GetOperTypeStatement("o", operType, False) & _
                                " AND o.Acct IN (" & GetParamsStatement(Acct) & ")"
        End Select


        Sum = dbConnection.ExecuteScalar(sql, Acct)
        If Sum Is Convert.DBNull Then
            Return 0.0
        Else
            Return MIRound(CDbl(Sum), 2)
        End If
    End Function

#Region " PRNSQL Functions "

    ''' <summary>
    ''' Returns the SQL for the OperationDetails table in one of four shapes: grouped lines (OSS or
    ''' standard), revaluation pairs, OSS lines, or plain lines. All of them take the account list
    ''' as their only parameters. Plain and OSS lines keep operation order by o.ID.
    ''' </summary>
    Private Function GetOperationDetailsSQL(ByVal operType As TOperType, ByVal groupData As Boolean, ByVal objNumbers As Object(),
                                            ByVal isOSSPartner As Boolean) As String

        Dim sql As String

        Dim itemsList As String = GetParamsStatement(objNumbers)
        ' o.PriceIn joins the GROUP BY only when the calculation price is PriceIn, so lines with
        ' different purchase prices stay separate. The priceIn prefix stays empty and adds nothing
        ' before SUM(o.Qtty).
        Dim prInGoodTable As String = String.Empty
        Dim priceIn As String = String.Empty
        ' Grouped mode merges operation lines that share goods, price, VAT, discount, lot and
        ' currency into one line with summed quantity. Lines are ordered by their first operation
        ' ID.
        If groupData Then
            If GetCalculationPrice(operType, False) = "PriceIn" Then
                prInGoodTable = "o.PriceIn,"
            End If

            ' OSS grouping derives VATPercent and VATCode from the line prices, with the same
            ' formulas as the VatGroups table. vatgroups is not joined, and the same expressions
            ' are repeated in GROUP BY.
            If isOSSPartner Then
                sql = String.Format("SELECT {0}SUM(o.Qtty) AS Qtty, {1}SUM(o.Qtty) AS ActualQtty, 0 AS QttyDiff, {2}, g.PriceIn AS PriceIn, o.PriceOut," & ControlChars.NewLine &
                "                0 AS VatIn, o.VatOut, o.Discount, MIN(o.Lot) AS Lot, l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location," & ControlChars.NewLine &
                "                MIN(o.Sign) AS [Sign], crn.Currency AS CurrencyName, o.CurrencyRate, MIN(o.UserRealTime) AS UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & ControlChars.NewLine &
                "                g.Name2 AS GoodsDisplayName, g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                "                g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn AS GoodsPriceIn," & ControlChars.NewLine &
                "                g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & ControlChars.NewLine &
                "                g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & ControlChars.NewLine &
                "                g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & ControlChars.NewLine &
                "                g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & ControlChars.NewLine &
                "                MIN(o.Note) AS [Note], MIN(o.OperType) AS OperType, {3} AS OperationName," & ControlChars.NewLine &
                "                {4} AS VATPercent, {5} AS VATCode" & ControlChars.NewLine &
                "                FROM operations o, goods g, lots l, currencies crn" & ControlChars.NewLine &
                "                WHERE o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND {6} AND o.Acct IN ({7})" & ControlChars.NewLine &
                "                GROUP BY {8} o.PriceOut, o.VatOut, o.Discount, l.SerialNo, l.EndDate, l.ProductionDate, l.Location," & ControlChars.NewLine &
                "                crn.Currency, o.CurrencyRate, g.Code, g.Name, g.Name2, g.Description, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                "                g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn, g.PriceOut1, g.Priceout2, g.PriceOut3, g.PriceOut4," & ControlChars.NewLine &
                "                g.PriceOut5, g.PriceOut6, g.PriceOut7, g.PriceOut8, g.PriceOut9, g.PriceOut10, g.MinQtty, g.NormalQtty," & ControlChars.NewLine &
                "                {9}, {10}" & ControlChars.NewLine &
                "                ORDER BY MIN(o.ID) ASC",
                    priceIn, priceIn, GetOperationPriceStatement(operType), GetOperationName(operType),
                    IIf(config.VATPrice, "ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2)", "ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2)"),
                    IIf(config.VATPrice, String.Format("{0}(ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2) {1}) ", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)")), String.Format("{0}(ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2) {1})", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)"))),
                    GetOperTypeStatement("o", operType, False), itemsList, prInGoodTable,
                    IIf(config.VATPrice, "ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2)", "ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2)"),
                    IIf(config.VATPrice, String.Format("{0}(ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2) {1}) ", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)")) _
                    , String.Format("{0}(ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2) {1})", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)"))))
            Else
                sql = String.Format("SELECT {0}SUM(o.Qtty) AS Qtty, {1}SUM(o.Qtty) AS ActualQtty, 0 AS QttyDiff, {2}, g.PriceIn AS PriceIn, o.PriceOut," & ControlChars.NewLine &
                "                0 AS VatIn, o.VatOut, o.Discount, MIN(o.Lot) AS Lot, l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location," & ControlChars.NewLine &
                "                MIN(o.Sign) AS [Sign], crn.Currency AS CurrencyName, o.CurrencyRate, MIN(o.UserRealTime) AS UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & ControlChars.NewLine &
                "                g.Name2 AS GoodsDisplayName, g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                "                g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn AS GoodsPriceIn," & ControlChars.NewLine &
                "                g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & ControlChars.NewLine &
                "                g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & ControlChars.NewLine &
                "                g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & ControlChars.NewLine &
                "                g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & ControlChars.NewLine &
                "                MIN(o.Note) AS [Note], MIN(o.OperType) AS OperType, {3} AS OperationName," & ControlChars.NewLine &
                "                vatgroups.VATValue AS VATPercent, vatgroups.Code AS VATCode" & ControlChars.NewLine &
                "                FROM operations o, goods g, lots l, currencies crn, vatgroups" & ControlChars.NewLine &
                "                WHERE g.TaxGroup = vatgroups.ID AND o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND {4} AND o.Acct IN ({5})" & ControlChars.NewLine &
                "                GROUP BY {6} o.PriceOut, o.VatOut, o.Discount, l.SerialNo, l.EndDate, l.ProductionDate, l.Location," & ControlChars.NewLine &
                "                crn.Currency, o.CurrencyRate, g.Code, g.Name, g.Name2, g.Description, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                "                g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn, g.PriceOut1, g.Priceout2, g.PriceOut3, g.PriceOut4," & ControlChars.NewLine &
                "                g.PriceOut5, g.PriceOut6, g.PriceOut7, g.PriceOut8, g.PriceOut9, g.PriceOut10, g.MinQtty, g.NormalQtty," & ControlChars.NewLine &
                "                vatgroups.Code, vatgroups.VATValue" & ControlChars.NewLine &
                "                ORDER BY MIN(o.ID) ASC",
                    priceIn, priceIn, GetOperationPriceStatement(operType), GetOperationName(operType),
                    GetOperTypeStatement("o", operType, False), itemsList, prInGoodTable)
            End If
        ElseIf operType = TOperType.otRevaluation Then
            ' Revaluation rows with SrcDocID 0 stand alone. A row with SrcDocID 1 holds the old
            ' state, and its partner row at ID + offset with SrcDocID 2 holds the new one.
            ' ActualQtty is -o.Qtty and QttyDiff is new minus that. Old Qtty -5 and new Qtty 7
            ' give ActualQtty 5 and QttyDiff 2. Rows with SrcDocID 2 are not listed themselves.
            Dim offset As Integer = GetAutoIncrementOffset(dbConnection)
            sql = String.Format("SELECT CASE o.SrcDocID WHEN 0 THEN NULL" & _
            " ELSE -o.Qtty END AS ActualQtty," & _
            " CASE o.SrcDocID WHEN 0 THEN NULL ELSE (SELECT Qtty FROM operations o2" & _
            " WHERE o2.OperType = o.OperType AND o2.Acct = o.Acct AND o2.GoodID = o.GoodID" & _
            " AND o2.ID = o.ID + {0} AND o2.SrcDocID = 2) END AS Qtty, " & _
            " CASE o.SrcDocID WHEN 0 THEN o.Qtty ELSE (SELECT Qtty FROM operations o2" & _
            " WHERE o2.OperType = o.OperType AND o2.Acct = o.Acct AND o2.GoodID = o.GoodID" & _
            " AND o2.ID = o.ID + {0} AND o2.SrcDocID = 2)" & _
            " - (-o.Qtty) END AS QttyDiff," & _
            GetOperationPriceStatement(operType) & ", o.PriceIn, o.PriceOut, o.VatIn, o.VatOut, o.Discount, o.Lot," & _
            " l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location, o.Sign," & _
            " crn.Currency AS CurrencyName, o.CurrencyRate, o.UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & _
            " g.Name2 AS GoodsDisplayName," & _
            " g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & _
            " g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn AS GoodsPriceIn," & _
            " g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & _
            " g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & _
            " g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & _
            " g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & _
            " o.Note AS [Note], o.OperType AS OperType, " & GetOperationName(operType) & " AS OperationName," & _
            " vatgroups.VATValue AS VATPercent, vatgroups.Code AS VATCode FROM operations o, goods g, lots l, currencies crn, vatgroups" & _
            " WHERE o.SrcDocID IN (0, 1) AND g.TaxGroup = vatgroups.ID AND o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND " & _
            GetOperTypeStatement("o", operType, False) & " AND o.Acct IN (" & itemsList & ")" & _
            " ORDER BY o.ID ASC", offset)
        ElseIf isOSSPartner Then
            ' Per-line OSS details. VATPercent is rounded to 3 places, while the VATCode text uses
            ' 2. The price statement receives the accounts so that transfers priced from another
            ' object's price group can look up that group.
            sql = String.Format("SELECT {0}o.Qtty AS Qtty, {1}o.Qtty AS ActualQtty, 0 AS QttyDiff, {2}, o.PriceIn, o.PriceOut," & ControlChars.NewLine &
                    "                    o.VatIn, o.VatOut, o.Discount, o.Lot, l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location, o.Sign," & ControlChars.NewLine &
                    "                    crn.Currency AS CurrencyName, o.CurrencyRate, o.UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & ControlChars.NewLine &
                    "                    g.Name2 AS GoodsDisplayName, g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                    "                    g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn AS GoodsPriceIn," & ControlChars.NewLine &
                    "                    g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & ControlChars.NewLine &
                    "                    g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & ControlChars.NewLine &
                    "                    g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & ControlChars.NewLine &
                    "                    g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & ControlChars.NewLine &
                    "                    o.Note AS [Note], o.OperType AS OperType, {3} AS OperationName," & ControlChars.NewLine &
                    "                    {4} AS VATPercent, {5} AS VATCode" & ControlChars.NewLine &
                    "                    FROM operations o, goods g, lots l, currencies crn, vatgroups" & ControlChars.NewLine &
                    "                    WHERE g.TaxGroup = vatgroups.ID AND o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND {6} AND o.Acct IN ({7})" & ControlChars.NewLine &
                    "                    ORDER BY o.ID ASC",
                priceIn, priceIn, GetOperationPriceStatement(operType, itemsList, objNumbers), GetOperationName(operType),
                IIf(config.VATPrice, "ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 3)", "ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),3)"),
                        IIf(config.VATPrice, String.Format("{0}(ROUND((PriceOut/(PriceOut - VatOut) - 1) * 100, 2) {1}) ", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)")), String.Format("{0}(ROUND((VatOut * 100 / CASE PriceOut WHEN 0 THEN 1 ELSE PriceOut END),2) {1})", IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "CSTR", "CAST"), IIf(dbConnection.DatabaseType = Database.DatabaseTypes.Oledb, "", "AS varchar(10)"))),
                GetOperTypeStatement("o", operType, False), itemsList)
        Else
            ' Per-line standard details, with VAT rate and code taken from the goods' VAT group.
            sql = String.Format("SELECT {0}o.Qtty AS Qtty, {1}o.Qtty AS ActualQtty, 0 AS QttyDiff, {2}, o.PriceIn, o.PriceOut," & ControlChars.NewLine &
                    "                    o.VatIn, o.VatOut, o.Discount, o.Lot, l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location, o.Sign," & ControlChars.NewLine &
                    "                    crn.Currency AS CurrencyName, o.CurrencyRate, o.UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & ControlChars.NewLine &
                    "                    g.Name2 AS GoodsDisplayName, g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & ControlChars.NewLine &
                    "                    g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn AS GoodsPriceIn," & ControlChars.NewLine &
                    "                    g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & ControlChars.NewLine &
                    "                    g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & ControlChars.NewLine &
                    "                    g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & ControlChars.NewLine &
                    "                    g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & ControlChars.NewLine &
                    "                    o.Note AS [Note], o.OperType AS OperType, {3} AS OperationName," & ControlChars.NewLine &
                    "                    vatgroups.VATValue AS VATPercent, vatgroups.Code AS VATCode" & ControlChars.NewLine &
                    "                    FROM operations o, goods g, lots l, currencies crn, vatgroups" & ControlChars.NewLine &
                    "                    WHERE g.TaxGroup = vatgroups.ID AND o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND {4} AND o.Acct IN ({5})" & ControlChars.NewLine &
                    "                    ORDER BY o.ID ASC",
                priceIn, priceIn, GetOperationPriceStatement(operType, itemsList, objNumbers), GetOperationName(operType),
                        GetOperTypeStatement("o", operType, False), itemsList)
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Production lines are grouped on price, lot, note, sign and operation type. Materials and
    ''' products therefore stay on separate lines, and GetOperationName labels them by type. Lines
    ''' are ordered by their first operation ID.
    ''' </summary>
    Private Function GetProductionDetailsSQL(ByVal operType As TOperType, ByVal objNumbers As Object()) As String
        Dim sql As String

        Dim itemsList As String = GetParamsStatement(objNumbers)

        sql = "SELECT SUM(o.Qtty) AS Qtty, SUM(o.Qtty) AS ActualQtty, " & GetOperationPriceStatement(operType) & "," & _
            " o.PriceIn AS PriceIn, o.PriceOut, 0 AS VatIn, o.VatOut, o.Discount, o.Lot AS Lot," & _
            " l.SerialNo, CONVERT(char, l.EndDate, 104) AS EndDate, CONVERT(char, l.ProductionDate, 104) AS ProductionDate, l.Location, o.Sign," & _
            " crn.Currency AS CurrencyName, o.CurrencyRate, MIN(o.UserRealTime) AS UserRealTime, g.Code AS GoodsCode, g.Name AS GoodsName," & _
            " g.Name2 AS GoodsDisplayName, g.Description AS GoodsDescription, g.Barcode1, g.Barcode2, g.Barcode3," & _
            " g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn " & _
            "AS GoodsPriceIn," & _
            " g.PriceOut1 AS GoodsPriceOut1, g.Priceout2 AS GoodsPriceOut2, g.PriceOut3 AS GoodsPriceOut3," & _
            " g.PriceOut4 AS GoodsPriceOut4, g.PriceOut5 AS GoodsPriceOut5, g.PriceOut6 AS GoodsPriceOut6," & _
            " g.PriceOut7 AS GoodsPriceOut7, g.PriceOut8 AS GoodsPriceOut8, g.PriceOut9 AS GoodsPriceOut9," & _
            " g.PriceOut10 AS GoodsPriceOut10, g.MinQtty, g.NormalQtty AS NominalQtty," & _
            " o.Note AS [Note], o.OperType AS OperType, " & GetOperationName(operType) & " AS OperationName," & _
            " vatgroups.VATValue AS VATPercent, vatgroups.Code AS VATCode" & _
            " FROM operations o, goods g, lots l, currencies crn, vatgroups WHERE g.TaxGroup = vatgroups.ID AND o.GoodID = g.ID AND o.LotID = l.ID AND o.CurrencyID = crn.ID AND " & _
            GetOperTypeStatement("o", operType, False) & " AND o.Acct IN (" & itemsList & ")" & _
            " GROUP BY o.PriceIn, o.PriceOut, o.VatOut, o.Discount, o.Note, o.Lot, l.SerialNo," & _
            " l.EndDate, l.ProductionDate, l.Location, o.Sign, crn.Currency, o.CurrencyRate," & _
            " g.Code, g.Name, g.Name2, g.Description, g.Barcode1, g.Barcode2, g.Barcode3," & _
            " g.Catalog1, g.Catalog2, g.Catalog3, g.Measure1, g.Measure2, g.Ratio, g.PriceIn, g.PriceOut1, g.Priceout2, g.PriceOut3, g.PriceOut4," & _
            " g.PriceOut5, g.PriceOut6, g.PriceOut7, g.PriceOut8, g.PriceOut9, g.PriceOut10, g.MinQtty, g.NormalQtty, o.OperType, vatgroups.Code, vatgroups.VATValue ORDER BY MIN(o.ID) ASC"

        Return sql
    End Function

    ''' <summary>
    ''' Fills the US layout tables for one account: MyCompany, Vendor, DocumentHeader,
    ''' DocumentDetails, TaxRates, payments and a one-row Tax table. Registration Note1 and Note2
    ''' are read as state and zip.
    ''' </summary>
    Private Function GetUSADocumentData(ByVal operType As TOperType, ByVal docNumber As Integer) As DataSet

        Dim sql As String
        Dim documentData As New DataSet
        Dim priceIn As String
        Dim calcPriceField As String

        documentData.Tables.Clear()
        Dim regID As Integer = config.GetObjectRegID(config.ActiveUserID)
        Dim whereClause As String = If(regID > 0, "ID = " & regID.ToString, "IsDefault = -1")

        sql = "SELECT c.MOL AS [Name], c.Company AS [Company]," & _
            " c.City AS ShipToCity, c.Address AS ShipToAddress," & _
            " c.Note1 AS ShipToState, c.Note2 AS ShipToZip," & _
            " c.Phone AS ShipToTelephone, c.Fax AS ShipToFax, c.Email AS ShipToEmail" & _
            " FROM registration c WHERE " & whereClause
        dbConnection.FillDataset(sql, documentData, New String() {"MyCompany"})

        ' Vendor is the operation's partner. GROUP BY collapses the account's many lines into one
        ' row.
        sql = "SELECT p.MOL AS [Name], p.Company AS [Company]," & _
            " p.City AS CityStateZip, p.Address AS [Address], p.Note1 AS ShipToState," & _
            " p.Note2 AS ShipToZip, p.Phone AS Telephone, p.Fax AS Fax," & _
            " p.Email AS [Email], p.MOL2 AS ShipToName," & _
            " p.Company2 AS ShipToCompany, p.City2 AS ShipToCity," & _
            " p.Address2 AS ShipToAddress, p.Phone2 AS ShipToTelephone FROM partners p, operations" & _
            " WHERE operations.PartnerID = p.ID AND " & GetOperTypeStatement("operations", operType, False) & _
            " AND operations.Acct = ?" & _
            " GROUP BY p.MOL, p.Company, p.City, p.Address, p.Note1, p.Note2, p.Phone, p.Fax," & _
            " p.Email, p.MOL2, p.Company2, p.City2, p.Address2, p.Phone2"

        dbConnection.FillDataset(sql, documentData, New String() {"Vendor"}, docNumber)

        ' FromStore is the quoted object name that GetObjectFromStatement finds for a transfer out
        ' with this account number.
        sql = String.Format("SELECT operations.Acct AS DocNumber, CONVERT(char, operations.Date, 104) AS DocDate, MIN(operations.Note) AS [Comments]," & _
            " {0} AS FromStore, objects.Name2 AS ToStore, currencies.Currency AS [Currency] FROM operations, currencies, objects" & _
            " WHERE operations.CurrencyID = currencies.ID AND operations.ObjectID = objects.ID" & _
            " AND {1} AND operations.Acct = ?" & _
            " GROUP BY operations.Acct, operations.Date, currencies.Currency, objects.Name2",
              GetObjectFromStatement(docNumber), GetOperTypeStatement("operations", operType, False))
        dbConnection.FillDataset(sql, documentData, New String() {"DocumentHeader"}, docNumber)


        ' The price column depends on the operation type, for example PriceIn for deliveries and
        ' PriceOut for sales. The line total is quantity times that column.
        priceIn = GetCalculationPrice(operType, False)
        sql = "SELECT operations.OperType AS OperType, g.Code AS Code," & _
            " g.Name AS [Description], g.Measure1 AS [Unit]," & _
            " operations.Qtty AS Qty," & _
            " operations." & priceIn & " AS [Price]," & _
            " operations.Qtty * operations." & priceIn & " AS Total," & _
            " ' ' AS OperName, operations.Lot AS SerialNo, operations.Note AS WarrantyPeriod" & _
            " FROM operations, goods g" & _
            " WHERE operations.GoodID = g.ID AND " & GetOperTypeStatement("operations", operType, False) & _
            " AND operations.Acct = ?"
        dbConnection.FillDataset(sql, documentData, New String() {"DocumentDetails"}, docNumber)

        ' isVat True picks the matching VAT column, so TaxRates totals quantity times VAT per VAT
        ' group.
        calcPriceField = GetCalculationPrice(operType, True)
        sql = "SELECT vg.Code AS [Code], vg.Name AS [Description], vg.VATValue AS [Rate]," & _
            " SUM(operations.Qtty * operations." & calcPriceField & ") AS Total" & _
            " FROM vatgroups vg, operations, goods" & _
            " WHERE operations.GoodID = goods.ID AND goods.TaxGroup = vg.ID AND " & _
            GetOperTypeStatement("operations", operType, False) & _
            " AND operations.Acct = ?" & _
            " GROUP BY vg.Code, vg.Name, vg.VATValue"
        dbConnection.FillDataset(sql, documentData, New String() {"TaxRates"}, docNumber)

        ' The filter reads "registration." followed by whereClause. This works because whereClause
        ' always starts with a column name, such as "ID = 5" or "IsDefault = -1". PayDate uses the
        ' invariant MM/dd/yyyy format, and the Pay and Due captions come from resources.
        sql = "SELECT registration.Company AS Company, registration.Bulstat, " &
            "registration.City AS City, registration.Address AS Address, " &
            "registration.MOL AS MOL, registration.Phone AS Phone," &
            "payments.ID, payments.Acct, payments.Opertype, payments.PartnerID," &
            " registration.Fax AS Fax, registration.Email AS Email, " &
            "registration.BankAcct AS IBAN, payments.Qtty, payments.Mode, CONVERT(char, payments.Date, 101) AS CurrentDate, " &
            " registration.TaxNo AS TaxID, payments.UserID, " &
            "payments.UserRealTime, payments.Type, " &
            " payments.TransactionNumber, operationtype.en AS OperationType, " &
            "'" & Now.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "' AS PayDate, '" & docNumber & "' AS VoucherNumber," &
            " '" & Dictionary.GetResource("strPayment") & "' AS Pay, '" & Dictionary.GetResource("strDue") & "' AS Due " &
            " FROM payments, registration, operationtype " &
            " WHERE operationtype.ID = payments.OperType AND registration." & whereClause &
            " AND payments.Acct = " & docNumber & " AND payments.OperType = " & CInt(operType) & " ORDER BY payments.ID "
        dbConnection.FillDataset(sql, documentData, New String() {"payments"}, docNumber)

        Dim taxDataTable As New USADocumentsDataSet.TaxDataTable
        Dim taxRow As USADocumentsDataSet.TaxRow = taxDataTable.NewTaxRow
        ' SubTotal is the document total minus the VAT sum rounded to 2 places. A total of 110
        ' with VAT of 10 gives a subtotal of 100.
        taxRow.Total = CDec(GetDocumentTotal(operType, New Object() {docNumber}))
        If config.VATPrice Then
            taxRow.SubTotal = taxRow.Total - CDec(MIRound(CDec(documentData.Tables("TaxRates").Compute("SUM(Total)", String.Empty)), 2))
        Else
            taxRow.SubTotal = taxRow.Total - CDec(MIRound(CDec(documentData.Tables("TaxRates").Compute("SUM(Total)", String.Empty)), 2))
        End If
        ' The symbol comes from the currency with ID 1.
        taxRow.CurrencySymbol = GetDefaultCurrencySymbol()
        taxDataTable.AddTaxRow(taxRow)
        documentData.Tables.Add(taxDataTable)

        Return documentData
    End Function

    ''' <summary>
    ''' Returns the column list for the Payment query as literal values: PaidAmount,
    ''' PaidAmountToWords, Balance, AdvancePayment, PartnerAdvanceBalance and Sign. The list has no
    ''' trailing comma.
    ''' </summary>
    Private Function GetPaymentStatement(ByVal operType As TOperType, ByVal objNumbers As Object(), ByVal objPartnerID As Object()) As String
        Dim sql As String
        Dim sign As Object
        Dim args As Object()
        Dim params As String
        Dim bPaidAmount, balance, advancePayment, partnerAdvanceBalance As Object
        Dim stPaidAmount As String

        ' With the -1 marker the paid amount is the sum of payments with Mode > 0 on the accounts.
        ' Otherwise the amount stored by GetPaymentData or GetAdvancePaymentData is used.
        If Me.paidAmount = -1 Then
            sql = "SELECT SUM(Qtty) FROM payments WHERE " &
                    GetOperTypeStatement("payments", operType, False) &
                " AND Acct IN (" & GetParamsStatement(objNumbers) & ")" &
                " AND Mode > 0"
            bPaidAmount = dbConnection.ExecuteScalar(sql, objNumbers)
        Else
            bPaidAmount = Me.paidAmount
        End If

        ' A missing or empty value is written as 0.00.
        If bPaidAmount IsNot Nothing AndAlso Not String.IsNullOrEmpty(bPaidAmount.ToString) Then
            params = Format(bPaidAmount, "0.00") & " AS PaidAmount, "
        Else
            params = "0.00 AS PaidAmount, "
        End If
        ' The words are built from the absolute amount, and a database NULL counts as 0.
        stPaidAmount = NumberToText.Convert(Math.Abs(If(bPaidAmount Is Convert.DBNull, 0.0, CDbl(bPaidAmount))), config.Language, config.Country)
        params = String.Concat(params, "'", dbConnection.ParseInputParameter(stPaidAmount, False), "' AS PaidAmountToWords, ")

        ' The partner comes from the first account's payment row. Balance is the sum of Qtty *
        ' Mode * Sign over all of that partner's payments, not just this document's.
        args = New Object() {dbConnection.ExecuteScalar("SELECT PartnerID FROM payments WHERE Acct = ? AND OperType = ?", New Object() {objNumbers(0), CInt(operType)})}
        sql = "SELECT SUM(Qtty * Mode * Sign) FROM payments WHERE PartnerID = ?"
        balance = dbConnection.ExecuteScalar(sql, args)
        If balance IsNot Nothing AndAlso Not String.IsNullOrEmpty(balance.ToString) Then
            params = params & Format(balance, "0.00") & " AS Balance, "
        Else
            params = params & "0.00 AS Balance, "
        End If

        ' Advance payments with Mode = -1 whose account numbers match this document's accounts.
        sql = "SELECT SUM(Qtty) FROM payments WHERE OperType = " & CInt(TOperType.otAdvancePayment) & " AND Acct IN (" & GetParamsStatement(objNumbers) & ")" & " AND Mode = -1"
        advancePayment = dbConnection.ExecuteScalar(sql, objNumbers)

        If Not advancePayment Is Nothing AndAlso advancePayment IsNot DBNull.Value Then
            params = params & Format(advancePayment, "0.00") & " AS AdvancePayment, "
        Else
            params = params & "0.00 AS AdvancePayment, "
        End If

        ' The net advance-payment balance, as Qtty * Mode, for the document's partners. The
        ' partner IDs fill their own "?" list.
        sql = "SELECT SUM(Qtty * Mode) FROM payments WHERE OperType = " & CInt(TOperType.otAdvancePayment) & " AND PartnerID IN (" & GetParamsStatement(objPartnerID) & ")"
        partnerAdvanceBalance = dbConnection.ExecuteScalar(sql, objPartnerID)

        If Not partnerAdvanceBalance Is Nothing AndAlso partnerAdvanceBalance IsNot DBNull.Value Then
            params = params & Format(partnerAdvanceBalance, "0.00") & " AS PartnerAdvanceBalance, "
        Else
            params = params & "0.00 AS PartnerAdvanceBalance, "
        End If

        ' Takes the Sign of the first payment row returned for the accounts, or 0 when none comes
        ' back.
        sql = "SELECT [Sign] FROM payments WHERE OperType = " & CInt(operType) & " AND Acct IN (" &
              GetParamsStatement(objNumbers) & ")"
        sign = dbConnection.ExecuteScalar(sql, objNumbers)
        If sign IsNot Nothing AndAlso Not String.IsNullOrEmpty(sign.ToString) Then
            params = params & sign.ToString & " AS [Sign]"
        Else
            params = params & "0 AS [Sign]"
        End If

        Return params
    End Function

    ''' <summary>
    ''' Returns the payment type name stored on the first matching document. Any failure, including
    ''' a result that cannot be read, gives an empty string.
    ''' </summary>
    Private Function GetPaymentTypeFromDocuments(ByVal operType As TOperType, ByVal objNumbers As Object()) As String
        Dim sql As String
        Dim paymentType As String

        Try
            sql = "SELECT pt.Name" &
                " FROM documents d, paymenttypes pt" &
                " WHERE pt.ID = d.PaymentType" &
                " AND d.OperType = " & CInt(operType) & _
                " AND d.Acct IN (" & GetParamsStatement(objNumbers) & ")"
            paymentType = dbConnection.ExecuteScalar(sql, objNumbers).ToString
        Catch ex As Exception
            paymentType = String.Empty
        End Try

        Return paymentType
    End Function

    ''' <summary>
    ''' Looks up the object name on transfer-out operations for the account, whatever type the
    ''' caller is handling. It returns the name escaped and quoted, ready to place in SQL.
    ''' </summary>
    Private Function GetObjectFromStatement(ByVal docNumber As Integer) As String
        Dim sql As String
        Dim objectFrom As String

        sql = "SELECT obj.Name2 FROM objects obj, operations o" & _
             " WHERE obj.ID = o.ObjectID AND o.OperType = ? AND o.Acct = ?" & _
             " GROUP BY obj.Name2"

        objectFrom = CStr(dbConnection.ExecuteScalar(sql, CInt(TOperType.otTransferSendOut), docNumber))
        Return "'" & dbConnection.ParseInputParameter(objectFrom, False) & "'"
    End Function

    ''' <summary>
    ''' Sums quantity times price over the accounts. With VAT-inclusive prices the price column is
    ''' used alone, otherwise VAT is added. Qtty 2, PriceOut 100 and VATOut 20 give 2 * (100 + 20) =
    ''' 240. The result is rounded to 2 places, and a failure gives 0.
    ''' </summary>
    Private Function GetDocumentTotal(ByVal operType As TOperType, ByVal objNumbers As Object(), Optional ByVal hasDiscount As Boolean = True) As Double
        Dim sql As String
        Dim total As Double
        Dim priceOutField As String

        ' The first Select picks purchase or selling prices by operation type and by the
        ' revaluation, transfer and write-off settings.
        Select Case operType
            Case TOperType.otDelivery, TOperType.otDeliveryBack, TOperType.otOrder,
                 TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote,
                 TOperType.otDeliveryConsig, TOperType.otDeliveryConsigAcct, TOperType.otDeliveryBackConsig
                If config.VATPrice Then
                    priceOutField = "PriceIn"
                Else
                    priceOutField = "(PriceIn + VATIn)"
                End If
            Case TOperType.otRevaluation
                Select Case config.RevisionPaymentType
                    Case Configuration.TRevisionPaymentType.PriceIn
                        If config.VATPrice Then
                            priceOutField = "PriceIn"
                        Else
                            priceOutField = "(PriceIn + VATIn)"
                        End If
                    Case Else
                        If config.VATPrice Then
                            priceOutField = "PriceOut"
                        Else
                            priceOutField = "(PriceOut + VATOut)"
                        End If
                End Select
            Case TOperType.otTransferSend, TOperType.otTransferSendOut
                Select Case config.TransferPriceOut
                    Case Configuration.TTransferPrice.priceIn
                        If config.VATPrice Then
                            priceOutField = "PriceIn"
                        Else
                            priceOutField = "(PriceIn + VATIn)"
                        End If
                    Case Else
                        If config.VATPrice Then
                            priceOutField = "PriceOut"
                        Else
                            priceOutField = "(PriceOut + VATOut)"
                        End If
                End Select
            Case TOperType.otGoodsWriteOff
                If config.WriteOffByPriceOut Then
                    If config.VATPrice Then
                        priceOutField = "PriceOut"
                    Else
                        priceOutField = "(PriceOut + VATOut)"
                    End If
                Else
                    If config.VATPrice Then
                        priceOutField = "PriceIn"
                    Else
                        priceOutField = "(PriceIn + VATIn)"
                    End If
                End If
            Case TOperType.otProductionConsigAcct, TOperType.otProduction,
                 TOperType.otProduction2, TOperType.otProductionConsigAcct2
                If config.VATPrice Then
                    priceOutField = "PriceIn"
                Else
                    priceOutField = "(PriceIn + VATIn)"
                End If
            Case Else
                If config.VATPrice Then
                    priceOutField = "PriceOut"
                Else
                    priceOutField = "(PriceOut + VATOut)"
                End If
        End Select


        ' When delivery prices are hidden, types valued at purchase price return 0 so that the
        ' hidden price does not show through the total.
        Try
            Select Case operType
                Case TOperType.otDelivery, TOperType.otDeliveryBack, TOperType.otOrder,
                     TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote,
                     TOperType.otDeliveryConsig, TOperType.otDeliveryConsigAcct, TOperType.otDeliveryBackConsig
                    If config.HideDeliveryPrices Then
                        Return 0.0
                    End If
                Case TOperType.otTransferSend, TOperType.otTransferSendOut
                    If config.HideDeliveryPrices AndAlso config.TransferPriceOut = Configuration.TTransferPrice.priceIn Then
                        Return 0.0
                    End If
                Case TOperType.otGoodsWriteOff
                    If config.HideDeliveryPrices AndAlso Not config.WriteOffByPriceOut Then
                        Return 0.0
                    End If
                Case TOperType.otRevaluation
                    If config.HideDeliveryPrices AndAlso config.RevisionPaymentType = Configuration.TRevisionPaymentType.PriceIn Then
                        Return 0.0
                    End If
            End Select

            ' For transfers out priced by the destination's price group, the goods price column is
            ' used. A price group of 2 gives g.PriceOut3. Without VAT-inclusive prices, VATOut is
            ' replaced by that price times the VAT group rate divided by 100.
            If operType = TOperType.otTransferSendOut AndAlso config.TransferPriceOut = Configuration.TTransferPrice.priceOutExt Then
                Dim objectPriceOut As String = "g.PriceOut" + GetObjectPriceGroup(GetParamsStatement(objNumbers), objNumbers)
                priceOutField = priceOutField.Replace("PriceOut", objectPriceOut)

                Dim leftJoinTaxes As String = String.Empty

                If (Not config.VATPrice) Then
                    leftJoinTaxes = "LEFT JOIN vatgroups v ON v.ID = g.TaxGroup "
                    priceOutField = priceOutField.Replace("VATOut", "(" + objectPriceOut + " * v.VATValue/100)")
                End If

                sql = String.Format("SELECT SUM(o.Qtty * {0}) FROM operations o LEFT JOIN goods g ON g.ID = o.GoodID " &
                                    "{1}" &
                                    "WHERE o.OperType = " & CStr(operType) &
                                    " AND o.Acct IN (" & GetParamsStatement(objNumbers) & ")", priceOutField, leftJoinTaxes)
            Else
                If hasDiscount Then
                    sql = String.Format("SELECT SUM(Qtty * {0}) FROM operations WHERE OperType = " & CStr(operType) & _
                                    " AND Acct IN (" & GetParamsStatement(objNumbers) & ")", priceOutField)
                Else
                    ' With hasDiscount False, each line is scaled back to its pre-discount value.
                    ' Qtty 2 at 90 with a 10 discount gives (180 / 90) * 100 = 200.
                    sql = String.Format("SELECT SUM(((Qtty * {0}) / (100 - Discount)) * 100) FROM operations" & _
                                        " WHERE OperType = " & CStr(operType) & " AND Acct IN (" & GetParamsStatement(objNumbers) & ")", priceOutField)
                End If
            End If

            total = MIRound(CDbl(dbConnection.ExecuteScalar(sql, objNumbers)), 2)
        Catch ex As Exception
            total = 0.0
        End Try

        Return total
    End Function

    ''' <summary>
    ''' Looks up the price group, plus 1, of the object on operations of type 7 with the given
    ''' accounts, and returns it as text to append to "PriceOut". The first result is cached and
    ''' reused for every later call on this instance.
    ''' </summary>
    Private Function GetObjectPriceGroup(paramsString As String, objNumbers As Object()) As String
        If objectPriceGroup Is Nothing Then
            objectPriceGroup = dbConnection.ExecuteScalar("SELECT PriceGroup + 1 FROM [objects] obj LEFT JOIN operations o ON o.ObjectID = obj.ID " &
                                                          "WHERE o.OperType = " & 7 &
                                                          " AND o.Acct IN (" & paramsString & ")", objNumbers).ToString()
        End If
        Return objectPriceGroup
    End Function

    ''' <summary>
    ''' Sums invoice value over the accounts. Received debit and credit notes use purchase prices,
    ''' and everything else uses selling prices, with VAT added unless prices include it. Sale and
    ''' delivery types take their paired types too. The result is rounded to 2 places, and a failure
    ''' gives 0.
    ''' </summary>
    Private Function GetInvoiceTotal(ByVal operType As TOperType, ByVal objNumbers As Object()) As Double
        Dim sql As String
        Dim total As Double
        Dim priceOutStr As String


        Try
            Select Case operType
                Case TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote
                    If config.VATPrice Then
                        priceOutStr = "SELECT SUM(Qtty * PriceIn)"
                    Else
                        priceOutStr = "SELECT SUM(Qtty * (PriceIn + VatIn))"
                    End If
                Case Else
                    If config.VATPrice Then
                        priceOutStr = "SELECT SUM(Qtty * PriceOut)"
                    Else
                        priceOutStr = "SELECT SUM(Qtty * (PriceOut + VatOut))"
                    End If
            End Select
            If operType = TOperType.otSale OrElse operType = TOperType.otDeliveryProductionFromStock Then
                sql = priceOutStr & String.Format(" FROM operations WHERE OperType IN ({0}, {1})", CInt(TOperType.otSale), CInt(TOperType.otDeliveryProductionFromStock)) & _
                " AND Acct IN (" & GetParamsStatement(objNumbers) & ")"
            ElseIf operType = TOperType.otDelivery OrElse operType = TOperType.otDeliveryConsigAcct Then
                sql = priceOutStr & String.Format(" FROM operations WHERE OperType IN ({0}, {1})", CInt(TOperType.otDelivery), CInt(TOperType.otDeliveryConsigAcct)) & _
                " AND Acct IN (" & GetParamsStatement(objNumbers) & ")"
            Else
                sql = priceOutStr & String.Format(" FROM operations WHERE OperType = {0}", CInt(operType)) & _
                " AND Acct IN (" & GetParamsStatement(objNumbers) & ")"
            End If
            total = MIRound(CDbl(dbConnection.ExecuteScalar(sql, objNumbers)), 2)
        Catch ex As Exception
            total = 0.0
        End Try

        Return total
    End Function

    ''' <summary>
    ''' Builds the OperType condition for a table alias, widening types to their pairs. ("o",
    ''' otSale) gives "o.OperType IN (sale, delivery-production-from-stock)", with the numeric
    ''' values filled in. Transfers map to otTransferSend in both modes. The production pairs are
    ''' widened only when isGroup is False.
    ''' </summary>
    Private Function GetOperTypeStatement(ByVal tableName As String,
                                          ByVal operType As TOperType,
                                          Optional ByVal isGroup As Boolean = False) As String
        Dim statement As String

        If isGroup Then
            Select Case operType
                Case TOperType.otSale, TOperType.otDeliveryProductionFromStock
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otSale),
                                              CInt(TOperType.otDeliveryProductionFromStock))
                Case TOperType.otDelivery, TOperType.otDeliveryConsigAcct
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otDelivery),
                                              CInt(TOperType.otDeliveryConsigAcct))
                Case TOperType.otTransferSend, TOperType.otTransferSendOut
                    statement = String.Format("{0}.OperType = {1}", tableName, CInt(TOperType.otTransferSend))
                Case Else
                    statement = String.Format("{0}.OperType = {1}", tableName, CInt(operType))
            End Select
        Else
            Select Case operType
                Case TOperType.otProduction, TOperType.otProductionConsigAcct
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otProduction), CInt(TOperType.otProductionConsigAcct))
                Case TOperType.otProduction2, TOperType.otProductionConsigAcct2
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otProductionConsigAcct2), CInt(TOperType.otProduction2))
                Case TOperType.otTransferSend, TOperType.otTransferSendOut
                    statement = String.Format("{0}.OperType = {1}", tableName, CInt(TOperType.otTransferSend))
                Case TOperType.otSale, TOperType.otDeliveryProductionFromStock
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otSale),
                                              CInt(TOperType.otDeliveryProductionFromStock))
                Case TOperType.otDelivery, TOperType.otDeliveryConsigAcct
                    statement = String.Format("{0}.OperType IN ({1}, {2})",
                                              tableName, CInt(TOperType.otDelivery),
                                              CInt(TOperType.otDeliveryConsigAcct))
                Case Else
                    statement = String.Format("{0}.OperType = {1}", tableName, CInt(operType))
            End Select
        End If

        Return statement
    End Function

    ''' <summary>
    ''' Returns one "?" per element, separated by ", ". Three elements give "?, ?, ?", and an empty
    ''' array gives an empty string.
    ''' </summary>
    Private Function GetParamsStatement(ByVal objArray As Object()) As String
        Dim strBld As New StringBuilder

        For index As Integer = 0 To objArray.GetLength(0) - 1
            If index = objArray.GetLength(0) - 1 Then
                strBld.Append("?")
            Else
                strBld.Append("?, ")
            End If
        Next

        Return strBld.ToString
    End Function

    ''' <summary>
    ''' Returns the price columns CurrencyPrice, Price, DiscountedPrice, CurrencyDiscountedPrice and
    ''' InvoicePrice. The last one has no trailing comma, so callers append a comma after it. Price
    ''' undoes the line discount: 90 with a 10 discount gives 90 / (1 - 0.1) = 100. A 100 discount
    ''' gives 0 through the CASE.
    ''' </summary>
    Private Function GetOperationPriceStatement(ByVal operType As TOperType, Optional ByVal paramsString As String = "",
                                                Optional ByVal objNumbers As Object() = Nothing) As String
        Dim sql As String
        Dim CurrencyPriceExpression As String
        Dim DiscountedPriceExpression As String
        Dim calcPrice As String = GetCalculationPrice(operType, False)

        ' With hidden delivery prices and a purchase-price type, the four price columns are zero.
        ' InvoicePrice is still appended below.
        If config.HideDeliveryPrices And calcPrice = "PriceIn" Then
            sql = " 0 AS Price, 0 AS DiscountedPrice, 0 AS CurrencyPrice, 0 AS CurrencyDiscountedPrice,"
        ElseIf operType = TOperType.otRevaluation Then
            ' For revaluation at purchase price, a paired row takes PriceIn from its partner row
            ' at ID + offset with SrcDocID 2. A standalone row uses its own PriceIn.
            Select Case config.RevisionPaymentType
                Case Configuration.TRevisionPaymentType.PriceIn
                    Dim offset As Integer = GetAutoIncrementOffset(dbConnection)
                    CurrencyPriceExpression = _
                        String.Format("CASE o.SrcDocID WHEN 0 THEN o.PriceIn ELSE (SELECT PriceIn FROM operations o2" & _
                        " WHERE o2.OperType = o.OperType AND o2.Acct = o.Acct AND o2.GoodID = o.GoodID" & _
                        " AND o2.ID = o.ID + {0} AND o2.SrcDocID = 2) END / o.CurrencyRate", offset)
                    DiscountedPriceExpression = _
                        String.Format("CASE o.SrcDocID WHEN 0 THEN o.PriceIn ELSE (SELECT PriceIn FROM operations o2" & _
                        " WHERE o2.OperType = o.OperType AND o2.Acct = o.Acct AND o2.GoodID = o.GoodID" & _
                        " AND o2.ID = o.ID + {0} AND o2.SrcDocID = 2) END", offset)
                Case Else
                    CurrencyPriceExpression = "o.PriceOut / (1 - (o.Discount / 100)) / o.CurrencyRate"
                    DiscountedPriceExpression = "o.PriceOut / (1 - (o.Discount / 100))"
            End Select
            sql = CurrencyPriceExpression & " AS CurrencyPrice,"
            sql &= DiscountedPriceExpression & " AS Price,"
            sql &= DiscountedPriceExpression & " AS DiscountedPrice,"
            sql &= CurrencyPriceExpression & " AS CurrencyDiscountedPrice,"
        ElseIf operType = TOperType.otTransferSendOut AndAlso config.TransferPriceOut = Configuration.TTransferPrice.priceOutExt Then
            ' With priceOutExt the calculation price is a selling price, so appending the group
            ' gives a goods column such as PriceOut3, read from g instead of o.
            calcPrice &= GetObjectPriceGroup(paramsString, objNumbers)
            Select Case config.DiscountCalculation
                Case Configuration.TDiscountMethod.PriceOutProportional
                    CurrencyPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100)) / o.CurrencyRate", calcPrice)
                    DiscountedPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100))", calcPrice)
                Case Configuration.TDiscountMethod.Classic
                    CurrencyPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100)) / o.CurrencyRate", calcPrice)
                    DiscountedPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100))", calcPrice)
                Case Else 'Withholding
                    CurrencyPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100))", calcPrice)
                    DiscountedPriceExpression = String.Format("g.{0} / (1 - (o.Discount / 100))", calcPrice)
            End Select
            sql = String.Format(" CASE o.Discount WHEN 100 THEN 0 ELSE {0} END AS CurrencyPrice,", CurrencyPriceExpression)
            sql &= String.Format(" CASE o.Discount WHEN 100 THEN 0 ELSE {0} END AS Price,", DiscountedPriceExpression)
            sql &= String.Format(" g.{0} AS DiscountedPrice,", calcPrice)
            sql &= String.Format(" g.{0} / o.CurrencyRate AS CurrencyDiscountedPrice,", calcPrice)
        Else
            Select Case config.DiscountCalculation
                Case Configuration.TDiscountMethod.PriceOutProportional
                    CurrencyPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100)) / o.CurrencyRate", calcPrice)
                    DiscountedPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100))", calcPrice)
                Case Configuration.TDiscountMethod.Classic
                    CurrencyPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100)) / o.CurrencyRate", calcPrice)
                    DiscountedPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100))", calcPrice)
                Case Else 'Withholding
                    CurrencyPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100))", calcPrice)
                    DiscountedPriceExpression = String.Format("o.{0} / (1 - (o.Discount / 100))", calcPrice)
            End Select
            sql = String.Format(" CASE o.Discount WHEN 100 THEN 0 ELSE {0} END AS CurrencyPrice,", CurrencyPriceExpression)
            sql &= String.Format(" CASE o.Discount WHEN 100 THEN 0 ELSE {0} END AS Price,", DiscountedPriceExpression)
            sql &= String.Format(" o.{0} AS DiscountedPrice,", calcPrice)
            sql &= String.Format(" o.{0} / o.CurrencyRate AS CurrencyDiscountedPrice,", calcPrice)
        End If

        ' With VAT-inclusive prices InvoicePrice is the net price PriceOut - VatOut. Otherwise it
        ' is PriceOut as stored.
        If config.VATPrice Then
            If operType = TOperType.otTransferSendOut AndAlso config.TransferPriceOut = Configuration.TTransferPrice.priceOutExt Then
                sql &= String.Format(" (g.{0} - o.VatOut) AS InvoicePrice", calcPrice)
            Else
                sql &= " (o.PriceOut - o.VatOut) AS InvoicePrice"
            End If
        Else
            If operType = TOperType.otTransferSendOut AndAlso config.TransferPriceOut = Configuration.TTransferPrice.priceOutExt Then
                sql &= String.Format(" g.{0} AS InvoicePrice", calcPrice)
            Else
                sql &= " o.PriceOut AS InvoicePrice"
            End If
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Names the operations column to price by: VatIn or PriceIn for purchase-side types, VatOut or
    ''' PriceOut otherwise. Revaluation, transfer and write-off follow their configuration settings,
    ''' and isVat chooses the VAT column over the price column.
    ''' </summary>
    Private Function GetCalculationPrice(ByVal operType As TOperType, Optional ByVal isVat As Boolean = False) As String
        Dim calculationPriceField As String

        Select Case operType
            Case TOperType.otDelivery, TOperType.otProduction, TOperType.otProductionConsigAcct, TOperType.otDeliveryBack,
                 TOperType.otOrder
                If isVat Then
                    calculationPriceField = "VatIn"
                Else
                    calculationPriceField = "PriceIn"
                End If
            Case TOperType.otRevaluation
                Select Case config.RevisionPaymentType
                    Case Configuration.TRevisionPaymentType.PriceIn
                        If isVat Then
                            calculationPriceField = "VatIn"
                        Else
                            calculationPriceField = "PriceIn"
                        End If
                    Case Else
                        If isVat Then
                            calculationPriceField = "VatOut"
                        Else
                            calculationPriceField = "PriceOut"
                        End If
                End Select
            Case TOperType.otTransferSend, TOperType.otTransferSendOut
                If config.TransferPriceOut = Configuration.TTransferPrice.priceIn Then
                    If isVat Then
                        calculationPriceField = "VatIn"
                    Else
                        calculationPriceField = "PriceIn"
                    End If
                Else
                    If isVat Then
                        calculationPriceField = "VatOut"
                    Else
                        calculationPriceField = "PriceOut"
                    End If
                End If
            Case TOperType.otGoodsWriteOff
                If config.WriteOffByPriceOut Then
                    If isVat Then
                        calculationPriceField = "VatOut"
                    Else
                        calculationPriceField = "PriceOut"
                    End If
                Else
                    If isVat Then
                        calculationPriceField = "VatIn"
                    Else
                        calculationPriceField = "PriceIn"
                    End If
                End If
            Case TOperType.otDeliveryConsig, TOperType.otDeliveryConsigAcct, TOperType.otDeliveryBackConsig,
                 TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote
                If isVat Then
                    calculationPriceField = "VatIn"
                Else
                    calculationPriceField = "PriceIn"
                End If
            Case Else
                If isVat Then
                    calculationPriceField = "VatOut"
                Else
                    calculationPriceField = "PriceOut"
                End If
        End Select

        Return calculationPriceField
    End Function

    ''' <summary>
    ''' Returns an SQL expression for OperationName. Production types label product and material
    ''' lines from resources by o.Opertype. Every other type gets a single-space literal.
    ''' </summary>
    Private Function GetOperationName(ByVal operType As TOperType) As String
        Dim sql As String
        Dim isNational As String = String.Empty

        If config.DatabaseType = TDBAccessType.OleDb Then
            isNational = "N"
        End If

        Select Case operType
            Case TOperType.otProduction
                sql = "CASE o.Opertype WHEN " & CInt(TOperType.otProductionConsigAcct) & " THEN " & isNational & "'" & Dictionary.GetResource("strProducts") & _
                "' ELSE " & isNational & "'" & Dictionary.GetResource("strMaterials") & "' END"
            Case TOperType.otProduction2
                sql = "CASE o.Opertype WHEN " & CInt(TOperType.otProductionConsigAcct2) & " THEN " & isNational & "'" & Dictionary.GetResource("strProducts") &
                "' ELSE " & isNational & "'" & Dictionary.GetResource("strMaterials") & "' END"
            Case Else
                sql = "' '"
        End Select

        Return sql
    End Function

    ''' <summary>
    ''' Returns the resource text for the document's description, or an empty string for types
    ''' without one. GetDocumentData embeds it in quotes as OperDescription.
    ''' </summary>
    Private Function GetOperDescription(ByVal operType As TOperType) As String
        Dim operDescription As String

        Select Case operType
            Case TOperType.otGivingConsig
                operDescription = Dictionary.GetResource("strRPTConsigGiveProtocol")
            Case TOperType.otGetReturnConsig
                operDescription = Dictionary.GetResource("strRPTConsigReturnProtocol")
            Case TOperType.otSale, TOperType.otDeliveryProductionFromStock
                operDescription = Dictionary.GetResource("strGoodVoucherSale")
            Case TOperType.otDelivery
                operDescription = Dictionary.GetResource("strGoodVoucherDelivery")
            Case TOperType.otRevaluation
                operDescription = Dictionary.GetResource("strRevisionProtocol")
            Case TOperType.otTransferSend, TOperType.otTransferSendOut
                operDescription = Dictionary.GetResource("strRPTGoodVoucherTransfer")
            Case TOperType.otReceivedDebitNote
                operDescription = Dictionary.GetResource("strReceivedDebitNote")
            Case TOperType.otReceivedCreditNote
                operDescription = Dictionary.GetResource("strReceivedCreditNote")

            Case TOperType.otDeliveryConsig
                operDescription = Dictionary.GetResource("strGoodVoucherConsigGiveBySupplier")
            Case TOperType.otDeliveryConsigAcct
                operDescription = Dictionary.GetResource("strGoodVoucherConsigAcctBySupplier")
            Case TOperType.otDeliveryBackConsig
                operDescription = Dictionary.GetResource("strGoodVoucherConsigReturnBySupplier")
            Case Else
                operDescription = String.Empty
        End Select

        Return operDescription
    End Function

    ''' <summary>
    ''' Normally keeps the first note of the operations. Belarus invoices other than received notes
    ''' instead get a literal "rows|quantity" text, both written in words.
    ''' </summary>
    Private Function GetNoteExpression(ByVal isInvoice As Boolean, ByVal operType As TOperType, ByVal objNumbers As Object()) As String
        Dim noteExpression As String = "MIN(o.Note) AS [Note],"

        If isInvoice AndAlso config.Country = TCountry.ctBelarus Then
            Select Case operType
                Case TOperType.otReceivedDebitNote, TOperType.otReceivedCreditNote
                Case Else
                    noteExpression = String.Format("'{0}|{1}' AS [Note],", GetInvoiceRowsCount(operType, objNumbers), GetQuantitySum(operType, objNumbers))
            End Select
        End If

        Return noteExpression
    End Function

    ''' <summary>
    ''' Counts operation lines on the accounts and writes the count in Belarusian words. The
    ''' currency ending that NumberToText adds is then swapped for a countable noun form chosen by
    ''' the count. Any failure gives a single space.
    ''' </summary>
    Private Function GetInvoiceRowsCount(ByVal operType As TOperType, ByVal objNumbers() As Object) As String
        Dim sqlStr As String
        Dim parameter As String

        Try
            sqlStr = String.Empty
            sqlStr &= " SELECT COUNT(1) FROM operations"
            If operType = TOperType.otSale Or operType = TOperType.otDeliveryProductionFromStock Then
                sqlStr &= " WHERE (OperType = " & CInt(TOperType.otSale) & " OR OperType = " & CInt(TOperType.otDeliveryProductionFromStock) & ")"
            ElseIf operType = TOperType.otDelivery Or operType = TOperType.otDeliveryConsigAcct Then
                sqlStr &= " WHERE (OperType = " & CInt(TOperType.otDelivery) & " OR OperType = " & CInt(TOperType.otDeliveryConsigAcct) & ")"
            Else
                sqlStr &= " WHERE OperType = " & CInt(operType)
            End If
            sqlStr &= " AND Acct IN (" & GetParamsStatement(objNumbers) & ")"

            Dim totalCount As Integer = CInt(dbConnection.ExecuteScalar(sqlStr, objNumbers))

            parameter = NumberToText.Convert(totalCount, TLanguage.laBelorussian, TCountry.ctBelarus)

            ' digit is 1 only for totals ending in 10 to 19 (also 110 to 119), which take one form.
            ' Otherwise the last digit decides. Example: 23 ends in 3 and takes the 2-to-4 form.
            Dim digit As Integer = (totalCount Mod 100) \ 10
            If digit = 1 Then
                parameter = parameter.Replace("рублей ровно", "мест")
            Else
                ' This is the last digit. 21 gives 1 and takes the singular form, while 25 gives 5
                ' and takes the plural form.
                Select Case totalCount - (totalCount \ 10) * 10
                    Case 1
                        parameter = parameter.Replace("дин рубль ровно", "дно место")
                    Case 2, 3, 4
                        parameter = parameter.Replace("рубля ровно", "места")
                    Case Else
                        parameter = parameter.Replace("рублей ровно", "мест")
                End Select
            End If
        Catch ex As Exception
            parameter = " "
        End Try
        Return parameter
    End Function

    ''' <summary>
    ''' Same word conversion as GetInvoiceRowsCount, applied to the summed quantity. The sum is
    ''' converted with CInt, which rounds half to even, so 2.5 becomes 2.
    ''' </summary>
    Private Function GetQuantitySum(ByVal operType As TOperType, ByVal objNumbers() As Object) As String
        Dim sqlStr As String
        Dim parameter As String
        Try
            sqlStr = String.Empty
            sqlStr &= " SELECT SUM(qtty) FROM operations"
            If operType = TOperType.otSale Or operType = TOperType.otDeliveryProductionFromStock Then
                sqlStr &= " WHERE (OperType = " & CInt(TOperType.otSale) & " OR OperType = " & CInt(TOperType.otDeliveryProductionFromStock) & ")"
            ElseIf operType = TOperType.otDelivery Or operType = TOperType.otDeliveryConsigAcct Then
                sqlStr &= " WHERE (OperType = " & CInt(TOperType.otDelivery) & " OR OperType = " & CInt(TOperType.otDeliveryConsigAcct) & ")"
            Else
                sqlStr &= " WHERE OperType = " & CInt(operType)
            End If
            sqlStr &= " AND Acct IN (" & GetParamsStatement(objNumbers) & ")"

            Dim totalCount As Integer = CInt(dbConnection.ExecuteScalar(sqlStr, objNumbers))

            parameter = NumberToText.Convert(totalCount, TLanguage.laBelorussian, TCountry.ctBelarus)

            Dim digit As Integer = (totalCount Mod 100) \ 10
            If digit = 1 Then
                parameter = parameter.Replace("рублей ровно", "позиций")
            Else
                Select Case totalCount - (totalCount \ 10) * 10
                    Case 1
                        parameter = parameter.Replace("дин рубль ровно", "дна позиция")
                    Case 2, 3, 4
                        parameter = parameter.Replace("рубля ровно", "позиции")
                    Case Else
                        parameter = parameter.Replace("рублей ровно", "позиций")
                End Select
            End If

        Catch ex As Exception
            parameter = " "
        End Try
        Return parameter
    End Function
#End Region

    ''' <summary>
    ''' Finds a display symbol for the currency with ID 1 by scanning installed cultures for a
    ''' region with the same ISO code. The first match wins. Without a match the ISO code itself is
    ''' returned.
    ''' </summary>
    Private Function GetDefaultCurrencySymbol() As String
        Dim sql As String
        Dim isoCurrencySymbol As String
        Dim regionCurrencySymbol As String
        Dim defaultCurrencySymbol As String

        sql = "SELECT [currency] FROM currencies WHERE ID = 1"
        isoCurrencySymbol = CStr(dbConnection.ExecuteScalar(sql))

        Dim cultures As CultureInfo() = CultureInfo.GetCultures(CultureTypes.InstalledWin32Cultures)
        For Each culture As CultureInfo In cultures
            ' The invariant culture (LCID &H7F) and neutral cultures are skipped, since RegionInfo
            ' needs a specific culture. Other cultures that RegionInfo rejects are ignored.
            If culture.LCID <> &H7F And Not culture.IsNeutralCulture Then
                Try
                    Dim region As New RegionInfo(culture.LCID)
                    regionCurrencySymbol = region.ISOCurrencySymbol
                    ' Regions that report BGL are compared as BGN.
                    If regionCurrencySymbol = "BGL" Then
                        regionCurrencySymbol = "BGN"
                    End If
                    If regionCurrencySymbol = isoCurrencySymbol Then
                        defaultCurrencySymbol = region.CurrencySymbol
                        Return defaultCurrencySymbol
                    End If
                Catch ex As Exception

                End Try
            End If
        Next

        defaultCurrencySymbol = isoCurrencySymbol
        Return defaultCurrencySymbol
    End Function

#Region "Methods to support Country specific changes"

    ''' <summary>Adds Company Logo column to Operation Header data table</summary>
    ''' <param name="table">Operation Header data table</param>
    Private Sub AddLogoColumn(ByRef table As DataTable)
        Dim filePath As String
        Dim image() As Byte

        Try
            ' The column is added before the logo path is checked, so the Picture column exists
            ' even when no logo is configured.
            table.Columns.Add("Picture", Type.GetType("System.Byte[]"))

            filePath = config.LogoName
            If filePath = String.Empty Then Exit Sub

            ' The whole file is read into memory as one byte array.
            Dim reader As New BinaryReader(New FileStream(filePath, FileMode.Open, FileAccess.Read))
            image = reader.ReadBytes(Convert.ToInt32(reader.BaseStream.Length))
            reader.Close()

            ' Only the first header row gets the image. A missing file, an empty table or any
            ' other failure leaves the column empty.
            table.Rows(0).Item("Picture") = image
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sums stock for the item over every store row. Any failure, such as a result that cannot be
    ''' converted, gives 0.
    ''' </summary>
    Private Function GetItemQuantityForAllLocations(ByVal itemID As Integer) As Double
        Dim sql As String
        Dim itemQtty As Double

        sql = "SELECT SUM(Qtty) FROM store WHERE GoodID = ?"

        Try
            itemQtty = CDbl(dbConnection.ExecuteScalar(sql, itemID))
        Catch ex As Exception
            itemQtty = 0.0
        End Try

        Return itemQtty
    End Function

#End Region

End Class
