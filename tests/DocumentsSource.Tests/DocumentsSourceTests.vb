Imports Telbebex.Common
Imports Telbebex.Common.CommonModule

''' <summary>One test per public call of DocumentsSource, on the warehouse of Warehouse.vb.</summary>
Public Class DocumentsSourceTests
    Implements IClassFixture(Of Warehouse)

    ''' <summary>
    ''' One fixture instance is shared by every test in this class through xUnit's class fixture, so
    ''' a test that changes its data or settings must put them back.
    ''' </summary>
    Private ReadOnly wh As Warehouse

    Public Sub New(warehouse As Warehouse)
        wh = warehouse
    End Sub

    ''' <summary>
    ''' Single fails unless the set holds exactly one header row, so each caller also checks that
    ''' the documents were merged into one header.
    ''' </summary>
    Private Shared Function Header(data As DataSet) As DataRow
        Return data.Tables("OperationHeader").Rows.Cast(Of DataRow).Single()
    End Function

    <Fact>
    Public Sub GetInvoiceDataGathersEveryDocumentOfTheInvoice()
        ' The last argument matches the partner ID the fixture gives the client's sales; sales 1
        ' and 4 are both filed under this invoice number, so both feed the one set.
        Dim data As DataSet = wh.Source().GetInvoiceData(TOperType.otSale, "0000000001", False, 2)

        ' The saved sale 1 and the group part 4 carry the invoice number.
        Assert.Equal({"MyCompany", "Partner", "OperationHeader", "Payment", "VatGroups", "Configuration", "OperationDetails"},
                     data.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.Equal("My Shop Ltd", data.Tables("MyCompany").Rows(0)("Company"))
        Assert.Equal("Client Ltd", data.Tables("Partner").Rows(0)("Company"))
        Dim row As DataRow = Header(data)
        Assert.Equal("Sale", row("OperationName"))
        ' Both documents under the number are listed in acct order, each with its invoice date.
        Assert.Equal("1 / 01.12.2026, 4 / 01.12.2026", row("ReceiptsInfo"))
        ' Sale 1 gives 3 × (10 + 2) + 1 × (25 + 2.25) = 63.25 and sale 4 gives 1 × (10 + 2) = 12,
        ' so the total is 75.25. The VAT is 6 + 2.25 + 2 = 10.25, the amount written at
        ' VATToWords.
        Assert.Equal(75.25, CDbl(row("Total")))
        Assert.Equal("Седемдесет и пет лева и 25 ст.", row("ToWords"))
        Assert.Equal("Seventy-five pounds and 25 pence", row("ToWordsEnglish"))
        Assert.Equal("Десет лева и 25 ст.", row("VATToWords"))
        ' Detail rows keep document order: the two lines of sale 1 (goods 2, then 3), then the one
        ' line of sale 4.
        Assert.Equal({"G2", "G3", "G2"}, data.Tables("OperationDetails").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("GoodsCode"))))
        ' The two goods sit in different VAT groups (TaxGroup 1 and 2), so two groups appear even
        ' though good 2 is sold twice.
        Assert.Equal(2, data.Tables("VatGroups").Rows.Count)
        ' The payment type comes from the documents' PaymentType, which is 1 for both sales.
        Assert.Equal("Cash", data.Tables("Payment").Rows(0)("PaymentType"))
    End Sub

    <Fact>
    Public Sub GetReceivedInvoiceDataReadsTheSuppliersInvoice()
        ' R-100 is delivery 1: 10 pieces at 6 plus 1.2 VAT each, so 10 × 7.2 = 72 with 12 of VAT.
        Dim data As DataSet = wh.Source().GetReceivedInvoiceData(TOperType.otDelivery, "R-100", 2, False)

        Dim row As DataRow = Header(data)
        Assert.Equal("R-100", row("InvoiceNo"))
        Assert.Equal(72.0, CDbl(row("Total")))
        Assert.Equal("Дванадесет лева и 00 ст.", row("VATToWords"))
        Assert.Equal("Good Voucher Delivery", row("OperDescription"))
        Assert.Equal(10.0, CDbl(data.Tables("OperationDetails").Rows.Cast(Of DataRow).Single()("Qtty")))
        ' The same number from another partner is not its invoice.
        Assert.Equal(0, wh.Source().GetReceivedInvoiceData(TOperType.otDelivery, "R-100", 3, False).Tables("OperationHeader").Rows.Count)
        ' A received invoice of two lines is one document.
        data = wh.Source().GetReceivedInvoiceData(TOperType.otDelivery, "R-200", 2, False)
        ' R-200 is delivery 2, whose two operation lines share one document, so only acct 2 is
        ' listed.
        Assert.Equal("2 / 01.12.2026", Header(data)("ReceiptsInfo"))
        Assert.Equal(2, data.Tables("OperationDetails").Rows.Count)
    End Sub

    <Fact>
    Public Sub GetReceiptDataIsTheVoucherOfOneOperation()
        ' Sale 1 alone: its two lines come to 36 + 27.25 = 63.25, without sale 4 that shares its
        ' invoice.
        Dim data As DataSet = wh.Source().GetReceiptData(TOperType.otSale, 1)

        Dim row As DataRow = Header(data)
        Assert.Equal(1, CInt(row("ReceiptNo")))
        Assert.Equal(63.25, CDbl(row("Total")))
        Assert.Equal("Good Voucher Sale", row("OperDescription"))
        Assert.Equal(2, data.Tables("OperationDetails").Rows.Count)
        ' The header carries a Picture column for the report even though the fixture sets no
        ' picture.
        Assert.True(data.Tables("OperationHeader").Columns.Contains("Picture"))
    End Sub

    <Fact>
    Public Sub GetPaymentDataTakesThePaidAmount()
        ' The third argument is the amount paid now; it is formatted and written in words from
        ' this value, not from the stored payments.
        Dim payment As DataRow = wh.Source().GetPaymentData(TOperType.otSale, 1, 20).Tables("Payment").Rows(0)

        Assert.Equal("20.00", payment("PaidAmount"))
        Assert.Equal("Двадесет лева и 00 ст.", payment("PaidAmountToWords"))
        ' The partner's advance balance is the 100 of the advance-payment row (OperType 25) in the
        ' payments table.
        Assert.Equal("100.00", payment("PartnerAdvanceBalance"))
        ' Trim makes the check independent of any padding around the formatted due date.
        Assert.Equal("01.12.2026", CStr(payment("DueDate")).Trim())
    End Sub

    <Fact>
    Public Sub GetAdvancePaymentDataSumsThePayments()
        ' Acct 1 of the advance operations, which has the single payment of 100.
        Dim data As DataSet = wh.Source().GetAdvancePaymentData(1)

        Assert.Equal("Client Ltd", data.Tables("Partner").Rows(0)("Company"))
        Assert.Equal("01.12.2026", CStr(Header(data)("ReceiptDate")).Trim())
        Assert.Equal("100.00", data.Tables("Payment").Rows(0)("PaidAmount"))
    End Sub

    <Fact>
    Public Sub GetChangePricesDataListsTheOldAndNewPrices()
        ' Goods 2 and 3 are the two goods the fixture adds; the grid has the columns the price
        ' change reads.
        Dim grid As DataSet = wh.Db.ExecuteDataset("SELECT ID, Code, Name, TaxGroup, PriceOut1, PriceOut2, PriceOut3, PriceOut4, PriceOut5," &
                                                   " PriceOut6, PriceOut7, PriceOut8, PriceOut9, PriceOut10 FROM goods WHERE ID IN (2, 3) ORDER BY ID")
        ' Only the first good's second price is edited, from the stored 10 to 11, so SelectedPrice
        ' shows the grid value and OldSelectedPrice the database value.
        grid.Tables(0).Rows(0)("PriceOut2") = 11.0

        Dim data As ChangePricesDataSet = CType(wh.Source().GetChangePricesData(grid), ChangePricesDataSet)

        Assert.Equal("My Shop Ltd", data.MyCompany(0).CompanyName)
        Dim tea As ChangePricesDataSet.ItemPricesRow = data.ItemPrices(0)
        Assert.Equal("Tea", tea.Name)
        Assert.Equal(11.0, tea.SelectedPrice)
        Assert.Equal(10.0, tea.OldSelectedPrice)
        Assert.Equal(12.0, tea.OldPriceOut1)
        ' Qtty comes from the store row for good 2, which holds 5.
        Assert.Equal(5D, tea.Qtty)
        Assert.Equal(2, data.ItemPrices.Rows.Count)
    End Sub

    <Fact>
    Public Sub GetRevaluationPrintDataSetPreviewsTheNewPrices()
        ' The fixture puts both goods in group 1, so this group selects both.
        Dim group As New TGroupResult With {.ID = 1, .Code = "-1"}
        ' MulPerc by 10 on PriceOut2 gives 10 × 1.10 = 11 and 25 × 1.10 = 27.5. The preview puts
        ' the new prices in the OldPriceOut2 column and keeps the stored ones in SelectedPrice.
        Dim data As ChangePricesDataSet = CType(wh.Source().GetRevaluationPrintDataSet("PriceOut2", "PriceOut2", TRevaluation.MulPerc, 10, group, False, 0), ChangePricesDataSet)

        Assert.Equal("My Shop Ltd", data.MyCompany(0).CompanyName)
        ' The rows are sorted by code so the assertions do not depend on the order the rows are
        ' returned in.
        Dim rows = data.ItemPrices.Rows.Cast(Of ChangePricesDataSet.ItemPricesRow)().OrderBy(Function(r) r.Code).ToList()
        Assert.Equal({"G2", "G3"}, rows.Select(Function(r) r.Code))
        Assert.Equal({11.0, 27.5}, rows.Select(Function(r) r.OldPriceOut2))
        Assert.Equal({10.0, 25.0}, rows.Select(Function(r) r.SelectedPrice))
        ' PriceOut1 is neither source nor target here, so it stays at its stored 12 and 30.
        Assert.Equal({12.0, 30.0}, rows.Select(Function(r) r.OldPriceOut1))
        ' One good only.
        Assert.Single(wh.Source().GetRevaluationPrintDataSet("PriceOut1", "PriceOut1", TRevaluation.AddAtFixedAmount, 1, group, False, 3).Tables("ItemPrices").Rows)
    End Sub

End Class
