' Sets up country- and method-specific defaults in a template database. NewbaseLotsMethod acts
' only when the work method node is 2 or higher: it empties the store table and writes that method
' into the configuration table. SetVATGroupsByCountry_MSAccess branches on Country. It rewrites
' the starter currency and VAT group rows with ID 1 and appends further VAT groups.
' GetTemplateDatabaseName chooses which template .dat file to use, preferring a culture-specific
' file. The two seeding methods write through the Database they are given, while the name lookup
' reads only ApplicationPath and the culture abbreviation.
Imports Telbebex.Common.CommonModule
Imports Telbebex.Common
Imports Telbebex.Data
Imports Microsoft.Win32
Imports System.IO

Namespace Setup
Partial Public Class Configuration

#Region "Store Places"
    ''' <summary>
    ''' Writes to the Database passed in, but decides whether to act from the configuration node,
    ''' not from anything stored in db.
    ''' </summary>
    Public Sub NewbaseLotsMethod(ByVal db As Database)
        ' CInt converts the node value, so a non-numeric value throws here before anything is
        ' deleted. A value of 0 or 1 skips both the DELETE and the INSERT, so the store rows stay
        ' and no work-method row is added.
        If CInt(GetNode(cfgItem.WorkMethod)) >= 2 Then
            ' execute delete for new base.dat for not create engine for delete FIFO\LIFO lots
            db.ExecuteNonQuerySpecial("DELETE FROM store")

            ' The three ? markers are filled in order by the arguments after the query: the key,
            ' then the value, then the user column.
            Dim qry As String = "  INSERT INTO configuration ([Key], [Value], UserID) VALUES (?, ?, ?)"
            ' The key is CFGKeyName followed by the node's Index, so an Index of 7 gives
            ' CFGKeyName & "7". The value stored is the same integer tested above: a node reading
            ' "3" stores 3. No existing row with this key is looked for first, so each call adds a
            ' row.
            db.ExecuteNonQuery(qry, (CFGKeyName & cfgItem.WorkMethod.Index).ToString, CInt(GetNode(cfgItem.WorkMethod)), -1)
        End If
    End Sub

#End Region

#Region "VATGroups"
    ''' <summary>
    ''' Every branch changes only row ID 1 of currencies and vatgroups by UPDATE, and adds further
    ''' groups by INSERT without giving an ID. The template must therefore still hold its starter
    ''' rows. Each run appends the inserted groups again. A Country with no matching Case falls
    ''' through the Select and leaves the database untouched.
    ''' </summary>
    Public Sub SetVATGroupsByCountry_MSAccess(ByVal dbApplication As Database)
        Select Case Country
            Case TCountry.Ukraine
                ' Ukraine and Moldova change only the currency row, so VAT group row 1 keeps
                ' whatever the template holds.
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "UAH", "Гри́вна")
            Case TCountry.Romania
                ' Row 1 of the template becomes group "A" at 18. The following INSERT adds "B" at
                ' 5, leaving its ID to the table.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 18.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 5.0)
            Case TCountry.Moldova
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "MDL", "Молдавский лей")
            Case TCountry.Canada
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "CAD", "Canadian Dollar")
                ' Canada sets a single group at 6.25 and adds no others.
                dbApplication.ExecuteNonQuery("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 6.25)
            Case TCountry.Armenia
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "AMD", "Հայկական Դրամ")
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 20)
                ' A zero rate still becomes its own group, so Armenia ends with "A" at 20 and "B"
                ' at 0.
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 0)
            Case TCountry.Georgia
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "GEL", "ლარი")
                ' Georgia starts its codes at "0", so its three groups carry codes 0, 1 and 2 and
                ' Georgian names instead of letters. Only the first has a nonzero rate (18).
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "0", "ჩვეულებრივი", 18)
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "1", "ნულოვანი", 0)
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "დაუბეგრავი", 0)
            Case TCountry.Mexico
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "MXN", "Peso")
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 16)
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 11)
                ' The added rows get codes "2" and "3".
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 0)
            Case TCountry.Portugal
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "EUR", "Euro")
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 18)
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 8)
                ' As for Mexico, the second and third groups get codes "2" and "3".
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 4)
            Case TCountry.Germany
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "EUR", "Euro")
                ' Germany gets the EUR currency and one group at 21, with no extra groups
                ' inserted.
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 21)
            ' Greece leaves the currency alone and rewrites IDs 1 to 4 rather than inserting. The
            ' template must already hold four VAT groups, or the later updates silently do
            ' nothing.
            Case TCountry.Greece
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 24)
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 2", "2", "B", 13)
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 3", "3", "Γ", 6)
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 4", "4", "Δ", 36)
            Case TCountry.UK
                ' The UK gets three groups (20, 5 and 0), then the currency. The VAT and currency
                ' statements touch different tables, so their order between each other does not
                ' matter.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 20.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 5.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "GBP", "British Pound")
            Case TCountry.UAE
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 5.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "AED", "Arab Emirates Dirham")
            Case TCountry.Kazakhstan
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 12.0)
                ' Kazakhstan only changes row 1, to 12, and swaps the currency; no further groups
                ' are added.
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "KZT", "Казахстанский тенге")
            Case TCountry.Philippines
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "USD", "US Dollar")
                dbApplication.ExecuteNonQuery("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 6.25)
                ' Besides currency and VAT, this branch rewrites the English captions of five
                ' operationtype rows picked by fixed ID. If the template's IDs differ, these
                ' UPDATEs change nothing and raise no error.
                dbApplication.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Purchase Order' WHERE ID = 12")
                dbApplication.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Quote' WHERE ID = 13")
                dbApplication.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Invoice' WHERE ID = 14")
                dbApplication.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Client Order' WHERE ID = 19")
                dbApplication.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Return' WHERE ID = 34")
                ' The new payment type row carries PaymentMethod 4. Like the caption updates, it
                ' puts its literals straight into the SQL instead of passing ? parameters.
                dbApplication.ExecuteNonQuerySpecial("INSERT INTO paymenttypes ([Name],PaymentMethod) VALUES ('Invoice',4)")
            Case TCountry.SaudiArabia
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "SAR", "Saudi Riyal")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 15.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 0.0)
            Case TCountry.Oman
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "OMR", "Omani Rial")
                ' Oman, Cuba, Kuwait, Bahrain and Afghanistan set row 1 to a 0 rate and add no
                ' groups, so every item starts untaxed until a group is edited.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
            Case TCountry.Cuba
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "CUC", "Cuban Convertible Peso")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
            Case TCountry.Ireland
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "EUR", "Euro")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 24.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 14.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 10.0)
            Case TCountry.Belarus
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "BYN", "Белору́сский рубль")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 20.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 10.0)
                ' The third Belarus rate is fractional (9.09), so it is kept only as far as the
                ' VATValue column holds decimals.
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 9.09)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "4", "D", 0.0)
            Case TCountry.Kyrgyzstan
                ' Kyrgyzstan names its groups in words rather than letters: row 1 at 12, then
                ' inserted groups at 1, 2 and 0.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "Основная группа НДС", 12.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "НСП налог с продаж", 1.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "НСП налог с услуга", 2.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "4", "НДС не облагается", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "KGS", "Кыргызский сом")
            Case TCountry.Uzbekistan
                ' The group names follow the Cyrillic sequence А, Б, В rather than Latin letters,
                ' with rates 20, 10 and 5.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "А", 20.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "Б", 10.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "В", 5.0)
                dbApplication.ExecuteNonQuery("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "UZS", "Узбекский сум")
            Case TCountry.Turkmenistan
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "TMT", "Turkmenistani Manat")
                ' Row 1 becomes the 0 rate and the 15 rate is the inserted group "B", the reverse
                ' of most branches here.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 15.0)
            Case TCountry.Afghanistan
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "USD", "US Dollar")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
            Case TCountry.Kuwait
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "KWD", "Kuwaiti dinar")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
            Case TCountry.Bahrain
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "BHD", "Bahraini dinar")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 0.0)
            Case TCountry.Nigeria
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "NGN", "Nigerian naira")
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 5.0)

            ' Kenya ends with six groups: row 1 at 16, three zero-rate groups B to D, then
            ' Catering Levy at 2 and Service Charge at 10. The last two are stored as ordinary VAT
            ' groups.
            Case TCountry.Kenya
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 16.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "4", "D", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "5", "Catering Levy", 2.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "6", "Service Charge", 10.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "Ksh", "Kenyan Shilling")
            Case TCountry.Uganda
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 18.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "UGX", "Uganda Shilling")
            Case TCountry.Malawi
                ' Malawi names its two groups in words, a 16.5 standard group in row 1 and an
                ' inserted 0 group.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "Standard group", 16.5)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "No VAT", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "MWK", "Malawi kwacha")
            Case TCountry.Rwanda
                ' Rwanda uses the same six-group layout as Kenya. Row 1, however, becomes the
                ' zero-rate "A-EX", and the 18 rate moves to the inserted code "2".
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A-EX", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 18.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "4", "D", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "5", "Catering Levy", 2.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "6", "Service Charge", 10.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "RWF", "Rwandan Franc")
            Case TCountry.Tanzania
                ' Tanzania's third group uses the letter "E", not "C", so its codes 1 to 3 map to
                ' names A, B and E.
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 16.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 0.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "E", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "TZS", "Tanzanian shilling")
            Case TCountry.SouthAfrica
                dbApplication.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1", "ZAR", "South African Rand")
                dbApplication.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 15)
            ' The Series case uses the UK's three rates (20, 5 and 0) but sets the currency to EUR
            ' instead of GBP.
            Case TCountry.Series
                dbApplication.ExecuteNonQuery("UPDATE `vatgroups` SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", "1", "A", 20.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "2", "B", 5.0)
                dbApplication.ExecuteNonQuery("INSERT INTO `vatgroups` (Code, Name, VATValue) VALUES (?, ?, ?)", "3", "C", 0.0)
                dbApplication.ExecuteNonQuery("UPDATE `currencies` SET [Currency] = ?, [Description] = ? WHERE ID = 1", "EUR", "Euro")
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Returns a full path to a template .dat file, or a bare file name when building the path
    ''' throws.
    ''' </summary>
    Public Function GetTemplateDatabaseName() As String
        Try
            ' With an abbreviation of "ro", this candidate is ApplicationPath joined with
            ' "newbase_ro.dat". The culture-specific file wins whenever it exists.
            Dim tempFileName As String = Path.Combine(ApplicationPath, "newbase_" & CultureAbbreviation(True) & ".dat")
            ' The fallback to the generic newbase.dat in the same folder is not itself checked for
            ' existence, so a caller can still get a path to a missing file.
            If Not File.Exists(tempFileName) Then
                tempFileName = Path.Combine(ApplicationPath, "newbase.dat")
            End If
            Return tempFileName
        Catch ex As Exception
            ' Any exception along the way, such as Path.Combine rejecting a null or malformed
            ' ApplicationPath, yields this relative name. It then resolves against the process's
            ' current directory, not ApplicationPath.
            Return "newbase.dat"
        End Try
    End Function

End Class
End Namespace
