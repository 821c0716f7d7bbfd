' Populates the setup form's drop-down lists with their fixed choices. FillCombos is the single
' entry point. It calls helpers that mostly end in FillCommonCombo. The exceptions are the
' language and country lists, which bind a key/value collection, and the theme list, which reads
' the Skins folder and the current skin from currentGlobalSettings. Most lists are plain text
' items whose position carries the meaning, so reordering an array changes what each index stands
' for. A few properties expose a default database login, the dialog result and a lazily created,
' class-wide device manager setup.
Imports Telbebex.Common
Imports System.IO
Imports Telbebex.Controls
Imports Telbebex.Resources
Imports System.Resources.ResXResourceReader

Namespace Setup
Partial Public Class SetupForm
    Inherits Telbebex.Controls.MIForm

#Region " Properties "

    ''' <summary>
    ''' Chooses the default login from the database type held in currentGlobalSettings. MSDE and
    ''' MSSQL share "sa", MySQL gets "root", and any other type yields an empty string. The value
    ''' therefore follows whatever the database type setting is at the moment of reading.
    ''' </summary>
    Private ReadOnly Property DefaultDBUserName() As String
        Get
            Select Case currentGlobalSettings.DatabaseType
                Case TDBAccessType.MSDE, TDBAccessType.MSSQL
                    Return "sa"
                Case TDBAccessType.MySQL
                    Return "root"
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Read-only view of m_result. This property never assigns it, so it reports whatever value the
    ''' rest of the form last stored there.
    ''' </summary>
    Public ReadOnly Property FormResult() As SetupForm.SaveDialogResult
        Get
            Return m_result
        End Get
    End Property

    ''' <summary>
    ''' Shared across all SetupForm instances. The getter creates a new DeviceManagerSetup on first
    ''' read, or again after the setter stored Nothing, so a read never returns Nothing.
    ''' </summary>
    Public Shared Property Setup() As DeviceManagerSettings.DeviceManagerSetup
        Get
            If m_setup Is Nothing Then
                m_setup = New DeviceManagerSettings.DeviceManagerSetup
            End If
            Return m_setup
        End Get
        Set(ByVal value As DeviceManagerSettings.DeviceManagerSetup)
            m_setup = value
        End Set
    End Property

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Gives every on/off list the same two entries in the same order: inactive at index 0 and
    ''' active at index 1. A selected index of 0 or 1 can therefore stand for the flag value.
    ''' </summary>
    Private Sub FillBooleanCombo(ByRef cbBoolean As MIComboBox)
        cbBoolean.Items.Clear()
        FillCommonCombo(cbBoolean, New String() {Dictionary.GetResource("strNoActive"), _
                                                     Dictionary.GetResource("strActive")})
    End Sub

    ''' <summary>
    ''' Index 0 is the localized standard format. From index 1 on, index n holds a pattern with n -
    ''' 1 decimal places. For example, index 3 is "0.00" (two places) and index 7 is "0.000000" (six
    ''' places).
    ''' </summary>
    Private Sub FillFormatCombo(ByRef cbFormat As MIComboBox)
        cbFormat.Items.Clear()
        FillCommonCombo(cbFormat, New String() {Dictionary.GetResource("strStandard"), _
                                                "0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000"})
    End Sub

    ''' <summary>
    ''' Replaces the list's contents with arrItems in array order, so item i of the combo is
    ''' arrItems(i). An empty array leaves the list empty, and a Nothing array throws when the loop
    ''' starts.
    ''' </summary>
    Private Sub FillCommonCombo(ByRef cbCommon As MIComboBox, ByVal arrItems() As String)
        cbCommon.Items.Clear()
        For Each Str As String In arrItems
            cbCommon.Items.Add(Str)
        Next

    End Sub

    ''' <summary>
    ''' Maps each GlobalLanguage value, stored as its Int32 number, to its localized name. Adding a
    ''' language twice would make Add throw ArgumentException, because dictionary keys must be
    ''' unique.
    ''' </summary>
    Private Sub FillLanguageCombo()
        Dim langDict As New Generic.Dictionary(Of Int32, String)
        langDict.Add(GlobalLanguage.Albanian, Dictionary.GetResource("strAlbanian"))
        langDict.Add(GlobalLanguage.Armenia, Dictionary.GetResource("strArmenian"))
        langDict.Add(GlobalLanguage.Bulgarian, Dictionary.GetResource("strBulgarian"))
        langDict.Add(GlobalLanguage.English, Dictionary.GetResource("strEnglish"))
        langDict.Add(GlobalLanguage.EnglishUS, Dictionary.GetResource("strEnglishUS"))
        langDict.Add(GlobalLanguage.Georgian, Dictionary.GetResource("strGeorgian"))
        langDict.Add(GlobalLanguage.German, Dictionary.GetResource("strGerman"))
        langDict.Add(GlobalLanguage.Greek, Dictionary.GetResource("strGreek"))
        langDict.Add(GlobalLanguage.Latvian, Dictionary.GetResource("strLatvian"))
        langDict.Add(GlobalLanguage.Polish, Dictionary.GetResource("strPolish"))
        langDict.Add(GlobalLanguage.Romanian, Dictionary.GetResource("strRomanian"))
        langDict.Add(GlobalLanguage.Russian, Dictionary.GetResource("strRussian"))
        langDict.Add(GlobalLanguage.Serbian, Dictionary.GetResource("strSerbian"))
        langDict.Add(GlobalLanguage.Spanish, Dictionary.GetResource("strSpanish"))
        langDict.Add(GlobalLanguage.Turkish, Dictionary.GetResource("strTurkish"))
        langDict.Add(GlobalLanguage.Ukrainian, Dictionary.GetResource("strUkrainian"))
        langDict.Add(GlobalLanguage.Finnish, Dictionary.GetResource("strFinnish"))
        langDict.Add(GlobalLanguage.Arabic, Dictionary.GetResource("strArabic"))
        langDict.Add(GlobalLanguage.Turkmen, Dictionary.GetResource("strTurkmen"))
        ' The binding source wraps the dictionary's key/value pairs. The localized name is shown,
        ' and SelectedValue returns the language number, so the language is identified by number
        ' rather than by the item's position.
        cbLanguage.DataSource = New BindingSource(langDict, "")
        cbLanguage.DisplayMember = "Value"
        cbLanguage.ValueMember = "Key"
    End Sub

    ''' <summary>
    ''' Keys on the localized country name, so the SortedList orders entries alphabetically by that
    ''' text in the current language, whatever order the Add calls use. The Integer value is the
    ''' country's number. Two names resolving to the same text would make Add throw
    ''' ArgumentException.
    ''' </summary>
    Private Sub FillCountryCombo()
        Dim countries As New SortedList(Of String, Integer)
        countries.Add(Dictionary.GetResource("strBulgaria"), 0)
        countries.Add(Dictionary.GetResource("strRussia"), 1)
        countries.Add(Dictionary.GetResource("strKenya"), 2)
        countries.Add(Dictionary.GetResource("strRomania"), 3)
        countries.Add(Dictionary.GetResource("strMalta"), 4)
        countries.Add(Dictionary.GetResource("strGreece"), 5)
        countries.Add(Dictionary.GetResource("strCyprus"), 6)
        countries.Add(Dictionary.GetResource("strUnitedKingdom"), 26)
        countries.Add(Dictionary.GetResource("strKazakhstan"), 7)
        countries.Add(Dictionary.GetResource("strMoldova"), 8)
        countries.Add(Dictionary.GetResource("strBelarus"), 9)
        countries.Add(Dictionary.GetResource("strUSA"), 10)
        countries.Add(Dictionary.GetResource("strCanada"), 11)
        countries.Add(Dictionary.GetResource("strArmenia"), 12)
        countries.Add(Dictionary.GetResource("strGeorgia"), 13)
        countries.Add(Dictionary.GetResource("strSpain"), 14)
        countries.Add(Dictionary.GetResource("strMexico"), 15)
        countries.Add(Dictionary.GetResource("strAustria"), 16)
        countries.Add(Dictionary.GetResource("strLatvia"), 28)
        countries.Add(Dictionary.GetResource("strUkraine"), 17)
        countries.Add(Dictionary.GetResource("strTanzania"), 18)
        countries.Add(Dictionary.GetResource("strSouthAfrica"), 19)
        countries.Add(Dictionary.GetResource("strRwanda"), 20)
        countries.Add(Dictionary.GetResource("strUAE"), 27)
        countries.Add(Dictionary.GetResource("strGermany"), 21)
        countries.Add(Dictionary.GetResource("strTurkey"), 22)
        countries.Add(Dictionary.GetResource("strAzerbaijan"), 23)
        countries.Add(Dictionary.GetResource("strPoland"), 24)
        countries.Add(Dictionary.GetResource("strZambia"), 25)
        countries.Add(Dictionary.GetResource("strOman"), 29)
        countries.Add(Dictionary.GetResource("strCuba"), 30)
        countries.Add(Dictionary.GetResource("strFinland"), 31)
        countries.Add(Dictionary.GetResource("strKyrgyzstan"), 32)
        countries.Add(Dictionary.GetResource("strSaudiArabia"), 33)
        countries.Add(Dictionary.GetResource("strTurkmenistan"), 34)
        countries.Add(Dictionary.GetResource("strUniversal1"), 35)
        countries.Add(Dictionary.GetResource("strKuwait"), 36)
        countries.Add(Dictionary.GetResource("strBahrain"), 37)
        countries.Add(Dictionary.GetResource("strNigeria"), 38)
        countries.Add(Dictionary.GetResource("strUzbekistan"), 39)
        countries.Add(Dictionary.GetResource("strUganda"), 40)
        countries.Add(Dictionary.GetResource("strMalawi"), 41)
        countries.Add(Dictionary.GetResource("strIreland"), 42)
        countries.Add(Dictionary.GetResource("strZimbabwe"), 43)
        countries.Add(Dictionary.GetResource("strNamibia"), 44)
        ' Unlike the language list, the name is the key here, so DisplayMember is "Key" and
        ' ValueMember is "Value". SelectedValue returns the country number; for example, the
        ' United Kingdom entry gives 26 wherever it sorts.
        cbCountry.DataSource = New BindingSource(countries, "")
        cbCountry.DisplayMember = "Key"
        cbCountry.ValueMember = "Value"
    End Sub

    ''' <summary>
    ''' Builds the theme list with the built-in standard theme first, at index 0. Any skins
    ''' SkinManager reports follow when a Skins folder exists under config.ApplicationPath. An
    ''' exception anywhere in this block falls back to the standard entry alone.
    ''' </summary>
    Private Sub FillThemeCombo()
        Try
            Dim themedir As String = Path.Combine(config.ApplicationPath, "Skins")
            Dim dirInfo As New DirectoryInfo(themedir)
            ' Without the Skins folder, only the standard theme is offered, and m_themes is
            ' rebuilt to hold just that entry, matching the single combo item. Returning early
            ' skips the final selection check, since index 0 is already selected.
            If Not dirInfo.Exists Then
                cbTheme.Items.Clear()
                m_themes.Clear()
                Dim vista As Themes
                vista.ThemeName = Dictionary.GetResource("strDocStyle00")
                vista.FileName = "standard"
                m_themes.Add(vista)
                cbTheme.Items.Add(Dictionary.GetResource("strDocStyle00"))
                cbTheme.SelectedIndex = 0
                Return
            Else
                ' The folder exists, so the standard entry goes first to keep index 0 as the
                ' standard theme. The skin display names then follow in the order
                ' SkinManager.SkinNames returns them.
                cbTheme.Items.Clear()
                Dim vista As Themes
                vista.ThemeName = Dictionary.GetResource("strDocStyle00")
                vista.FileName = "standard"
                m_themes.Add(vista)
                cbTheme.Items.Add(Dictionary.GetResource("strDocStyle00"))

                cbTheme.Items.AddRange(SkinManager.SkinNames)
                ' The stored skin is matched by its display name. An empty name selects the
                ' standard theme; otherwise the item with the same text is selected.
                Dim skinDisplayName As String = SkinManager.GetSkinDisplayName(currentGlobalSettings.Skin)
                If skinDisplayName = String.Empty Then
                    cbTheme.SelectedIndex = 0
                Else
                    cbTheme.SelectedItem = skinDisplayName
                End If
            End If
        Catch ex As Exception
            ' The fallback reselects by looking up the standard text, which is now the list's only
            ' item, so the index found is 0. ApplySkin is then switched off.
            Dim lastSkin As String = Dictionary.GetResource("strDocStyle00")
            cbTheme.Items.Clear()
            cbTheme.Items.Add(Dictionary.GetResource("strDocStyle00"))
            cbTheme.SelectedIndex = cbTheme.Items.IndexOf(lastSkin)
            SkinManager.ApplySkin = False
        End Try
        ' Covers the case where the stored skin name matched no item and nothing ended up
        ' selected; the standard theme at index 0 becomes the selection.
        If cbTheme.SelectedIndex < 0 Then
            cbTheme.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills every drop-down on the form in one pass. Each call replaces its list's items, except
    ''' cbScanner, whose entries are added without clearing first.
    ''' </summary>
    Private Sub FillCombos()
        FillBooleanCombo(cbNegativeQtty)
        FillBooleanCombo(cbVATPrice)
        FillBooleanCombo(cbAutoComplete)
        FillBooleanCombo(cbAssistant)
        FillBooleanCombo(cbSerialization)
        FillBooleanCombo(cbToolbar)
        FillBooleanCombo(cbStatusbar)
        FillBooleanCombo(cbWizard)
        FillBooleanCombo(cbWarningSaveChages)
        FillBooleanCombo(cbColoredInvalidQtty)
        FillBooleanCombo(cbCodeSort)
        FillBooleanCombo(cbDelInvoice)
        FillBooleanCombo(cbWriteOffByPriceOut)
        FillBooleanCombo(cbMixedPayment)
        FillBooleanCombo(cbCompleteRevision)
        FillBooleanCombo(cbPrintZeroPay)
        FillBooleanCombo(chPrintLot)
        FillBooleanCombo(cbPrintPreview)
        FillBooleanCombo(cbClientDisplayInfo)
        FillBooleanCombo(cbHideQuantityInGoods)
        FillBooleanCombo(cbHideDeliveryPricesInGoods)
        FillBooleanCombo(cbDocsbyObjects)
        FillBooleanCombo(cbCheckForUpdates)
        FillBooleanCombo(cbAllowPMSSSync)

        FillBooleanCombo(cbPriceRulesActive)
        FillBooleanCombo(cbPriceRulesPreview)

        ' VAT
        FillBooleanCombo(cbVATRegistration)

        ' OSS Registration
        FillBooleanCombo(cbOSSRegistration)

        FillBooleanCombo(cmbAllowSaleWithNoPrice)
        FillBooleanCombo(cmbAllowChangeSalePrice)
        FillBooleanCombo(cmbAutoPrepaid)
        FillBooleanCombo(cmbLogAdvancedData)

        ' Price and quantity formats share the same eight entries, so the same index means the
        ' same pattern in both lists.
        FillFormatCombo(cbPriceFormat)
        FillFormatCombo(cbQttyFormat)
        ' Literal default quantities: index 0 is "0" and index 1 is "1".
        FillCommonCombo(cbDefaultQtty, New String() {"0", "1"})
        ' Ten entries: disabledString, a field of this class, at index 0, then nine localized
        ' period texts running from today to this year.
        FillCommonCombo(cmbOperationsLockMode, New String() {disabledString, _
                                                              Dictionary.GetResource("strToday"), _
                                                              Dictionary.GetResource("strYesterday"), _
                                                              Dictionary.GetResource("strThreeDaysAgo"), _
                                                              Dictionary.GetResource("strFiveDaysAgo"), _
                                                              Dictionary.GetResource("strSevenDaysAgo"), _
                                                              Dictionary.GetResource("strFifteenDaysAgo"), _
                                                              Dictionary.GetResource("strThisWeek"), _
                                                              Dictionary.GetResource("strThisMonth"), _
                                                              Dictionary.GetResource("strThisYear")})
        FillCommonCombo(cbAutoProduce, New String() {Dictionary.GetResource("strNoActive"), _
                                                         Dictionary.GetResource("strProductNameShort"), _
                                                         Dictionary.GetResource("strWarehouseProAndLight")})
        FillCommonCombo(cbTransferPriceOut, New String() {Dictionary.GetResource("strByDeliveryPrice"), _
                                                          Dictionary.GetResource("strBySalesPricesOfSender"), _
                                                          Dictionary.GetResource("strBySalesPricesOfRecipient")})
        FillCommonCombo(cbFiscalReceiptCalculationMode, New String() {Dictionary.GetResource("strStandardMethod"), _
                                                          Dictionary.GetResource("strAlternativeMethod"), _
                                                          Dictionary.GetResource("strSummarizedMethod")})
        ' Discount
        FillCommonCombo(cbDiscountMethod, New String() {Dictionary.GetResource("strStandardMethod"), _
                                                        Dictionary.GetResource("strAlternativeMethod")})
        ' Six methods. FIFO, LIFO and FEFO are literal text shown untranslated in every language,
        ' while the others come from resources; FEFO sits last, at index 5.
        FillCommonCombo(cbWorkMethod, New String() {Dictionary.GetResource("strAveragePrice"), _
                                                        Dictionary.GetResource("strLastDeliveryPrice"), _
                                                        "FIFO", _
                                                        "LIFO", _
                                                        Dictionary.GetResource("strChoice"), _
                                                        "FEFO"})
        FillCommonCombo(cbAutoBackup, New String() {Dictionary.GetResource("strNever"), _
                                                    Dictionary.GetResource("str15min"), _
                                                    Dictionary.GetResource("str30min"), _
                                                    Dictionary.GetResource("str1h"), _
                                                    Dictionary.GetResource("str2h"), _
                                                    Dictionary.GetResource("str4h"), _
                                                    Dictionary.GetResource("str8h")})

        FillLanguageCombo()
        FillCountryCombo()

        FillCommonCombo(cbPaymentMethod, New String() {Dictionary.GetResource("strPayMethodClientPaidAll"), _
                                                       Dictionary.GetResource("strPayMethodPaymentWindowManual"), _
                                                       Dictionary.GetResource("strPayMethodPaymentWindowAuto"), _
                                                       Dictionary.GetResource("strPayMethodAllasDuty")})
        FillCommonCombo(cbRevisionPayment, New String() {Dictionary.GetResource("strByDeliveryPrice"), _
                                                         Dictionary.GetResource("strBySalePrice")})
        FillCommonCombo(cbStandartPrinter, New String() {Dictionary.GetResource("strEver"), _
                                                         Dictionary.GetResource("strQuestion"), _
                                                         Dictionary.GetResource("strNever")})

        ' The displayed number equals index + 1; for example, index 2 reads "3 " followed by the
        ' plural copies text. Index 0 uses the singular resource instead.
        FillCommonCombo(cbDocumentsCopies, New String() {"1 " & Dictionary.GetResource("strCrystalCopy"), _
                                                        "2 " & Dictionary.GetResource("strCopies"), _
                                                        "3 " & Dictionary.GetResource("strCopies")})

        ' Default form style
        FillCommonCombo(cbDocStyle, New String() {Dictionary.GetResource("strClassicSkinName"), _
                                                  Dictionary.GetResource("strDocStyle01"), _
                                                  Dictionary.GetResource("strDocStyle02"), _
                                                  Dictionary.GetResource("strDocStyle03"), _
                                                  Dictionary.GetResource("strDocStyle04"), _
                                                  Dictionary.GetResource("strDocStyle05"), _
                                                  Dictionary.GetResource("strDocStyle06"), _
                                                  Dictionary.GetResource("strDocStyle07"), _
                                                  Dictionary.GetResource("strSpecial")})

        ' Price restriction
        FillCommonCombo(cbRestriction, New String() {Dictionary.GetResource("strAll"), _
                                                     Dictionary.GetResource("strReportDeliveryToolbar"), _
                                                     Dictionary.GetResource("strSales"), _
                                                     Dictionary.GetResource("strNewWasteCaption"), _
                                                     Dictionary.GetResource("strRevisions")})

        ' Database names are literal text, not localized, in a fixed order of four entries.
        FillCommonCombo(cbDBType, New String() {"MS Access", "MSDE", "My SQL", "MS SQL Server"})

        ' Eight entries covering every choice of the three extra columns: none, each column alone,
        ' each pair, then all three. For example, index 6 shows barcode with catalog and index 7
        ' shows all three, joined with ", ".
        FillCommonCombo(cbAdditionalColumns, New String() {disabledString, _
                                                           Dictionary.GetResource("strCode"), _
                                                           Dictionary.GetResource("strBarcode"), _
                                                           Dictionary.GetResource("strCatalog"), _
                                                           Dictionary.GetResource("strCode") & ", " & Dictionary.GetResource("strBarcode"), _
                                                           Dictionary.GetResource("strCode") & ", " & Dictionary.GetResource("strCatalog"), _
                                                           Dictionary.GetResource("strBarcode") & ", " & Dictionary.GetResource("strCatalog"), _
                                                           Dictionary.GetResource("strCode") & ", " & Dictionary.GetResource("strBarcode") & ", " & Dictionary.GetResource("strCatalog")})

        ' Index 0 means no limitation; the rest are literal counts from 50 to 2500, so index 4
        ' shows "500".
        FillCommonCombo(cbDocsLimitation, New String() {Dictionary.GetResource("strNoLimitation"), _
                                                             "50", _
                                                             "100", _
                                                             "250", _
                                                             "500", _
                                                             "1000", _
                                                             "2500"})
        FillCommonCombo(cbFPPPrint, New String() {Dictionary.GetResource("strNoActive"), _
                                                  Dictionary.GetResource("strFPServer"), _
                                                  Dictionary.GetResource("strFPManager"), _
                                                  Dictionary.GetResource("strDeviceManager"), _
                                                  Dictionary.GetResource("strSmartPrinter")})
        FillCommonCombo(cbGroupPayment, New String() {Dictionary.GetResource("strByObjectsUppercase"), _
                                                      Dictionary.GetResource("strByPartnersUppercase")})
        ' Filled directly rather than through FillCommonCombo. The inactive entry comes first at
        ' index 0, followed by the names from CommonModule.GetSortedPortNames in the order that
        ' method returns them.
        cbScanner.Items.Add(Dictionary.GetResource("strNoActive"))
        cbScanner.Items.AddRange(CommonModule.GetSortedPortNames)

        ' Fill number of backup files
        cbMaxBackupCount.Items.Clear()
        ' Counts 10 through 200 inclusive give 191 entries, and item index i shows i + 10. For
        ' example, index 0 is "10" and index 190 is "200".
        For i As Int32 = 10 To 200
            cbMaxBackupCount.Items.Add(i.ToString)
        Next
    End Sub

#End Region
End Class
End Namespace
