' Builds and seeds a new server database by filling a resource SQL template, running it piece by
' piece, and then writing per-country tax groups and currency rows. CreateServerDatabase picks
' either a MySQL or an MS SQL Server template from RM. It fills that template's numbered
' placeholders with the new database name, default names read from Dictionary, and engine options,
' then splits the text on semicolons and runs each piece through a Database connection while
' reporting progress with SetMDIPercent. Country and Language come from outside the method, so
' they decide both the localized texts and the rows written. The same connection is finally handed
' to NewbaseLotsMethod.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Resources


Namespace Setup
Partial Public Class Configuration

#Region " Create MS SQL Server Database "

  ''' <summary>
  ''' The connection is opened on dbServer.DatabaseName with dbServer's credentials, so
  ''' NewDatabaseName reaches the server only as placeholder {0} inside the template text. dbType
  ''' selects the template and the collation or engine options. Any other access type leaves the
  ''' method without touching the server.
  ''' </summary>
  Sub CreateServerDatabase(ByVal dbServer As Database, ByVal dbType As TDBAccessType,
                           ByVal NewDatabaseName As String, ByVal databasePassword As String)

    ' Holds the pieces of the filled template after splitting on separator. Each non-final piece
    ' is sent to the server as one statement.
    Dim sNewDatabaseQueries() As String
    ' Reused throughout: first as the String.Format argument list for the template, later as the
    ' positional values bound to the "?" markers of each country statement.
    Dim objQueries() As Object
    Dim strQueries As String = String.Empty
    Dim engine As String = String.Empty
    ' A single semicolon is the statement boundary. A statement that needs a literal semicolon
    ' must write it as the {execute} marker, which is swapped back after splitting.
    Dim separator() As Char = {";"c}
    ' Assigned in both template branches and used for every later statement, so it must be created
    ' before the split and execute loop. The Case Else branch exits before it is ever used.
    Dim newconnection As Database
    ' This is the thread's current UI culture, not the previous Dictionary.Culture. At the end it
    ' is assigned to Dictionary.Culture whatever that held before this call.
    Dim savedLanguage As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
    ' This must run before any Dictionary.GetResource call below, because every localized default
    ' name put into the template is read under whatever culture is set here. Countries not listed
    ' keep the current Dictionary.Culture.
    Select Case Country
      Case TCountry.SaudiArabia
        Dictionary.Culture = New Globalization.CultureInfo("ar-DZ")  'arabeski text
      Case TCountry.Turkmenistan
        Dictionary.Culture = New Globalization.CultureInfo("tk-TM")
      Case TCountry.Universal
        Dictionary.Culture = New Globalization.CultureInfo("en-US")
      Case TCountry.Kuwait
        Dictionary.Culture = New Globalization.CultureInfo("ar-KW")
      ' Bahrain is given the same culture as Kuwait, so both read identical resource texts.
      Case TCountry.Bahrain
        Dictionary.Culture = New Globalization.CultureInfo("ar-KW")
    End Select

    ' Files and Access both lead to the MS SQL Server template. MySQL uses its own template, whose
    ' placeholder numbering is shifted by the extra engine value.
    Select Case dbType
      Case TDBAccessType.MySQL
        ' Sent as placeholder {10} in the MySQL template, between the service group name and the
        ' base VAT group values.
        engine = "InnoDB"
        ' The database type passed here must match the template chosen in this branch, since the
        ' same connection runs every statement below.
        newconnection = New Database(dbServer.ServerName, dbServer.UserName, dbServer.UserPassword,
                                     dbServer.DatabaseName, Database.DatabaseTypes.dbMySQL)
        ' Positions map to template placeholders: {0} database name; {1} through {9} service
        ' currency, goods, measure, object, partner, registration, user and group names; {10}
        ' engine; {11} and {12} base VAT group name and value; {13} through {21} the nine payment
        ' types; {22} "utf8". Inserting or removing an entry shifts every later index and must be
        ' matched in strNewMySQLDatabase.
        objQueries = {NewDatabaseName, _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceCurrencyAbbrev"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceCurrencyDescription"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceGoodName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strMeasureName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceObject"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServicePartner"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceObjectReg"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceUser"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceGroupName"), False), _
                      engine, _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strBaseVatGroupName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strBaseVatGroupValue"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeCash"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeBank"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeCard"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeVoucher"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeElectronicPoints"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther1"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther2"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther3"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther4"), False), _
                      "utf8"}
        ' The template is read with InvariantCulture, so its SQL text does not vary with the UI
        ' language. Only the filled-in values are localized.
        strQueries = String.Format(RM.GetString("strNewMySQLDatabase", Globalization.CultureInfo.InvariantCulture),
                                   objQueries)
      ' Both access types produce an MS SQL Server database, so the collation is chosen only on
      ' this path.
      Case TDBAccessType.Files, TDBAccessType.Access
        ' Default collation when none of the checks below match. Each following If can overwrite
        ' it, so the last matching test wins. For example, Language Greek with Country Kazakhstan
        ' ends as Kazakh_90_CI_AS.
        Dim Collation As String = "Cyrillic_General_CI_AS"
        ' Each test combines a language with a country using OrElse, so either condition alone is
        ' enough. For example, Country Armenia with any language selects Latin1_General_CI_AS
        ' unless a later test matches.
        If (Language = TLanguage.Greek) OrElse (Country = TCountry.Greece) Then
          Collation = "Greek_CI_AS"
        End If
        If (Language = TLanguage.UK) OrElse (Country = TCountry.Armenia) Then
          Collation = "Latin1_General_CI_AS"
        End If
        If (Language = TLanguage.Arabic) OrElse (Country = TCountry.SaudiArabia) Then
          Collation = "Arabic_CI_AS_WS"
        End If
        ' Because Language Arabic appears in this test and the next, an Arabic UI picks
        ' Arabic_CI_AS_WS regardless of country, unless the Estonian/Netherlands or Kazakhstan
        ' tests below override it.
        If (Language = TLanguage.Arabic) OrElse (Country = TCountry.Kuwait) Then
          Collation = "Arabic_CI_AS_WS"
        End If
        If (Language = TLanguage.Arabic) OrElse (Country = TCountry.Bahrain) Then
          Collation = "Arabic_CI_AS_WS"
        End If
        ' Language Estonian or Country Netherlands both map to Finnish_Swedish_CI_AS.
        If (Language = TLanguage.Estonian) OrElse (Country = TCountry.Netherlands) Then
          Collation = "Finnish_Swedish_CI_AS"
        End If
        ' This is the only country-only test and comes last, so Kazakhstan always ends with
        ' Kazakh_90_CI_AS on this path.
        If (Country = TCountry.Kazakhstan) Then
          Collation = "Kazakh_90_CI_AS"
        End If
        ' Same server and credentials as the MySQL branch, but with the MS SQL type, so
        ' ParseInputParameter below runs for this engine.
        newconnection = New Database(dbServer.ServerName, dbServer.UserName, dbServer.UserPassword,
                                     dbServer.DatabaseName, Database.DatabaseTypes.dbMSSQL)
        ' There is no engine entry here, so indices differ from the MySQL list: {0} name, {1}
        ' through {9} service names, {10} and {11} base VAT group name and value, {12} through
        ' {20} payment types, {21} Collation. strNewMSSQLDatabase must use these positions.
        objQueries = {NewDatabaseName, _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceCurrencyAbbrev"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceCurrencyDescription"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceGoodName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strMeasureName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceObject"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServicePartner"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceObjectReg"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceUser"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strServiceGroupName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strBaseVatGroupName"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strBaseVatGroupValue"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeCash"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeBank"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeCard"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeVoucher"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeElectronicPoints"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther1"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther2"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther3"), False), _
                      newconnection.ParseInputParameter(Dictionary.GetResource("strPaymentTypeOther4"), False), _
                      Collation}
        ' As with MySQL, the template is read invariantly and filled with the localized, parsed
        ' values. A placeholder number beyond this array's last index makes String.Format throw
        ' before any statement runs.
        strQueries = String.Format(RM.GetString("strNewMSSQLDatabase", Globalization.CultureInfo.InvariantCulture),
                                   objQueries)
      ' Returns before any statement runs and before progress is set. The Dictionary.Culture
      ' chosen above is restored on this path before returning.
      Case Else
        Dictionary.Culture = savedLanguage
        Exit Sub
    End Select
    ' Splitting on the semicolon yields one piece per statement plus whatever follows the final
    ' separator.
    sNewDatabaseQueries = strQueries.Split(separator)
    ' Progress starts at zero before the first statement, so the display resets even if the first
    ' statement is slow.
    SetMDIPercent(0)
    ' The upper bound is UBound minus one, so the piece after the last semicolon is never
    ' executed. Example: a script split into 5 pieces (UBound 4) runs indices 0 to 3.
    For index As Integer = 0 To UBound(sNewDatabaseQueries) - 1
      ' {execute} is restored to a semicolon only after the split, so a statement can carry a
      ' literal semicolon without being cut into two pieces.
      newconnection.ExecuteNonQuerySpecial(sNewDatabaseQueries(index).Replace("{execute}", ";"))
      ' Percent is index divided by the last executed index, times 100. With UBound 4 the divisor
      ' is 3, giving 0, 33.3, 66.7 and 100 over the four statements.
      SetMDIPercent(index / (UBound(sNewDatabaseQueries) - 1) * 100)
    Next

    ' These statements run on the same connection after the template script. They assume the
    ' script has created vatgroups, currencies, operationtype and paymenttypes. Countries without
    ' a case keep the script defaults. An exception from any statement here propagates out before
    ' the culture restore and final progress call below.
    Select Case Country
      ' Pattern used by most cases: UPDATE rewrites the vatgroups row with ID 1, and INSERTs add
      ' further groups. Array values bind in order to the "?" markers: Code, Name, VATValue for
      ' groups, and Currency, Description for the currency row.
      Case TCountry.Kenya
        objQueries = New Object() {"1", "A", 16}

        ' If no row with ID 1 exists, the UPDATE changes nothing and no error is raised by the SQL
        ' itself. The base group then keeps whatever the script left.
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        ' New groups are inserted without an ID, so their IDs come from the table. Only the Code
        ' column carries the "2" to "6" numbering.
        objQueries = New Object() {"2", "B", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"4", "D", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"5", "Catering Levy", 2}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"6", "Service Charge", 10}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        ' Currency row 1 is replaced in place rather than inserted, so the database keeps a single
        ' default currency.
        objQueries = New Object() {"Ksh", "Kenyan Shilling"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Uganda only rewrites group 1 to 18 and the currency. Any other groups from the script
      ' remain.
      Case TCountry.Uganda
        objQueries = New Object() {"1", "A", 18}

        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"UGX", "Uganda Shilling"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)
      ' Malawi uses a fractional rate of 16.5, so VATValue must accept decimals.
      Case TCountry.Malawi
        objQueries = New Object() {"1", "Standard group", 16.5}

        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "No VAT", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)


        objQueries = New Object() {"MWK", "Malawi Kwacha"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Rwanda's first group is code 1 with a 0 rate, and the standard 18 rate is the inserted
      ' code 2.
      Case TCountry.Rwanda
        objQueries = New Object() {"1", "A-EX", 0}

        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 18}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"4", "D", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"5", "Catering Levy", 2}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"6", "Service Charge", 10}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"RWF", "Rwandan Franc"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)


      ' Tanzania's third group uses Name "E", not "C".
      Case TCountry.Tanzania
        objQueries = New Object() {"1", "A", 16}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "E", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"TZS", "Tanzanian shilling"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Poland leaves group 1 and the currency as the script created them. Its values are written
      ' as SQL literals rather than bound parameters, so quotes inside them would have to be
      ' doubled by hand.
      Case TCountry.Poland
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('2', 'TVA B 9 procent', 9)")
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('3', 'TVA C 0 procent', 0)")
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('4', 'Fara TVA', 0)")


      ' Greece inserts nothing. It rewrites groups 1 and 3 in place, so the script must already
      ' have created a row with ID 3.
      Case TCountry.Greece
        objQueries = New Object() {"1", "A", 24}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)
        ' The same Code "2" is written into the row with ID 3, so Code and ID no longer match for
        ' that row.
        objQueries = New Object() {"2", "Г", 6}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 3",
                                             objQueries)

      ' Estonia only changes the rate of group 1. The currency stays at the script default.
      Case TCountry.Estonia
        objQueries = New Object() {"1", "A", 21}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

      ' UK: three groups at 20, 5 and 0, with GBP as currency.
      Case TCountry.UK
        objQueries = New Object() {"1", "A", 20}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 5}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"GBP", "British Pound"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Dubai: group 1 at 5 plus a zero-rate group B, and AED as currency.
      Case TCountry.Dubai
        objQueries = New Object() {"1", "A", 5}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)


        objQueries = New Object() {"AED", "Arab Emirates Dirham"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Italy sets two groups only and keeps the script currency.
      Case TCountry.Italy
        objQueries = New Object() {"1", "A", 18}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 5}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Kazakhstan has one group at 12. The currency description is bound as a parameter, so its
      ' Cyrillic text needs no quoting.
      Case TCountry.Kazakhstan
        objQueries = New Object() {"1", "A", 12}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"KZT", "Казахстанский тенге"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Belarus writes the currency first and then the groups. The cases do not depend on this
      ' order, since each statement touches a different row.
      Case TCountry.Belarus
        objQueries = New Object() {"BYN", "Белору́сский рубль"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 20}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 10}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)


        ' A fractional rate of 9.09 is stored as given. No rounding happens in this method.
        objQueries = New Object() {"3", "C", 9.09}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"4", "D", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Moldova only replaces the currency. Its groups stay at the script defaults.
      Case TCountry.Moldova
        objQueries = New Object() {"MDL", "Молдавский лей"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' USA also renames operationtype entries and adds a payment type, besides setting the
      ' currency and group 1.
      Case TCountry.USA
        objQueries = New Object() {"USD", "US Dollar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 6.25}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)
        ' Each statement sets only the EN column of a fixed operationtype ID. Other language
        ' columns and IDs are left as the script made them.
        newconnection.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Purchase Order' WHERE ID = 12")
        newconnection.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Quote' WHERE ID = 13")
        newconnection.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Invoice' WHERE ID = 14")
        newconnection.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Client Order' WHERE ID = 19")
        newconnection.ExecuteNonQuerySpecial("UPDATE operationtype SET EN = 'Return' WHERE ID = 34")

        ' Adds a payment type named Invoice with PaymentMethod 4, alongside the payment types that
        ' came from the template.
        newconnection.ExecuteNonQuerySpecial("INSERT INTO paymenttypes ([Name],PaymentMethod) VALUES ('Invoice',4)")

      ' Canada uses the same 6.25 rate for group 1 as the USA case, but without the operationtype
      ' and payment changes.
      Case TCountry.Canada
        objQueries = New Object() {"CAD", "Canadian Dollar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 6.25}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

      ' Armenia: AMD currency, group 1 at 20 and a zero-rate group B.
      Case TCountry.Armenia
        objQueries = New Object() {"AMD", "Հայկական Դրամ"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 20}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

        objQueries = New Object() {"2", "B", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)


      ' Georgia's base group gets Code "0" rather than "1", so the inserted groups use codes 1 and
      ' 2.
      Case TCountry.Georgia
        objQueries = New Object() {"GEL", "ლარი"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        ' Group names here are bound parameters in Georgian script, written as they stand.
        objQueries = New Object() {"0", "ჩვეულებრივი", 18}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "ნულოვანი", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"2", "დაუბეგრავი", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Mexico: MXN currency and groups at 16, 11 and 0.
      Case TCountry.Mexico
        objQueries = New Object() {"MXN", "Peso"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 16}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 11}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Bulgaria sets EUR and three groups at 18, 8 and 4.
      Case TCountry.Bulgaria
        objQueries = New Object() {"EUR", "Euro"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 18}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

        objQueries = New Object() {"2", "B", 8}
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 4}
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Ukraine changes only the currency row.
      Case TCountry.Ukraine
        objQueries = New Object() {"UAH", "Гри́вня"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)


      ' Russia binds group 1 as a parameter, while groups 2 to 6 are inserted as literal SQL
      ' strings.
      Case TCountry.Russia
        objQueries = New Object() {"RUB", "Рубль"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "Основная группа НДС", 18}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        ' Literal Cyrillic text is embedded directly in the SQL, so it depends on the connection
        ' passing the string through unchanged.
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('2', 'Пониженная налоговая группа', 10)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('3', 'Налоговая группа для экспортируемых товаров', 0)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('4', 'НДС не облагается', 0)")
        ' Codes 5 and 6 repeat the 18 and 10 rates of other groups under names that state the rate
        ' as a fraction.
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('5', '18/118', 18)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('6', '10/110', 10)")

      ' South Africa sets ZAR and group 1 at 15.
      Case TCountry.SouthAfrica
        objQueries = New Object() {"ZAR", "South African Rand"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 15}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

      ' Oman, Cuba, Universal and Kuwait all set group 1 to a 0 rate and only change the currency.
      Case TCountry.Oman
        objQueries = New Object() {"OMR", "Omani Rial"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 0}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

      Case TCountry.Cuba
        objQueries = New Object() {"CUC", "Cuban Convertible Peso"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 0}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)
      ' Netherlands: EUR and three groups at 24, 14 and 10.
      Case TCountry.Netherlands
        objQueries = New Object() {"EUR", "Euro"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 24}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

        objQueries = New Object() {"2", "B", 14}
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 10}
        newconnection.ExecuteNonQuerySpecial("INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' The currency code here is written in Cyrillic letters, unlike the Latin codes used by most
      ' other cases.
      Case TCountry.Kyrgyzstan
        objQueries = New Object() {"СОМ", "Сом"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "Основная группа НДС", 12}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('2', 'НДС налог с продаж', 1)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('3', 'НДС налог с услуг', 2)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('4', 'Без НДС', 0)")

      ' Uzbekistan binds group 1 with Cyrillic Name "А" and adds groups 2 and 3 as literal SQL.
      Case TCountry.Uzbekistan
        objQueries = New Object() {"СУМ", "Сум"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "А", 20}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('2', 'Б', 10)")
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('3', 'В', 5)")

      ' SaudiArabia: SAR and groups at 15 and 0.
      Case TCountry.SaudiArabia
        objQueries = New Object() {"SAR", "Saudi Riyal"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 15}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Turkmenistan sets group 1 to 0 and inserts group 2 at 15, so the nonzero rate is not the
      ' base group.
      Case TCountry.Turkmenistan
        objQueries = New Object() {"TMT", "Turkmenistani Manat"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 0}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 15}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

      ' Universal uses USD with a 0 rate and keeps every other script default.
      Case TCountry.Universal
        objQueries = New Object() {"USD", "US Dollar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 0}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

      ' Kuwait writes only the currency and a 0 rate for group 1.
      Case TCountry.Kuwait
        objQueries = New Object() {"KWD", "Kuwaiti dinar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 0}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

      ' Nigeria: NGN and group 1 at 5.
      Case TCountry.Nigeria
        objQueries = New Object() {"NGN", "Nigerian naira"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"1", "A", 5}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1", objQueries)

      ' Romania inserts groups before changing the currency, the reverse of most cases. The
      ' outcome is the same because the rows are independent.
      Case TCountry.Romania
        objQueries = New Object() {"1", "A", 20}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "B", 5}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"3", "C", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"EUR", "Euro"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Namibia and Zimbabwe follow the Malawi pattern: a named standard group plus a "No VAT"
      ' group, and a local currency.
      Case TCountry.Namibia
        objQueries = New Object() {"1", "Standard group", 15}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "No VAT", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"NAD", "Namibian dollar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

      ' Zimbabwe's standard rate of 14.5 is fractional like Malawi's.
      Case TCountry.Zimbabwe
        objQueries = New Object() {"1", "Standard group", 14.5}
        newconnection.ExecuteNonQuerySpecial("UPDATE vatgroups SET Code = ?, Name = ?, VATValue = ? WHERE ID = 1",
                                             objQueries)

        objQueries = New Object() {"2", "No VAT", 0}
        newconnection.ExecuteNonQuerySpecial(
          "INSERT INTO vatgroups (Code, Name, VATValue) VALUES (?, ?, ?)", objQueries)

        objQueries = New Object() {"ZWL", "Zimbabwean dollar"}
        newconnection.ExecuteNonQuerySpecial("UPDATE currencies SET [Currency] = ?, [Description] = ? WHERE ID = 1",
                                             objQueries)

    End Select
    ' Runs after the country rows exist, on the same connection, so anything it reads from
    ' vatgroups or currencies sees the values set above.
    NewbaseLotsMethod(newconnection)
    ' This restore runs only on the normal path. An exception earlier in the method leaves the
    ' culture chosen at the start in place.
    Dictionary.Culture = savedLanguage
    ' Passes -1, outside the 0 to 100 range used during the loop, to signal the end of progress
    ' reporting.
    SetMDIPercent(-1)
  End Sub

#End Region

End Class
End Namespace
