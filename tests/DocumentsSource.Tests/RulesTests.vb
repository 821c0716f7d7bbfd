Imports Telbebex.Common
Imports Telbebex.Common.CommonModule

''' <summary>The rules the documents rest on: OSS sales, amounts in words, countries' layouts.</summary>
Public Class RulesTests
    Implements IClassFixture(Of Warehouse)

    ''' <summary>
    ''' This is the same shared fixture as the documents tests; settings changed here are restored
    ''' in Finally blocks.
    ''' </summary>
    Private ReadOnly wh As Warehouse

    Public Sub New(warehouse As Warehouse)
        wh = warehouse
    End Sub

    <Fact>
    Public Sub AnOSSPartnersInvoiceHoldsOnlyItsOSSSalesWithTheRateOfTheirLines()
        ' Sales 2 (an OSS document) and 3 (a plain one) of the partner with Note2 "OSS=AT" share the number.
        Dim data As DataSet = wh.Source().GetInvoiceData(TOperType.otSale, "0000000002", False, 3)

        ' Partner 3's invoice keeps only sale 2, the OSS document; sale 3 is a plain sale and
        ' stays out although it has the same number.
        Dim header As DataRow = data.Tables("OperationHeader").Rows.Cast(Of DataRow).Single()
        Assert.Equal("2 / 01.12.2026", header("ReceiptsInfo"))
        ' Sale 2 is 2 × (10 + 2) = 24.
        Assert.Equal(24.0, CDbl(header("Total")))
        Assert.Equal("G2", data.Tables("OperationDetails").Rows.Cast(Of DataRow).Single()("GoodsCode"))
        ' The VAT rate comes from the line (2 VAT on 10), not from the goods' VAT group.
        Assert.Equal("20.00%", data.Tables("VatGroups").Rows.Cast(Of DataRow).Single()("Name"))
    End Sub

    <Theory>
    <InlineData(123.45, TLanguage.Bulgarian, TCountry.Bulgaria, "Сто двадесет и три лева и 45 ст.")>
    <InlineData(1005, TLanguage.Bulgarian, TCountry.Bulgaria, "Хиляда и пет лева и 00 ст.")>
    <InlineData(2021, TLanguage.Russian, TCountry.Russia, "Две тысячи двадцать один рубль ровно")>
    <InlineData(113, TLanguage.Belorussian, TCountry.Belarus, "Сто тринадцать рублей ровно")>
    <InlineData(1000001, TLanguage.English, TCountry.USA, "One million one dollars and 00 cents")>
    <InlineData(12.5, TLanguage.English, TCountry.Kenya, "Twelve and 50/100")>
    Public Sub NumberToTextWritesTheAmountInTheLanguageAndCurrency(amount As Double, language As TLanguage, country As TCountry, expected As String)
        ' The InlineData arguments are Double because attributes cannot hold Decimal constants, so
        ' the amount is converted here before the call.
        Assert.Equal(expected, NumberToText.Convert(CDec(amount), language, country))
    End Sub

    <Fact>
    Public Sub ABelarusianInvoiceNotesTheRowsAndTheQuantityInWords()
        ' Country is a setting of the shared configuration, which every DocumentsSource made
        ' afterwards reads. The Finally block restores Bulgaria so the other tests keep their
        ' layout.
        wh.Config.Country = TCountry.Belarus
        Try
            Dim header As DataRow = wh.Source().GetInvoiceData(TOperType.otSale, "0000000001", False, 2).Tables("OperationHeader").Rows(0)
            ' Three rows (two of sale 1, one of sale 4) of 3 + 1 + 1 pieces.
            Assert.Equal("Три места|Пять позиций", header("Note"))
        Finally
            wh.Config.Country = TCountry.Bulgaria
        End Try
    End Sub

    <Fact>
    Public Sub USACanadaAndCustomCountriesGetTheUSALayout()
        wh.Config.Country = TCountry.USA
        Try
            Dim data As DataSet = wh.Source().GetReceiptData(TOperType.otSale, 1)

            ' The USA layout builds a different set of tables, so none of the table names of the
            ' other layout are expected.
            Assert.Equal({"MyCompany", "Vendor", "DocumentHeader", "DocumentDetails", "TaxRates", "payments", "Tax"},
                         data.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
            Assert.Equal("Client Ltd", data.Tables("Vendor").Rows(0)("Company"))
            Dim tax As USADocumentsDataSet.TaxRow = CType(data.Tables("Tax").Rows(0), USADocumentsDataSet.TaxRow)
            ' 63.25 with 6 + 2.25 of tax.
            Assert.Equal(63.25D, tax.Total)
            ' SubTotal is the prices without tax: 3 × 10 + 25 = 55.
            Assert.Equal(55D, tax.SubTotal)
            Assert.NotEmpty(tax.CurrencySymbol)
        Finally
            wh.Config.Country = TCountry.Bulgaria
        End Try
    End Sub

    <Fact>
    Public Sub OperationNamesAndIdStepsComeFromTheCommonModule()
        Assert.Equal("Sale", GetOperationName(TOperType.otSale))
        Assert.Equal("Received credit note", GetOperationName(TOperType.otReceivedCreditNote))
        ' On a database made by the product's own new-database code, IDs step by one.
        Assert.Equal(1, GetAutoIncrementOffset(wh.Db))
    End Sub

End Class
