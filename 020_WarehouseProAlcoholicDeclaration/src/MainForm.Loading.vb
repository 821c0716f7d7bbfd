Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Telbebex.CommonLibrary.MainForm
Imports Telbebex.Data
Imports Telbebex.Data.Database
Imports Telbebex.DeviceManager
Imports TelbebexUtilityCenter
Imports TelbebexUtilityCenter.ReadOnlySettings


Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Runs once when the form opens. The order of steps is: fill the declaration type list; fill
    ''' empty BankVATName and Note1 on the partners concerned; run the goods and partner checks,
    ''' then log or show the results; list printers; read company details; restore the saved
    ''' declaration type, period and year; set the end date; pick a printer; enable OK when objects
    ''' are listed. The filling has to come before the checks, because the manufacturer checks skip
    ''' partners whose BankVATName is no longer empty.
    ''' </summary>
    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Error text is accumulated here and joined by ", ". These variables start empty so the
        ' first entry gets no separator.
        Dim goodsErrors As String = ""
        ' The two error strings are built and reported separately, so one can hold entries while
        ' the other stays empty. Only the SQL Server block or the Access block below fills them.
        ' When DatabaseType is neither, both stay empty and nothing about goods or partners is
        ' logged or shown.
        Dim partnersErrors As String = ""
        ' The title is set before any database call. The window therefore shows its name and the
        ' text of Version even when a later query throws and the rest of Load is skipped.
        Text = "Aлкогольная декларация (" & Version.ToString() & ")"

        ' The order of these items matters. The saved setting read further down restores the
        ' declaration type by item index, not by Value, so inserting or reordering items changes
        ' what a saved setting selects. DisplayMember and ValueMember are applied to the ComboItem
        ' objects added directly to Items.
        cmbDeclarationType.Items.Add(New ComboItem() With {.Text = "№ 7. Объем розничной продажи алкогольной и спиртосодержащей продукции", .Value = DeclarationTypes.Declaration37})
        ' Second item, index 1, with Value DeclarationTypes.Declaration38. A stored setting whose
        ' first character is "1" selects it. The default branch never selects it, because it
        ' always picks index 0.
        cmbDeclarationType.Items.Add(New ComboItem() With {.Text = "№ 8. Объем розничной продажи пива и пивных напитков, сидра, пуаре и медовухи", .Value = DeclarationTypes.Declaration38})
        ' Third item, index 2, with Value DeclarationTypes.Journal. A stored setting that begins
        ' with "2" restores it.
        cmbDeclarationType.Items.Add(New ComboItem() With {.Text = "Журнал учета объема розничной продажи алкогольной продукции", .Value = DeclarationTypes.Journal})
        ' Fourth and last item, index 3, with Value DeclarationTypes.FsrarCheck. Because the list
        ' ends here, a stored first character from "4" to "9" gives an index past the item count,
        ' and setting SelectedIndex to it throws.
        cmbDeclarationType.Items.Add(New ComboItem() With {.Text = "Проверка акцизов для сайта ФСРАР", .Value = DeclarationTypes.FsrarCheck})
        ' These member names are strings resolved on the ComboItem objects at run time. They must
        ' match the property names used in the With initializers above, Value and Text, exactly.
        ' The compiler does not report a misspelt name.
        cmbDeclarationType.ValueMember = "Value"
        ' The list shows each item's Text, the Russian caption. The DeclarationTypes member stays
        ' in Value on the same object, so the enum travels with whatever item is selected.
        cmbDeclarationType.DisplayMember = "Text"

        '----Переделываем записи из формата Карточка импортера@Карточка производителя в Пусто@Пусто-------------
        Dim partnersData = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT P.ID " + _
                                                         "FROM Partners P " + _
                                                         "WHERE P.GroupID IN (" & PartnersGroupIn & ") AND P.CardNumber<>'' AND P.CardNumber IN " + _
                                                         "(SELECT LTRIM(RTRIM(SUBSTRING(G.Catalog3,121,15))) FROM Goods G WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1' AND LTRIM(RTRIM(SUBSTRING(G.Catalog3,106,15)))='') AND P.BankVATName='' " + _
                                                         "UNION " + _
                                                         "SELECT P.ID " + _
                                                         "FROM Partners P " + _
                                                         "WHERE P.GroupID IN (" & PartnersGroupIn & ") AND P.CardNumber<>'' AND P.CardNumber IN (SELECT LTRIM(RTRIM(SUBSTRING(G.Catalog3,106,15))) FROM Goods G WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1' AND LTRIM(RTRIM(SUBSTRING(G.Catalog3,106,15)))<>'') AND P.BankVATName='' " + _
                                                         "UNION " + _
                                                         "SELECT P.ID " + _
                                                         "FROM Partners P " + _
                                                         "WHERE P.GroupID IN (" & PartnersGroupIn & ") AND P.CardNumber<>'' AND P.BankVATCode IN (SELECT LTRIM(RTRIM(SUBSTRING(G.Catalog3,121,15))) FROM Goods G WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1' AND LTRIM(RTRIM(SUBSTRING(G.Catalog3,121,15)))<>'') AND P.BankVATName='' " + _
                                                         "ORDER BY 1")
        ' When no partners need filling, nothing is updated.
        If partnersData.Tables(0).Rows.Count > 0 Then
            ' The three UNION branches pick partners in PartnersGroupIn with a non-empty
            ' CardNumber and an empty BankVATName. The first matches a CardNumber equal to the
            ' trimmed field at 121 of a good flagged "1" at 136 whose field at 106 is empty. The
            ' second matches a CardNumber equal to the non-empty field at 106 of a flagged good.
            ' The third matches a BankVATCode equal to the non-empty field at 121 of a flagged
            ' good. UNION drops duplicate IDs, so each partner is updated once. ORDER BY 1 runs
            ' the updates in ascending ID order.
            For i As Integer = 0 To partnersData.Tables(0).Rows.Count - 1
                ' One UPDATE per selected ID, each a separate call. The value is seven
                ' '@'-separated fields and ends in "1". The Note1 value below is the same except
                ' for its last field, "0". If a call fails midway, the rows already updated keep
                ' their value. The rest are still selected next time, since they still have an
                ' empty BankVATName.
                GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET BankVATName='Пусто@Пусто@01.01.2016@01.01.2016@03@Пусто@1' WHERE ID IN (" & partnersData.Tables(0).Rows(i).Item(0).ToString & ")")
            Next
        End If

        '----Заполняем пустое поле Note1 поставщиков значением Пусто@Пусто-------------
        partnersData = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT DISTINCT p.ID " & _
        "FROM operations o, partners p " & _
        "WHERE p.GroupID IN (" & PartnersGroupIn & ") AND p.ID = o.PartnerID AND o.Opertype = 1 AND o.GoodID IN " & _
        "(SELECT g.ID FROM goods g WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) LIKE '1') AND p.Note1=''")
        ' The query picks each partner in PartnersGroupIn that has an empty Note1 and at least one
        ' Opertype 1 operation on a good whose trimmed field at 136 is "1". DISTINCT collapses the
        ' many operations of one supplier to a single ID, so each supplier gets one UPDATE.
        ' partnersData is reused here, and the ID list from the BankVATName step is no longer
        ' read.
        If partnersData.Tables(0).Rows.Count > 0 Then
            ' Unlike the BankVATName step, this selection does not look at CardNumber, so a
            ' supplier without a card is filled too. A partner picked by both steps gets both
            ' columns written. Each step tests only its own column, and neither reads the other's
            ' result.
            For i As Integer = 0 To partnersData.Tables(0).Rows.Count - 1
                ' The value is written only where Note1 was empty. A supplier whose Note1 already
                ' holds data keeps it.
                GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET Note1='Пусто@Пусто@01.01.2016@01.01.2016@03@Пусто@0' WHERE ID IN (" & partnersData.Tables(0).Rows(i).Item(0).ToString & ")")
            Next
        End If

        ' The cleanup and both checks in this block run only on SQL Server. The Access branch
        ' below has its own queries. Any other DatabaseType gets the two filling steps above but
        ' no checks.
        If DatabaseType = DatabaseTypes.SQL Then
            ' Strips each partner's own CardNumber out of BankVATCode before the checks run. The
            ' card lookups below search inside BankVATCode, and a partner's own number left there
            ' would make a card look registered. For example, BankVATCode "X1234" with CardNumber
            ' "1234" becomes "X". This runs on every load. A second run changes nothing, because
            ' the LIKE condition no longer matches once the number is gone.
            GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Partners SET BankVATCode = REPLACE(BankVATCode, CardNumber, '') WHERE BankVATCode <> '' AND Cardnumber <> '' AND BankVATCode LIKE '%' + CardNumber + '%'")
            ' SQL Server goods check. It returns one row per problem as (goods Code, error text),
            ' so a good with several problems appears several times. Catalog3 is read as fixed
            ' 15-character fields, each trimmed before comparing so padding does not matter. Going
            ' by the error texts, 106 is the importer card, 121 the manufacturer card, 136 the
            ' alcohol flag, 151 the value the messages call "Расфасовка" and 166 the product code.
            ' LIKE '1' has no wildcard and acts as an equality test, so only goods whose trimmed
            ' flag is exactly "1" are checked. ID > 1 leaves out rows with ID of 1 or less. The
            ' whole text goes through String.Format. {0} in the product-code list receives the
            ' extra codes when IgnoreInactiveCodes is set and an empty string otherwise. The
            ' inserted text starts with a comma, so the IN list stays well formed either way. Any
            ' literal brace added to this SQL must be doubled, or String.Format throws
            ' FormatException.
            Dim data As DataSet = GlobalData.WHPro.dbApp.ExecuteDataset(String.Format("SELECT Code," & _
                                                                                      vbCrLf & "       'Расфасовка.Не число' AS Error" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND ISNUMERIC(LTRIM(RTRIM(SUBSTRING(Catalog3, 151, 15)))) = 0" & _
                                                                                      vbCrLf & "    AND ID > 1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Расфасовка.Разделитель запятая' AS Error" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND SUBSTRING(Catalog3, 151, 15) LIKE '%,%'" & _
                                                                                      vbCrLf & "    AND ID > 1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Расфасовка.Значение ноль' AS Error" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 151, 15))) = '0'" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 166, 15))) NOT IN ('261'," & _
                                                                                      vbCrLf & "                                                           '2611'," & _
                                                                                      vbCrLf & "                                                           '262'," & _
                                                                                      vbCrLf & "                                                           '263'," & _
                                                                                      vbCrLf & "                                                           '500'," & _
                                                                                      vbCrLf & "                                                           '510'," & _
                                                                                      vbCrLf & "                                                           '520'," & _
                                                                                      vbCrLf & "                                                           '530'," & _
                                                                                      vbCrLf & "                                                           '531'," & _
                                                                                      vbCrLf & "                                                           '532'," & _
                                                                                      vbCrLf & "                                                           '533'," & _
                                                                                      vbCrLf & "                                                           '534'," & _
                                                                                      vbCrLf & "                                                           '535'," & _
                                                                                      vbCrLf & "                                                           '536'," & _
                                                                                      vbCrLf & "                                                           '537'," & _
                                                                                      vbCrLf & "                                                           '538')" & _
                                                                                      vbCrLf & "    AND ID > 1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Неверный код продукции' AS Error" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 166, 15))) NOT IN ('200'," & _
                                                                                      vbCrLf & "                                                           '2001'," & _
                                                                                      vbCrLf & "                                                           '2002'," & _
                                                                                      vbCrLf & "                                                           '2003'," & _
                                                                                      vbCrLf & "                                                           '2004'," & _
                                                                                      vbCrLf & "                                                           '2112'," & _
                                                                                      vbCrLf & "                                                           '2113'," & _
                                                                                      vbCrLf & "                                                           '2114'," & _
                                                                                      vbCrLf & "                                                           '2115'," & _
                                                                                      vbCrLf & "                                                           '2121'," & _
                                                                                      vbCrLf & "                                                           '2122'," & _
                                                                                      vbCrLf & "                                                           '2123'," & _
                                                                                      vbCrLf & "                                                           '2124'," & _
                                                                                      vbCrLf & "                                                           '2125'," & _
                                                                                      vbCrLf & "                                                           '2126'," & _
                                                                                      vbCrLf & "                                                           '2127'," & _
                                                                                      vbCrLf & "                                                           '2128'," & _
                                                                                      vbCrLf & "                                                           '2129'," & _
                                                                                      vbCrLf & "                                                           '21210'," & _
                                                                                      vbCrLf & "                                                           '21211'," & _
                                                                                      vbCrLf & "                                                           '21212'," & _
                                                                                      vbCrLf & "                                                           '21213'," & _
                                                                                      vbCrLf & "                                                           '21214'," & _
                                                                                      vbCrLf & "                                                           '21215'," & _
                                                                                      vbCrLf & "                                                           '21216'," & _
                                                                                      vbCrLf & "                                                           '21217'," & _
                                                                                      vbCrLf & "                                                           '2291'," & _
                                                                                      vbCrLf & "                                                           '2292'," & _
                                                                                      vbCrLf & "                                                           '231'," & _
                                                                                      vbCrLf & "                                                           '232'," & _
                                                                                      vbCrLf & "                                                           '2321'," & _
                                                                                      vbCrLf & "                                                           '2322'," & _
                                                                                      vbCrLf & "                                                           '2323'," & _
                                                                                      vbCrLf & "                                                           '2324'," & _
                                                                                      vbCrLf & "                                                           '2325'," & _
                                                                                      vbCrLf & "                                                           '2326'," & _
                                                                                      vbCrLf & "                                                           '2327'," & _
                                                                                      vbCrLf & "                                                           '233'," & _
                                                                                      vbCrLf & "                                                           '2331'," & _
                                                                                      vbCrLf & "                                                           '235'," & _
                                                                                      vbCrLf & "                                                           '2351'," & _
                                                                                      vbCrLf & "                                                           '236'," & _
                                                                                      vbCrLf & "                                                           '237'," & _
                                                                                      vbCrLf & "                                                           '252'," & _
                                                                                      vbCrLf & "                                                           '2521'," & _
                                                                                      vbCrLf & "                                                           '2522'," & _
                                                                                      vbCrLf & "                                                           '2523'," & _
                                                                                      vbCrLf & "                                                           '2601'," & _
                                                                                      vbCrLf & "                                                           '2602'," & _
                                                                                      vbCrLf & "                                                           '2603'," & _
                                                                                      vbCrLf & "                                                           '2604'," & _
                                                                                      vbCrLf & "                                                           '2605'," & _
                                                                                      vbCrLf & "                                                           '2606'," & _
                                                                                      vbCrLf & "                                                           '2607'," & _
                                                                                      vbCrLf & "                                                           '2608'," & _
                                                                                      vbCrLf & "                                                           '261'," & _
                                                                                      vbCrLf & "                                                           '2611'," & _
                                                                                      vbCrLf & "                                                           '2611'," & _
                                                                                      vbCrLf & "                                                           '262'," & _
                                                                                      vbCrLf & "                                                           '263'," & _
                                                                                      vbCrLf & "                                                           '2801'," & _
                                                                                      vbCrLf & "                                                           '2802'," & _
                                                                                      vbCrLf & "                                                           '2803'," & _
                                                                                      vbCrLf & "                                                           '2804'," & _
                                                                                      vbCrLf & "                                                           '2805'," & _
                                                                                      vbCrLf & "                                                           '2806'," & _
                                                                                      vbCrLf & "                                                           '2807'," & _
                                                                                      vbCrLf & "                                                           '2808'," & _
                                                                                      vbCrLf & "                                                           '2809'," & _
                                                                                      vbCrLf & "                                                           '28010'," & _
                                                                                      vbCrLf & "                                                           '28011'," & _
                                                                                      vbCrLf & "                                                           '28012'," & _
                                                                                      vbCrLf & "                                                           '28013'," & _
                                                                                      vbCrLf & "                                                           '28014'," & _
                                                                                      vbCrLf & "                                                           '28015'," & _
                                                                                      vbCrLf & "                                                           '330'," & _
                                                                                      vbCrLf & "                                                           '3301'," & _
                                                                                      vbCrLf & "                                                           '4011'," & _
                                                                                      vbCrLf & "                                                           '4031'," & _
                                                                                      vbCrLf & "                                                           '4032'," & _
                                                                                      vbCrLf & "                                                           '4033'," & _
                                                                                      vbCrLf & "                                                           '4034'," & _
                                                                                      vbCrLf & "                                                           '4035'," & _
                                                                                      vbCrLf & "                                                           '4036'," & _
                                                                                      vbCrLf & "                                                           '4037'," & _
                                                                                      vbCrLf & "                                                           '404'," & _
                                                                                      vbCrLf & "                                                           '405'," & _
                                                                                      vbCrLf & "                                                           '4061'," & _
                                                                                      vbCrLf & "                                                           '4062'," & _
                                                                                      vbCrLf & "                                                           '411'," & _
                                                                                      vbCrLf & "                                                           '4111'," & _
                                                                                      vbCrLf & "                                                           '4112'," & _
                                                                                      vbCrLf & "                                                           '4113'," & _
                                                                                      vbCrLf & "                                                           '4114'," & _
                                                                                      vbCrLf & "                                                           '4121'," & _
                                                                                      vbCrLf & "                                                           '4131'," & _
                                                                                      vbCrLf & "                                                           '414'," & _
                                                                                      vbCrLf & "                                                           '4151'," & _
                                                                                      vbCrLf & "                                                           '4211'," & _
                                                                                      vbCrLf & "                                                           '4212'," & _
                                                                                      vbCrLf & "                                                           '4213'," & _
                                                                                      vbCrLf & "                                                           '4214'," & _
                                                                                      vbCrLf & "                                                           '4215'," & _
                                                                                      vbCrLf & "                                                           '4216'," & _
                                                                                      vbCrLf & "                                                           '4217'," & _
                                                                                      vbCrLf & "                                                           '4218'," & _
                                                                                      vbCrLf & "                                                           '4219'," & _
                                                                                      vbCrLf & "                                                           '42110'," & _
                                                                                      vbCrLf & "                                                           '42111'," & _
                                                                                      vbCrLf & "                                                           '4221'," & _
                                                                                      vbCrLf & "                                                           '4302'," & _
                                                                                      vbCrLf & "                                                           '4312'," & _
                                                                                      vbCrLf & "                                                           '4313'," & _
                                                                                      vbCrLf & "                                                           '4321'," & _
                                                                                      vbCrLf & "                                                           '4322'," & _
                                                                                      vbCrLf & "                                                           '440'," & _
                                                                                      vbCrLf & "                                                           '4401'," & _
                                                                                      vbCrLf & "                                                           '4402'," & _
                                                                                      vbCrLf & "                                                           '441'," & _
                                                                                      vbCrLf & "                                                           '4411'," & _
                                                                                      vbCrLf & "                                                           '4422'," & _
                                                                                      vbCrLf & "                                                           '4421'," & _
                                                                                      vbCrLf & "                                                           '443'," & _
                                                                                      vbCrLf & "                                                           '4501'," & _
                                                                                      vbCrLf & "                                                           '4531'," & _
                                                                                      vbCrLf & "                                                           '4611'," & _
                                                                                      vbCrLf & "                                                           '4612'," & _
                                                                                      vbCrLf & "                                                           '4613'," & _
                                                                                      vbCrLf & "                                                           '4614'," & _
                                                                                      vbCrLf & "                                                           '4615'," & _
                                                                                      vbCrLf & "                                                           '4616'," & _
                                                                                      vbCrLf & "                                                           '4617'," & _
                                                                                      vbCrLf & "                                                           '4618'," & _
                                                                                      vbCrLf & "                                                           '4619'," & _
                                                                                      vbCrLf & "                                                           '46110'," & _
                                                                                      vbCrLf & "                                                           '46111'," & _
                                                                                      vbCrLf & "                                                           '4621'," & _
                                                                                      vbCrLf & "                                                           '4622'," & _
                                                                                      vbCrLf & "                                                           '4623'," & _
                                                                                      vbCrLf & "                                                           '4624'," & _
                                                                                      vbCrLf & "                                                           '4625'," & _
                                                                                      vbCrLf & "                                                           '4626'," & _
                                                                                      vbCrLf & "                                                           '4627'," & _
                                                                                      vbCrLf & "                                                           '4628'," & _
                                                                                      vbCrLf & "                                                           '4629'," & _
                                                                                      vbCrLf & "                                                           '46210'," & _
                                                                                      vbCrLf & "                                                           '500'," & _
                                                                                      vbCrLf & "                                                           '510'," & _
                                                                                      vbCrLf & "                                                           '520'," & _
                                                                                      vbCrLf & "                                                           '530'," & _
                                                                                      vbCrLf & "                                                           '531'," & _
                                                                                      vbCrLf & "                                                           '532'," & _
                                                                                      vbCrLf & "                                                           '533'," & _
                                                                                      vbCrLf & "                                                           '534'," & _
                                                                                      vbCrLf & "                                                           '535'," & _
                                                                                      vbCrLf & "                                                           '536'," & _
                                                                                      vbCrLf & "                                                           '537'," & _
                                                                                      vbCrLf & "                                                           '538'" & _
                                                                                      vbCrLf & "                                                            {0}" & _
                                                                                      vbCrLf & "                                                            )" & _
                                                                                      vbCrLf & "    AND ID > 1" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Возможно не указан признак алкоголя' AS Error" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND SUBSTRING(Catalog3, 136, 15) = ''" & _
                                                                                      vbCrLf & "    AND (LTRIM(RTRIM(SUBSTRING(Catalog3, 151, 15))) <> '' OR LTRIM(RTRIM(SUBSTRING(Catalog3, 166, 15))) <> '')" & _
                                                                                      vbCrLf & "    AND ID > 1" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Нет карточки импортера'" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND RTRIM(LTRIM(SUBSTRING(Catalog3, 106, 15))) <> ''" & _
                                                                                      vbCrLf & "    AND" & _
                                                                                      vbCrLf & "        (SELECT [Value]" & _
                                                                                      vbCrLf & "         FROM Configuration" & _
                                                                                      vbCrLf & "         WHERE [Key]='configkey23'" & _
                                                                                      vbCrLf & "             AND UserId=-1) < 2" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "    AND ((RTRIM(LTRIM(SUBSTRING(Catalog3, 106, 15))) NOT IN" & _
                                                                                      vbCrLf & "              (SELECT CardNumber" & _
                                                                                      vbCrLf & "               FROM Partners" & _
                                                                                      vbCrLf & "               WHERE 1=1" & _
                                                                                      vbCrLf & "                    AND ID > 1" & _
                                                                                      vbCrLf & "                    AND CardNumber <> ''))" & _
                                                                                      vbCrLf & "         AND (LTRIM(RTRIM(SUBSTRING(Catalog3, 106, 15))) NOT IN" & _
                                                                                      vbCrLf & "                  (SELECT SUBSTRING(BankVatCode, CHARINDEX(LTRIM(RTRIM(SUBSTRING(Catalog3, 106, 15))), BankVATCode), 12)" & _
                                                                                      vbCrLf & "                   FROM partners" & _
                                                                                      vbCrLf & "                   WHERE 1=1" & _
                                                                                      vbCrLf & "                        AND BankVatCode <> ''" & _
                                                                                      vbCrLf & "                        AND LTRIM(RTRIM(SUBSTRING(Catalog3, 106, 15))) <> '')))" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Нет карточки производителя'" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND RTRIM(LTRIM(SUBSTRING(Catalog3, 121, 15))) <> ''" & _
                                                                                      vbCrLf & "    AND (SELECT [Value]" & _
                                                                                      vbCrLf & "         FROM Configuration" & _
                                                                                      vbCrLf & "         WHERE [Key]='configkey23'" & _
                                                                                      vbCrLf & "             AND UserId=-1)<2" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "    AND ((RTRIM(LTRIM(SUBSTRING(Catalog3, 121, 15))) NOT IN" & _
                                                                                      vbCrLf & "              (SELECT CardNumber" & _
                                                                                      vbCrLf & "               FROM Partners" & _
                                                                                      vbCrLf & "               WHERE 1=1" & _
                                                                                      vbCrLf & "                    AND ID > 1" & _
                                                                                      vbCrLf & "                    AND CardNumber <> ''))" & _
                                                                                      vbCrLf & "         AND (LTRIM(RTRIM(SUBSTRING(Catalog3, 121, 15))) NOT IN" & _
                                                                                      vbCrLf & "                  (SELECT SUBSTRING(BankVatCode, CHARINDEX(LTRIM(RTRIM(SUBSTRING(Catalog3, 121, 15))), BankVATCode), 12)" & _
                                                                                      vbCrLf & "                   FROM partners" & _
                                                                                      vbCrLf & "                   WHERE 1=1" & _
                                                                                      vbCrLf & "                        AND BankVatCode <> ''" & _
                                                                                      vbCrLf & "                        AND LTRIM(RTRIM(SUBSTRING(Catalog3, 121, 15))) <> '')))" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "       'Производитель. Не указан'" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "    AND RTRIM(LTRIM(SUBSTRING(Catalog3, 121, 15))) = ''" & _
                                                                                      vbCrLf & "    AND (SELECT [Value]" & _
                                                                                      vbCrLf & "         FROM Configuration" & _
                                                                                      vbCrLf & "         WHERE [Key]='configkey23'" & _
                                                                                      vbCrLf & "             AND UserId=-1) < 2" & _
                                                                                      vbCrLf & "    AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                                      vbCrLf & "UNION ALL" & _
                                                                                      vbCrLf & "SELECT Code," & _
                                                                                      vbCrLf & "    'Импортер. Не указан'" & _
                                                                                      vbCrLf & "FROM goods" & _
                                                                                      vbCrLf & "WHERE 1=1" & _
                                                                                      vbCrLf & "AND RTRIM(LTRIM(SUBSTRING(Catalog3, 121, 15))) LIKE '05%'" & _
                                                                                      vbCrLf & "AND RTRIM(LTRIM(SUBSTRING(Catalog3, 106, 15))) = ''" & _
                                                                                      vbCrLf & "AND (SELECT [Value]" & _
                                                                                      vbCrLf & "        FROM Configuration" & _
                                                                                      vbCrLf & "        WHERE [Key]='configkey23'" & _
                                                                                      vbCrLf & "            AND UserId=-1) < 2" & _
                                                                                      vbCrLf & "AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'", _
                                                                                      IIf(IgnoreInactiveCodes, ", '211', '212', '229', '230', '234', '238', '239', '241', '242', '250', '251', '260', '270', '280', '331', '400', '401', '402', '403', '406', '410', '412', '413', '415', '416', '420', '421', '422', '430', '431', '432', '442', '450', '451', '452', '453', '460', '461', '462'", "")))

            ' SQL Server partner check, one row per problem as (partner Code, error text).
            ' Suppliers are partners with Opertype 1 operations on goods flagged "1" at position
            ' 136 of Catalog3. Manufacturers are partners whose CardNumber equals the trimmed
            ' field at 121 of such a good. For both, INN is taken from Bulstat and flagged when
            ' empty or shorter than 10 characters. KPP is taken from TaxNo and flagged when empty
            ' or shorter than 9. Only length is tested, not content. Manufacturers are checked
            ' only while BankVATName is empty and CardNumber does not start with "05". That is why
            ' the filling steps above must run first: partners they fill are no longer reported.
            ' Every branch is limited to PartnersGroupIn, which is pasted into the text, so it
            ' must be a valid SQL list. DISTINCT acts per branch and UNION ALL keeps both rows, so
            ' a partner with bad INN and KPP appears twice with different messages.
            Dim data1 As DataSet = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT DISTINCT Code," & _
                                                                         vbCrLf & "'ИНН поставщика не заполнен или указан не верно'" & _
                                                                         vbCrLf & "FROM   operations o," & _
                                                                         vbCrLf & "       partners p" & _
                                                                         vbCrLf & "WHERE  1 = 1" & _
                                                                         vbCrLf & "       AND p.ID = o.PartnerID" & _
                                                                         vbCrLf & "       AND o.Opertype = 1" & _
                                                                         vbCrLf & "       AND o.GoodID IN (SELECT ID" & _
                                                                         vbCrLf & "                        FROM   goods" & _
                                                                         vbCrLf & "                        WHERE  1 = 1" & _
                                                                         vbCrLf & "                               AND LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15)))" & _
                                                                         vbCrLf & "                                   LIKE '1')" & _
                                                                         vbCrLf & "       AND ( p.Bulstat = ''" & _
                                                                         vbCrLf & "              OR Len(p.Bulstat) < 10 )" & _
                                                                         vbCrLf & "       AND p.GroupID IN (" & PartnersGroupIn & ")" & _
                                                                         vbCrLf & "UNION ALL" & _
                                                                         vbCrLf & "SELECT DISTINCT p.Code," & _
                                                                         vbCrLf & "'КПП поставщика не заполнен или указан не верно'" & _
                                                                         vbCrLf & "FROM   operations op," & _
                                                                         vbCrLf & "       partners p" & _
                                                                         vbCrLf & "WHERE  p.ID = op.PartnerID" & _
                                                                         vbCrLf & "       AND op.Opertype = 1" & _
                                                                         vbCrLf & "       AND op.GoodID IN (SELECT g.ID" & _
                                                                         vbCrLf & "                         FROM   goods g" & _
                                                                         vbCrLf & "                         WHERE  LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE" & _
                                                                         vbCrLf & "                                '1')" & _
                                                                         vbCrLf & "       AND ( p.TaxNo = ''" & _
                                                                         vbCrLf & "              OR Len(p.TaxNo) < 9 )" & _
                                                                         vbCrLf & "       AND p.GroupID IN (" & PartnersGroupIn & ")" & _
                                                                         vbCrLf & "UNION ALL" & _
                                                                         vbCrLf & "SELECT p.Code," & _
                                                                         vbCrLf & "'ИНН производителя не заполнен или указан не верно'" & _
                                                                         vbCrLf & "FROM   partners p" & _
                                                                         vbCrLf & "WHERE  CardNumber IN (SELECT LTRIM(RTRIM(SUBSTRING(g.Catalog3, 121, 15)))" & _
                                                                         vbCrLf & "                      FROM   goods g" & _
                                                                         vbCrLf & "                      WHERE  LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                         vbCrLf & "                     )" & _
                                                                         vbCrLf & "       AND p.CardNumber <> ''" & _
                                                                         vbCrLf & "       AND p.BankVATName = ''" & _
                                                                         vbCrLf & "       AND ( p.Bulstat = ''" & _
                                                                         vbCrLf & "              OR Len(p.Bulstat) < 10 )" & _
                                                                         vbCrLf & "       AND p.CardNumber NOT LIKE '05%'" & _
                                                                         vbCrLf & "       AND p.GroupID IN (" & PartnersGroupIn & ")" & _
                                                                         vbCrLf & "UNION ALL" & _
                                                                         vbCrLf & "SELECT p.Code," & _
                                                                         vbCrLf & "'КПП производителя не заполнен или указан не верно.'" & _
                                                                         vbCrLf & "FROM   partners p" & _
                                                                         vbCrLf & "WHERE  CardNumber IN (SELECT LTRIM(RTRIM(SUBSTRING(g.Catalog3, 121, 15)))" & _
                                                                         vbCrLf & "                      FROM   goods g" & _
                                                                         vbCrLf & "                      WHERE  LTRIM(RTRIM(SUBSTRING(Catalog3, 136, 15))) LIKE '1'" & _
                                                                         vbCrLf & "                     )" & _
                                                                         vbCrLf & "       AND p.CardNumber <> ''" & _
                                                                         vbCrLf & "       AND p.BankVATName = ''" & _
                                                                         vbCrLf & "       AND ( p.TaxNo = ''" & _
                                                                         vbCrLf & "              OR Len(p.TaxNo) < 9 )" & _
                                                                         vbCrLf & "       AND p.CardNumber NOT LIKE '05%'" & _
                                                                         vbCrLf & "       AND p.GroupID IN (" & PartnersGroupIn & ") ")

            ' Проверяем товары
            If data.Tables(0).Rows.Count > 0 Then
                ' The query has no ORDER BY, so rows come in the order the server returns the
                ' UNION ALL. "Расфасовка.Не число" relies on ISNUMERIC, which also accepts text
                ' such as "1e5" or "$", so those values pass it. "Разделитель запятая" searches
                ' the untrimmed field, so a value like "0,5" is reported there. "Значение ноль"
                ' compares text: "0" is reported, but "0.0" and "00" are not. Goods whose product
                ' code is in its short list are exempt.
                For i As Integer = 0 To data.Tables(0).Rows.Count - 1
                    ' For a String, = Nothing is true while the text is still empty. So the first
                    ' entry goes in without a leading separator.
                    If goodsErrors.ToString = Nothing Then
                        ' "Неверный код продукции" reports any flagged good whose trimmed code at
                        ' 166 is missing from the allowed list. That includes an empty code, and a
                        ' leading-zero code such as "0200", since the test is on text. "Возможно
                        ' не указан признак алкоголя" compares the untrimmed flag field with ''.
                        ' SQL Server ignores trailing spaces in =, so a field of only spaces, or a
                        ' Catalog3 too short to reach 136, counts as empty. For example, the row
                        ' ("100", "Неверный код продукции") becomes "100 - (Неверный код
                        ' продукции)".
                        goodsErrors = goodsErrors + data.Tables(0).Rows(i).Item(0) + " - (" + data.Tables(0).Rows(i).Item(1) + ")"
                    Else
                        ' Each further entry is added on a new line after a comma. With N error
                        ' rows, the text holds N lines of the form "Code - (error text)".
                        goodsErrors = (goodsErrors + ", " & vbNewLine) + data.Tables(0).Rows(i).Item(0) + " - (" + data.Tables(0).Rows(i).Item(1) + ")"
                    End If
                Next i
                ' The same text is logged and then shown. The message box is modal, so printers,
                ' company details and the saved period are loaded only after the user closes it.
                Managers.Logger.RegisterMessage(Me, "Ошибки в следующих товарах, <код товара (ошибка)>:" & vbNewLine & goodsErrors)
                ' The card and "Не указан" branches run only when the Configuration row with Key
                ' configkey23 and UserId -1 holds a value below 2. If that row is missing, the
                ' subquery yields NULL, the comparison is not true, and those branches return
                ' nothing. A card counts as registered when it equals a CardNumber of a partner
                ' with ID > 1. It also counts when it equals the 12 characters of a BankVATCode
                ' starting where the card occurs, so "AB123456789012" covers card "123456789012".
                ' This box gets no owner, while the partner box passes Me.
                MessageBox.Show("Ошибки в следующих товарах, <код товара (ошибка)>:" & vbNewLine & goodsErrors, "Ошибки в товарах", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' Проверяем партнеров
            If data1.Tables(0).Rows.Count > 0 Then
                ' Each row is (partner Code, message). The supplier branches use DISTINCT because
                ' the join with operations gives one row per operation. The manufacturer branches
                ' read Partners alone through IN, so each partner appears at most once per branch.
                ' A partner that is both supplier and manufacturer can therefore appear up to four
                ' times, once per message.
                For i As Integer = 0 To data1.Tables(0).Rows.Count - 1
                    ' The length tests run on the stored text. A Bulstat of "1234567890" (10
                    ' characters) passes the INN test, while "123456789" fails it. A TaxNo needs
                    ' at least 9 characters. LEN in SQL Server ignores trailing spaces, so padding
                    ' does not help a short value pass. partnersErrors starts empty whatever
                    ' goodsErrors holds, so its first entry also goes in bare.
                    If partnersErrors.ToString = Nothing Then
                        ' Built the same way as the goods list. Each partner row becomes "Code -
                        ' (error text)" on its own line.
                        partnersErrors = partnersErrors + data1.Tables(0).Rows(i).Item(0) + " - (" + data1.Tables(0).Rows(i).Item(1) + ")"
                    Else
                        ' Partner entries follow the same separator rule as goods. The first goes
                        ' in bare, and the rest are preceded by a comma and a line break.
                        partnersErrors = (partnersErrors + ", " & vbNewLine) + data1.Tables(0).Rows(i).Item(0) + " - (" + data1.Tables(0).Rows(i).Item(1) + ")"
                    End If
                Next i
                ' The entry is logged before the modal box opens, so the list reaches the log as
                ' soon as the query returns, whatever the user then does with the box. The header
                ' and list are identical to the box text, with the list starting on the line after
                ' the header.
                Managers.Logger.RegisterMessage(Me, "Ошибки в следующих партнерах, <код партнера (ошибка)>:" & vbNewLine & partnersErrors)
                ' Shown after the goods box, so a user with both kinds of errors closes two boxes
                ' in turn.
                MessageBox.Show(Me, "Ошибки в следующих партнерах, <код партнера (ошибка)>:" & vbNewLine & partnersErrors, "Ошибки в партнерах", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

        ' This is a second If, not an ElseIf. DatabaseType is tested again, and since it holds one
        ' value, at most one of the two blocks runs per load. When DatabaseType is neither value,
        ' Load goes straight on to the printer list.
        If DatabaseType = DatabaseTypes.Access Then
            ' Access version of the goods checks. It keeps the same error texts and field
            ' positions as the SQL Server query, so a change to one code list or condition has to
            ' be made in both. It also goes through String.Format, with {0} in the product-code
            ' list filled the same way. The BankVATCode cleanup above runs only for SQL Server, so
            ' here the card lookups search BankVATCode as stored. The BankVATCode lookup is built
            ' with Instr instead of CHARINDEX.
            Dim data As DataSet = GlobalData.WHPro.dbApp.ExecuteDataset(String.Format("SELECT Code, 'Расфасовка.Не число' AS Error FROM Goods WHERE" & _
                                                                       " ISNUMERIC(LTRIM(RTRIM(SUBSTRING(Catalog3,151,15))))=0 AND" & _
                                                                       " (ID>1 AND LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & vbCrLf & _
                                                                       "UNION ALL" & vbCrLf & _
                                                                       "SELECT Code, 'Расфасовка.Разделитель запятая' AS Error FROM Goods WHERE" & _
                                                                       " SUBSTRING(Catalog3,151,15) LIKE '%,%' AND" & _
                                                                       " (ID>1 AND LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & vbCrLf & _
                                                                       vbCrLf & "UNION ALL" & _
                                                                       vbCrLf & "SELECT Code, 'Расфасовка.Значение ноль' AS Error FROM Goods WHERE" & vbCrLf & _
                                                                       "LTRIM(RTRIM(SUBSTRING(Catalog3,151,15)))='0'" & vbCrLf & _
                                                                       "AND LTRIM(RTRIM(SUBSTRING(Catalog3, 166,15))) NOT IN (261,2611,262,263,500,510,520,530,531,532,533,534,535,536,537,538)" & vbCrLf & _
                                                                       "AND (ID>1 AND LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) LIKE '1')" & vbCrLf & _
                                                                       vbCrLf & "UNION ALL" & _
                                                                       vbCrLf & "SELECT Code, 'Неверный код продукции' AS Error FROM Goods WHERE" & _
                                                                       vbCrLf & "LTRIM(RTRIM(SUBSTRING(Catalog3, 166,15))) NOT IN ('200'," & _
                                                                       vbCrLf & "                                                           '2001'," & _
                                                                       vbCrLf & "                                                           '2002'," & _
                                                                       vbCrLf & "                                                           '2003'," & _
                                                                       vbCrLf & "                                                           '2004'," & _
                                                                       vbCrLf & "                                                           '2112'," & _
                                                                       vbCrLf & "                                                           '2113'," & _
                                                                       vbCrLf & "                                                           '2114'," & _
                                                                       vbCrLf & "                                                           '2115'," & _
                                                                       vbCrLf & "                                                           '2121'," & _
                                                                       vbCrLf & "                                                           '2122'," & _
                                                                       vbCrLf & "                                                           '2123'," & _
                                                                       vbCrLf & "                                                           '2124'," & _
                                                                       vbCrLf & "                                                           '2125'," & _
                                                                       vbCrLf & "                                                           '2126'," & _
                                                                       vbCrLf & "                                                           '2127'," & _
                                                                       vbCrLf & "                                                           '2128'," & _
                                                                       vbCrLf & "                                                           '2129'," & _
                                                                       vbCrLf & "                                                           '21210'," & _
                                                                       vbCrLf & "                                                           '21211'," & _
                                                                       vbCrLf & "                                                           '21212'," & _
                                                                       vbCrLf & "                                                           '21213'," & _
                                                                       vbCrLf & "                                                           '21214'," & _
                                                                       vbCrLf & "                                                           '21215'," & _
                                                                       vbCrLf & "                                                           '21216'," & _
                                                                       vbCrLf & "                                                           '21217'," & _
                                                                       vbCrLf & "                                                           '2291'," & _
                                                                       vbCrLf & "                                                           '2292'," & _
                                                                       vbCrLf & "                                                           '231'," & _
                                                                       vbCrLf & "                                                           '232'," & _
                                                                       vbCrLf & "                                                           '2321'," & _
                                                                       vbCrLf & "                                                           '2322'," & _
                                                                       vbCrLf & "                                                           '2323'," & _
                                                                       vbCrLf & "                                                           '2324'," & _
                                                                       vbCrLf & "                                                           '2325'," & _
                                                                       vbCrLf & "                                                           '2326'," & _
                                                                       vbCrLf & "                                                           '2327'," & _
                                                                       vbCrLf & "                                                           '233'," & _
                                                                       vbCrLf & "                                                           '2331'," & _
                                                                       vbCrLf & "                                                           '235'," & _
                                                                       vbCrLf & "                                                           '2351'," & _
                                                                       vbCrLf & "                                                           '236'," & _
                                                                       vbCrLf & "                                                           '237'," & _
                                                                       vbCrLf & "                                                           '252'," & _
                                                                       vbCrLf & "                                                           '2521'," & _
                                                                       vbCrLf & "                                                           '2522'," & _
                                                                       vbCrLf & "                                                           '2523'," & _
                                                                       vbCrLf & "                                                           '2601'," & _
                                                                       vbCrLf & "                                                           '2602'," & _
                                                                       vbCrLf & "                                                           '2603'," & _
                                                                       vbCrLf & "                                                           '2604'," & _
                                                                       vbCrLf & "                                                           '2605'," & _
                                                                       vbCrLf & "                                                           '2606'," & _
                                                                       vbCrLf & "                                                           '2607'," & _
                                                                       vbCrLf & "                                                           '2608'," & _
                                                                       vbCrLf & "                                                           '261'," & _
                                                                       vbCrLf & "                                                           '2611'," & _
                                                                       vbCrLf & "                                                           '2611'," & _
                                                                       vbCrLf & "                                                           '262'," & _
                                                                       vbCrLf & "                                                           '263'," & _
                                                                       vbCrLf & "                                                           '2801'," & _
                                                                       vbCrLf & "                                                           '2802'," & _
                                                                       vbCrLf & "                                                           '2803'," & _
                                                                       vbCrLf & "                                                           '2804'," & _
                                                                       vbCrLf & "                                                           '2805'," & _
                                                                       vbCrLf & "                                                           '2806'," & _
                                                                       vbCrLf & "                                                           '2807'," & _
                                                                       vbCrLf & "                                                           '2808'," & _
                                                                       vbCrLf & "                                                           '2809'," & _
                                                                       vbCrLf & "                                                           '28010'," & _
                                                                       vbCrLf & "                                                           '28011'," & _
                                                                       vbCrLf & "                                                           '28012'," & _
                                                                       vbCrLf & "                                                           '28013'," & _
                                                                       vbCrLf & "                                                           '28014'," & _
                                                                       vbCrLf & "                                                           '28015'," & _
                                                                       vbCrLf & "                                                           '330'," & _
                                                                       vbCrLf & "                                                           '3301'," & _
                                                                       vbCrLf & "                                                           '4011'," & _
                                                                       vbCrLf & "                                                           '4031'," & _
                                                                       vbCrLf & "                                                           '4032'," & _
                                                                       vbCrLf & "                                                           '4033'," & _
                                                                       vbCrLf & "                                                           '4034'," & _
                                                                       vbCrLf & "                                                           '4035'," & _
                                                                       vbCrLf & "                                                           '4036'," & _
                                                                       vbCrLf & "                                                           '4037'," & _
                                                                       vbCrLf & "                                                           '404'," & _
                                                                       vbCrLf & "                                                           '405'," & _
                                                                       vbCrLf & "                                                           '4061'," & _
                                                                       vbCrLf & "                                                           '4062'," & _
                                                                       vbCrLf & "                                                           '411'," & _
                                                                       vbCrLf & "                                                           '4111'," & _
                                                                       vbCrLf & "                                                           '4112'," & _
                                                                       vbCrLf & "                                                           '4113'," & _
                                                                       vbCrLf & "                                                           '4114'," & _
                                                                       vbCrLf & "                                                           '4121'," & _
                                                                       vbCrLf & "                                                           '4131'," & _
                                                                       vbCrLf & "                                                           '414'," & _
                                                                       vbCrLf & "                                                           '4151'," & _
                                                                       vbCrLf & "                                                           '4211'," & _
                                                                       vbCrLf & "                                                           '4212'," & _
                                                                       vbCrLf & "                                                           '4213'," & _
                                                                       vbCrLf & "                                                           '4214'," & _
                                                                       vbCrLf & "                                                           '4215'," & _
                                                                       vbCrLf & "                                                           '4216'," & _
                                                                       vbCrLf & "                                                           '4217'," & _
                                                                       vbCrLf & "                                                           '4218'," & _
                                                                       vbCrLf & "                                                           '4219'," & _
                                                                       vbCrLf & "                                                           '42110'," & _
                                                                       vbCrLf & "                                                           '42111'," & _
                                                                       vbCrLf & "                                                           '4221'," & _
                                                                       vbCrLf & "                                                           '4302'," & _
                                                                       vbCrLf & "                                                           '4312'," & _
                                                                       vbCrLf & "                                                           '4313'," & _
                                                                       vbCrLf & "                                                           '4321'," & _
                                                                       vbCrLf & "                                                           '4322'," & _
                                                                       vbCrLf & "                                                           '440'," & _
                                                                       vbCrLf & "                                                           '4401'," & _
                                                                       vbCrLf & "                                                           '4402'," & _
                                                                       vbCrLf & "                                                           '441'," & _
                                                                       vbCrLf & "                                                           '4411'," & _
                                                                       vbCrLf & "                                                           '4422'," & _
                                                                       vbCrLf & "                                                           '4421'," & _
                                                                       vbCrLf & "                                                           '443'," & _
                                                                       vbCrLf & "                                                           '4501'," & _
                                                                       vbCrLf & "                                                           '4531'," & _
                                                                       vbCrLf & "                                                           '4611'," & _
                                                                       vbCrLf & "                                                           '4612'," & _
                                                                       vbCrLf & "                                                           '4613'," & _
                                                                       vbCrLf & "                                                           '4614'," & _
                                                                       vbCrLf & "                                                           '4615'," & _
                                                                       vbCrLf & "                                                           '4616'," & _
                                                                       vbCrLf & "                                                           '4617'," & _
                                                                       vbCrLf & "                                                           '4618'," & _
                                                                       vbCrLf & "                                                           '4619'," & _
                                                                       vbCrLf & "                                                           '46110'," & _
                                                                       vbCrLf & "                                                           '46111'," & _
                                                                       vbCrLf & "                                                           '4621'," & _
                                                                       vbCrLf & "                                                           '4622'," & _
                                                                       vbCrLf & "                                                           '4623'," & _
                                                                       vbCrLf & "                                                           '4624'," & _
                                                                       vbCrLf & "                                                           '4625'," & _
                                                                       vbCrLf & "                                                           '4626'," & _
                                                                       vbCrLf & "                                                           '4627'," & _
                                                                       vbCrLf & "                                                           '4628'," & _
                                                                       vbCrLf & "                                                           '4629'," & _
                                                                       vbCrLf & "                                                           '46210'," & _
                                                                       vbCrLf & "                                                           '500'," & _
                                                                       vbCrLf & "                                                           '510'," & _
                                                                       vbCrLf & "                                                           '520'," & _
                                                                       vbCrLf & "                                                           '530'," & _
                                                                       vbCrLf & "                                                           '531'," & _
                                                                       vbCrLf & "                                                           '532'," & _
                                                                       vbCrLf & "                                                           '533'," & _
                                                                       vbCrLf & "                                                           '534'," & _
                                                                       vbCrLf & "                                                           '535'," & _
                                                                       vbCrLf & "                                                           '536'," & _
                                                                       vbCrLf & "                                                           '537'," & _
                                                                       vbCrLf & "                                                           '538'" & _
                                                                       vbCrLf & "                                                            {0}" & _
                                                                       vbCrLf & "                                                            )" & vbCrLf & _
                                                                       "AND (ID>1 AND LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) LIKE '1')" & vbCrLf & _
                                                                       vbCrLf & "UNION ALL" & _
                                                                       vbCrLf & "SELECT Code, 'Возможно не указан признак алкоголя' AS Error FROM Goods WHERE" & _
                                                                       " SUBSTRING(Catalog3,136,15)='' AND" & _
                                                                       " (LTRIM(RTRIM(SUBSTRING(Catalog3,151,15)))<>'' OR" & _
                                                                       " LTRIM(RTRIM(SUBSTRING(Catalog3, 166,15)))<>'') AND ID>1 UNION ALL" & _
                                                                       " SELECT G.Code, 'Нет карточки импортера' FROM Goods G WHERE RTRIM(LTRIM(SUBSTRING(G.Catalog3,106,15)))<>'' AND (SELECT [Value] FROM Configuration WHERE [Key]='configkey23' AND UserId=-1)<2 AND " & _
                                                                       " LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1' AND" & _
                                                                       " (RTRIM(LTRIM(SUBSTRING(G.Catalog3,106,15))) NOT IN" & _
                                                                       " (SELECT CardNumber FROM Partners WHERE ID>1 AND CardNumber<>''))" & _
                                                                       " AND (LTRIM(RTRIM(SUBSTRING(G.Catalog3, 106, 15))) NOT IN" & _
                                                                       " (Select SUBSTRING(P.BankVatCode, Instr(1, P.BankVATCode, LTRIM(RTRIM(SUBSTRING(G.Catalog3, 106, 15)))),12) from partners P where " & _
                                                                       " P.BankVatCode <> '' AND LTRIM(RTRIM(SUBSTRING(G.Catalog3, 106, 15)))  <> ''))" & _
                                                                       " UNION ALL" & _
                                                                       " SELECT G.Code, 'Нет карточки производителя' FROM Goods G WHERE RTRIM(LTRIM(SUBSTRING(G.Catalog3,121,15)))<>'' AND (SELECT [Value] FROM Configuration WHERE [Key]='configkey23' AND UserId=-1)<2 AND " & _
                                                                       " LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1' AND" & _
                                                                       " (RTRIM(LTRIM(SUBSTRING(G.Catalog3,121,15))) NOT IN" & _
                                                                       " (SELECT CardNumber FROM Partners WHERE ID>1 AND CardNumber<>''))" & _
                                                                       " AND (LTRIM(RTRIM(SUBSTRING(G.Catalog3, 121, 15))) NOT IN" & _
                                                                       " (Select SUBSTRING(P.BankVatCode, Instr(1, P.BankVATCode, LTRIM(RTRIM(SUBSTRING(G.Catalog3, 121, 15)))),12) from partners P where " & _
                                                                       " P.BankVatCode <> '' AND LTRIM(RTRIM(SUBSTRING(G.Catalog3, 121, 15)))  <> ''))" & _
                                                                       " UNION ALL" & _
                                                                       " SELECT G.Code, 'Производитель. Не указан' FROM Goods G WHERE RTRIM(LTRIM(SUBSTRING(G.Catalog3,121,15)))='' AND (SELECT [Value] FROM Configuration WHERE [Key]='configkey23' AND UserId=-1)<2 AND " & _
                                                                       " LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1'" & _
                                                                       " UNION ALL" & _
                                                                       " SELECT G.Code, 'Импортер. Не указан' FROM Goods G WHERE RTRIM(LTRIM(SUBSTRING(G.Catalog3,121,15))) like '05%' AND RTRIM(LTRIM(SUBSTRING(G.Catalog3,106,15))) = '' AND (SELECT [Value] FROM Configuration WHERE [Key]='configkey23' AND UserId=-1)<2 AND " & _
                                                                       " LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1'", _
                                                                       IIf(IgnoreInactiveCodes, ", '211', '212', '229', '230', '234', '238', '239', '241', '242', '250', '251', '260', '270', '280', '331', '400', '401', '402', '403', '406', '410', '412', '413', '415', '416', '420', '421', '422', '430', '431', '432', '442', '450', '451', '452', '453', '460', '461', '462'", "")))

            ' Access version of the four partner checks, using the same rules as the SQL Server
            ' query. INN is Bulstat shorter than 10, KPP is TaxNo shorter than 9. Manufacturers
            ' are checked only with an empty BankVATName and a CardNumber not starting with "05".
            ' PartnersGroupIn is pasted in the same way.
            Dim data1 As DataSet = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT DISTINCT P.Code, 'ИНН поставщика не заполнен или указан не верно'" & _
                                                          " FROM Operations Op, Partners P WHERE P.ID=Op.PartnerID AND Op.Opertype=1" & _
                                                          " AND Op.GoodID IN" & _
                                                          " (SELECT G.ID FROM Goods G WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & _
                                                          " AND (P.Bulstat='' OR LEN(P.Bulstat)<10)" & _
                                                          " AND P.GroupID IN (" & PartnersGroupIn & ")" & _
                                                          " UNION ALL" & _
                                                          " SELECT DISTINCT P.Code, 'КПП поставщика не заполнен или указан не верно'" & _
                                                          " FROM Operations Op, Partners P WHERE P.ID=Op.PartnerID AND Op.Opertype=1" & _
                                                          " AND Op.GoodID IN" & _
                                                          " (SELECT G.ID FROM Goods G WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & _
                                                          " AND (P.TaxNo='' OR LEN(P.TaxNo)<9)" & _
                                                          " AND P.GroupID IN (" & PartnersGroupIn & ")" & _
                                                          " UNION ALL" & _
                                                          " SELECT P.Code, 'ИНН производителя не заполнен или указан не верно'" & _
                                                          " FROM Partners P WHERE CardNumber IN" & _
                                                          " (SELECT LTRIM(RTRIM(SUBSTRING(G.Catalog3,121,15))) FROM Goods G" & _
                                                          " WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & _
                                                          " AND P.CardNumber<>'' AND P.BankVATName='' AND (P.Bulstat='' OR LEN(P.Bulstat)<10)" & _
                                                          " AND P.CardNumber NOT LIKE '05%'" & _
                                                          " AND P.GroupID IN (" & PartnersGroupIn & ")" & _
                                                          " UNION ALL" & _
                                                          " SELECT P.Code, 'КПП производителя не заполнен или указан не верно.'" & _
                                                          " FROM Partners P WHERE CardNumber IN" & _
                                                          " (SELECT LTRIM(RTRIM(SUBSTRING(G.Catalog3,121,15))) FROM Goods G" & _
                                                          " WHERE LTRIM(RTRIM(SUBSTRING(Catalog3,136,15))) like '1')" & _
                                                          " AND P.CardNumber<>'' AND P.BankVATName='' AND (P.TaxNo='' OR LEN(P.TaxNo)<9)" & _
                                                          " AND P.CardNumber NOT LIKE '05%'" & _
                                                          " AND P.GroupID IN (" & PartnersGroupIn & ")")

            ' Проверяем товары
            If data.Tables(0).Rows.Count > 0 Then
                ' The branches match the SQL Server query. "Производитель. Не указан" reports
                ' flagged goods whose field at 121 is empty. "Импортер. Не указан" reports flagged
                ' goods whose field at 121 starts with "05" while 106 is empty. Both are gated by
                ' configkey23, like the card checks. In the card lookups, Instr(1, …) returns 0
                ' when the card does not occur in BankVATCode. Rows are read in the order
                ' returned, with no ORDER BY.
                For i As Integer = 0 To data.Tables(0).Rows.Count - 1
                    ' This is the same first-entry test as in the SQL Server loops. goodsErrors is
                    ' still empty here, because the SQL Server block did not run for this
                    ' DatabaseType.
                    If goodsErrors.ToString = Nothing Then
                        ' The Access output uses a different format from SQL Server. Entries are
                        ' "Code(error text)" with no spaces, joined by ", " on a single line.
                        goodsErrors = goodsErrors + data.Tables(0).Rows(i).Item(0) + "(" + data.Tables(0).Rows(i).Item(1) + ")"
                    Else
                        ' For example, the rows ("100", "Неверный код продукции") and ("101",
                        ' "Производитель. Не указан") produce "100(Неверный код продукции),
                        ' 101(Производитель. Не указан)". In the log call below, the header is
                        ' joined straight to this text with no line break, so the first entry
                        ' follows the colon directly.
                        goodsErrors = (goodsErrors + ", ") + data.Tables(0).Rows(i).Item(0) + "(" + data.Tables(0).Rows(i).Item(1) + ")"
                    End If
                Next i
                ' For Access the goods errors are only logged. No message box is shown.
                Managers.Logger.RegisterMessage(Me, "Ошибки в следующих товарах, <код товара (ошибка)>:" & goodsErrors)
            End If

            ' Проверяем партнеров
            If data1.Tables(0).Rows.Count > 0 Then
                ' Rows come from the Access partner query in the same (Code, message) shape as the
                ' SQL Server one. A partner can again appear up to four times, with different
                ' messages.
                For i As Integer = 0 To data1.Tables(0).Rows.Count - 1
                    ' partnersErrors is still empty on the first row, because the SQL Server block
                    ' did not run. Only that first row therefore takes the branch without a
                    ' separator.
                    If partnersErrors.ToString = Nothing Then
                        ' For example, a first row ("P1", "КПП поставщика не заполнен или указан
                        ' не верно") gives "P1(КПП поставщика не заполнен или указан не верно)".
                        partnersErrors = partnersErrors + data1.Tables(0).Rows(i).Item(0) + "(" + data1.Tables(0).Rows(i).Item(1) + ")"
                    Else
                        ' The separator here is ", " with no line break, so long lists end up as
                        ' one log line.
                        partnersErrors = (partnersErrors + ", ") + data1.Tables(0).Rows(i).Item(0) + "(" + data1.Tables(0).Rows(i).Item(1) + ")"
                    End If
                Next i
                ' For Access the partner errors are only logged as well, in the same single-line
                ' format as the goods errors.
                Managers.Logger.RegisterMessage(Me, "Ошибки в следующих партнерах, <код партнера (ошибка)>:" & partnersErrors)
            End If
        End If

        ' printerName is declared outside the loop, so For Each reuses this variable as its
        ' control variable. The empty start value is overwritten on the first pass and is never
        ' read.
        Dim printerName As String = ""
        ' Every installed printer name is added as a string, in the order the spooler reports
        ' them. The entry at index 0 is removed further down.
        For Each printerName In PrinterSettings.InstalledPrinters
            ' Names are added as plain strings, so each item's text is the printer name as
            ' reported. Load fires once per form, so the names are not added twice. No item is
            ' selected yet; selection waits until after the removal further down.
            Me.cmbPrinters.Items.Add(printerName)
        Next

        ' Read company's settings
        ReadCompanyInfo()

        ' Читаем из таблицы и восстанавливаем последний сформированный период и тип декларации
        Dim Declaration1 As String = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT TOP 1 [Value] FROM [Configuration] WHERE [key]='configkey0217'")
        ' In Visual Basic, comparing a String with Nothing using = is also true for an empty
        ' string. So both a missing setting row and an empty value take the default branch.
        If Declaration1 = Nothing Then
            ' Setting SelectedIndex raises SelectedIndexChanged, so any handler for this combo
            ' runs here, before cmbPeriod and udYear get their defaults. Index 0 is the first
            ' item, whose Value is DeclarationTypes.Declaration37.
            Me.cmbDeclarationType.SelectedIndex = 0
            ' This default year is set only when no setting is stored. A stored setting takes its
            ' year from the value itself.
            Me.udYear.Value = DateAndTime.Now.Year
            ' "MM-dd" is zero-padded, so comparing these strings orders them the same way as
            ' calendar dates. For example, "02-15" falls between "01-01" and "03-31". The mapping
            ' is: January to March select period index 3, April to June index 0, July to September
            ' index 1, and October to December index 2.
            If (Format(DateAndTime.Now, "MM-dd") >= "01-01") And (Format(DateAndTime.Now, "MM-dd") <= "03-31") Then
                ' The index is picked from the current date only, for a setting that is missing or
                ' empty. In the first quarter udYear is set to the previous year, to match the
                ' fourth quarter selected here.
                Me.cmbPeriod.SelectedIndex = 3
                ' In February of year Y, "02-15" falls in this range, so period index 3 is chosen
                ' and udYear becomes Y − 1, replacing the value set just above. "02-29" also lies
                ' between "01-01" and "03-31", so a leap day is covered. Every possible "MM-dd"
                ' matches exactly one of the four ranges.
                Me.udYear.Value = DateAndTime.Now.Year - 1
            ElseIf Format(DateAndTime.Now, "MM-dd") >= "04-01" And Format(DateAndTime.Now, "MM-dd") <= "06-30" Then
                ' For "05-10", period index 0 is chosen and udYear keeps the current year set
                ' above.
                Me.cmbPeriod.SelectedIndex = 0
            ElseIf Format(DateAndTime.Now, "MM-dd") >= "07-01" And Format(DateAndTime.Now, "MM-dd") <= "09-30" Then
                ' For "08-20", period index 1 is chosen, again in the current year.
                Me.cmbPeriod.SelectedIndex = 1
            ElseIf Format(DateAndTime.Now, "MM-dd") >= "10-01" And Format(DateAndTime.Now, "MM-dd") <= "12-31" Then
                ' For "12-31", the highest possible value, period index 2 is chosen. Since every
                ' date falls in one range, cmbPeriod always ends with a selection in this branch.
                Me.cmbPeriod.SelectedIndex = 2
            End If
        Else
            ' The length is checked first because Mid with a start past the end returns an empty
            ' string, and converting an empty string to Integer throws. With at least two
            ' characters, each Mid call gets exactly one character.
            If Declaration1.Length >= 2 Then
                ' The first two characters of the stored setting are used as item indexes, the
                ' first for the declaration type and the second for the period. Each is a single
                ' digit, so only indexes 0 to 9 can be restored. For example, a value beginning
                ' "03" selects type index 0 and period index 3. A non-digit character fails the
                ' implicit conversion to Integer, and an index past the item count throws. Neither
                ' case is caught here, so the exception leaves Load.
                Me.cmbDeclarationType.SelectedIndex = Mid(Declaration1.ToString, 1, 1)
                ' Period is restored after type, so any handler on the type combo runs while
                ' cmbPeriod still shows its earlier selection. In the default branch's mapping,
                ' index 3 is what January to March selects, 0 April to June, 1 July to September
                ' and 2 October to December.
                Me.cmbPeriod.SelectedIndex = Mid(Declaration1.ToString, 2, 1)
            End If

            ' Greater than 5 means at least six characters, so positions 3 to 6 all exist. For
            ' example, "13" followed by a four-digit year restores type index 1, period index 3
            ' and that year. Characters after the sixth are ignored.
            If Declaration1.Length > 5 Then
                ' Only the year assignment is guarded here. The four-character text is converted
                ' implicitly to udYear's Decimal Value, so text such as "ab12" throws and the
                ' Catch takes over.
                Try
                    ' Characters 3 to 6 hold the year. Text that does not convert to a number, or
                    ' a year outside udYear's Minimum and Maximum, throws and falls back to the
                    ' current year. A stored value of 2 to 5 characters leaves udYear at its
                    ' designer default. A single character restores nothing, so both combos stay
                    ' unselected.
                    Me.udYear.Value = Mid(Declaration1.ToString, 3, 4)
                Catch ex As Exception
                    ' The fallback year comes from the clock at the moment the stored year fails
                    ' to apply.
                    Me.udYear.Value = DateTime.Now.Year
                End Try
            End If
        End If

        ' Assigns the date as "yyyy-MM-dd" text, which is converted back to a Date. The round trip
        ' drops the time of day, so the end date is today at midnight.
        Me.dtpDateEnd.Value = Format(Now, "yyyy-MM-dd")

        ' Both the removal and the selection are inside this Try. A failure in either ends in the
        ' message below instead of leaving Load.
        Try
            ' RemoveAt(0) on an empty list would throw, and this test avoids that. With no
            ' printers at all, the message is reached only through the failing selection.
            If Me.cmbPrinters.Items.Count > 0 Then
                ' The first printer in InstalledPrinters order is removed from the list before a
                ' selection is made. When it was the only one, the list is left empty.
                Me.cmbPrinters.Items.RemoveAt(0)
            End If
            ' With an empty list, setting SelectedIndex to 0 throws ArgumentOutOfRangeException.
            ' The Catch turns that into the message below, covering both no printers at all and
            ' only one printer.
            Me.cmbPrinters.SelectedIndex = 0
        Catch
            ' The parameterless Catch handles any exception from RemoveAt or SelectedIndex. After
            ' the message the form still opens with cmbPrinters unselected, and the OK-button step
            ' below still runs.
            MsgBox("Не найдено доступных принтеров в системе. Проверьте работает ли служба диспетчер печати и есть ли установленные принтеры.")
        End Try

        ' Кнопка OK активна, только если есть хотя бы один объект
        If Me.dgvObjects.Rows.Count <> 0 Then
            ' Loading enables the button only here (adding or deleting objects sets it again). When
            ' dgvObjects has no rows at this point, OK keeps its designer state.
            Me.btnOK.Enabled = True
        End If
    End Sub


End Class
