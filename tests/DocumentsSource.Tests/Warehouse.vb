Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup

''' <summary>
''' A new MS SQL warehouse database (the stand-in on the test MariaDB) made by the product's own
''' new-database code, with a few operations and documents: an invoiced sale of two goods to
''' Client Ltd (invoice 0000000001, two documents), deliveries from it (received invoices R-100 and
''' R-200, the latter of two lines), an OSS partner's OSS and plain sales under one invoice number,
''' an advance payment and stock.
''' </summary>
Public Class Warehouse
    Implements IDisposable

    ''' <summary>
    ''' The server can be given by the environment variable; otherwise the built-in default server
    ''' string is used.
    ''' </summary>
    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    ''' <summary>
    ''' Every operation, document and payment is dated with this one day, which is why the expected
    ''' date strings in the tests are fixed.
    ''' </summary>
    Public Shared ReadOnly Day As New DateTime(2026, 12, 1)
    ''' <summary>
    ''' A random suffix gives each fixture its own database, so test classes running at the same
    ''' time do not meet; Dispose drops the database by this name.
    ''' </summary>
    Public ReadOnly Name As String = "docs_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Public ReadOnly Config As Configuration
    Public ReadOnly Db As Database

    Public Sub New()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "whpro-docs-" & Guid.NewGuid().ToString("N"))).FullName
        Environment.SetEnvironmentVariable("TELBEBEX_DATA", folder)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Config = New Configuration(Path.Combine(folder, "App.config")) With {
            .DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Name,
            .Country = TCountry.Bulgaria, .Language = TLanguage.Bulgarian}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            ' The warehouse database is made by the same code the product uses, so its default
            ' rows are in place before the test rows are added.
            Config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex")
        End Using
        Db = DatabaseFactory.OpenDatabase(Config)
        Db.ExecuteNonQuery("UPDATE registration SET Company = ?, TaxNo = ?, City = ? WHERE ID = 1", "My Shop Ltd", "BG200000001", "Sofia")
        ' The tests address these two as partners 2 and 3; Note2 "OSS=AT" marks the second as an
        ' OSS partner.
        Db.ExecuteNonQuery("INSERT INTO partners (Company, Company2, TaxNo, Note2) VALUES ('Client Ltd', 'Client Ltd', 'BG123456789', ''), ('Wien Kunde', 'Wien Kunde', '', 'OSS=AT')")
        ' The tests address these as goods 2 and 3, in VAT groups 1 and 2 and both in goods group
        ' 1.
        Db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, Measure1, PriceIn, PriceOut1, PriceOut2, TaxGroup, GroupID) VALUES " &
                           "('G2', 'Tea', 'Tea', 'pcs', 6, 12, 10, 1, 1), ('G3', 'Book', 'Book', 'pcs', 20, 30, 25, 2, 1)")
        ' Stock is 5 and 4 in object 1, lot 1; the 5 is the Qtty expected by the price-change
        ' test.
        Db.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (1, 2, 1, 5), (1, 3, 1, 4)")
        ' Sale 1 (two lines) and sale 4 are one invoice; sale 2 is the OSS partner's OSS sale, sale 3
        ' its plain sale under the same invoice number; deliveries 1 and 2 from Client Ltd.
        AddOperation(2, 1, 2, 2, 3, -1, 6, 10, 2)
        ' The arguments run: oper type, acct, good, partner, quantity, sign, price in, price out,
        ' VAT out. Sales carry sign -1 and deliveries 1.
        AddOperation(2, 1, 3, 2, 1, -1, 20, 25, 2.25)
        AddOperation(2, 4, 2, 2, 1, -1, 6, 10, 2)
        AddOperation(2, 2, 2, 3, 2, -1, 6, 10, 2)
        AddOperation(2, 3, 3, 3, 1, -1, 20, 25, 2.25)
        ' Deliveries are booked at their purchase price, so price in equals price out and VAT in
        ' equals VAT out.
        AddOperation(1, 1, 2, 2, 10, 1, 6, 6, 1.2, vatIn:=1.2)
        AddOperation(1, 2, 2, 2, 1, 1, 6, 6, 1.2, vatIn:=1.2)
        AddOperation(1, 2, 3, 2, 1, 1, 20, 20, 4, vatIn:=4)
        ' An advance operation of acct 1 with no goods, the owner of the advance payment of 100
        ' below.
        AddOperation(25, 1, 0, 2, 0, 1, 0, 0, 0)
        ' A document ties an oper type and acct to an invoice number. Sale 4 is a group part under
        ' the same number, so it is gathered with sale 1.
        AddDocument(2, 1, "0000000001", TOperStatus.osSaved, 1)
        AddDocument(2, 4, "0000000001", TOperStatus.osGroupPart, 1)
        ' The fifth argument is an Integer, so both operation statuses and document types can be
        ' passed; sale 2 is marked as an OSS document.
        AddDocument(2, 2, "0000000002", TDocumentType.dtOSS, 3)
        AddDocument(2, 3, "0000000002", TOperStatus.osSaved, 1)
        AddDocument(1, 1, "R-100", TOperStatus.osSaved, 2)
        AddDocument(1, 2, "R-200", TOperStatus.osSaved, 2)
        ' Sale 1 gets a payment of 58.5 and one of 40 with opposite Mode and Sign, and advance
        ' acct 1 gets 100; each row uses the same day as its start and end date.
        Db.ExecuteNonQuery("INSERT INTO payments (OperType, Acct, PartnerID, ObjectID, UserID, Qtty, Mode, Sign, Type, Date, EndDate) VALUES " &
                           "(2, 1, 2, 1, 1, 58.5, -1, -1, 1, ?, ?), (2, 1, 2, 1, 1, 40, 1, 1, 1, ?, ?), (25, 1, 2, 1, 1, 100, 1, 1, 1, ?, ?)",
                           Day, Day, Day, Day, Day, Day)
        ' Config is loaded last, after the registration and rows exist, so the settings kept in
        ' the database are read into it.
        Config.Load(Db)
    End Sub

    ''' <summary>
    ''' Object, operator, currency, currency rate and lot are fixed at 1 for every row.
    ''' </summary>
    Private Sub AddOperation(operType As Integer, acct As Integer, goodID As Integer, partnerID As Integer, qtty As Double, sign As Integer,
                             priceIn As Double, priceOut As Double, vatOut As Double, Optional vatIn As Double = 0)
        Db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VatIn, VatOut, CurrencyID, CurrencyRate, LotID, Date, UserRealTime)" &
                           " VALUES (?, ?, ?, ?, 1, 1, ?, ?, ?, ?, ?, ?, 1, 1, 1, ?, ?)", operType, acct, goodID, partnerID, qtty, sign, priceIn, priceOut, vatIn, vatOut, Day, Day)
    End Sub

    Private Sub AddDocument(operType As Integer, acct As Integer, invoiceNumber As String, documentType As Integer, paymentType As Integer)
        Db.ExecuteNonQuery("INSERT INTO documents (Acct, OperType, InvoiceNumber, InvoiceDate, TaxDate, DocumentType, PaymentType, Place) VALUES (?, ?, ?, ?, ?, ?, ?, 'Sofia')",
                           acct, operType, invoiceNumber, Day, Day, documentType, paymentType)
    End Sub

    ''' <summary>
    ''' Each call makes a new source over the shared Db and Config, so a changed Config.Country
    ''' reaches the next call.
    ''' </summary>
    Public Function Source() As DocumentsSource
        Return New DocumentsSource(Db, Config)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The fixture's own connection is closed before its database is dropped through a fresh
        ' server connection.
        Db.Dispose()
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MYSQL)
            server.ExecuteNonQuery("Direct DROP DATABASE " & Name)
        End Using
    End Sub
End Class
