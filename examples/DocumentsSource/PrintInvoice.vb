Imports Telbebex.Common.CommonModule
Imports Telbebex.Setup

''' <summary>
''' Writes the DataSet of a sale invoice (DocumentsSource.GetInvoiceData) as XML to stdout, from the
''' warehouse that Warehouse Pro's settings (App.config in $TELBEBEX_DATA) name.
''' Usage: mono PrintInvoice.exe [invoice number, 0000000001 if none]
''' </summary>
Module PrintInvoice

    Sub Main(args As String())
        Dim invoiceNumber As String = If(args.Length > 0, args(0), "0000000001")
        Dim config As New Configuration()
        Using db As Telbebex.Data.Database = DatabaseFactory.OpenDatabase(config)
            config.Load(db)
            Dim partnerID As Object = db.ExecuteScalar("SELECT MIN(o.PartnerID) FROM documents d, operations o" &
                                                       " WHERE o.OperType = d.OperType AND o.Acct = d.Acct AND d.InvoiceNumber = ?", invoiceNumber)
            Dim invoice As DataSet = New DocumentsSource(db, config).GetInvoiceData(TOperType.otSale, invoiceNumber, False, CLng(If(IsDBNull(partnerID), 0, partnerID)))
            invoice.WriteXml(Console.Out)
        End Using
    End Sub

End Module
