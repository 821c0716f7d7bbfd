' Defines the program's option catalogue and stores it in an XML config file: each option gets a
' lookup key, a default string and a level (Program, Database or User). Typed properties read and
' write options by passing one catalogue entry to GetNode or SaveNode. A constructor fixes the
' config file path and then calls InitConfigurationItems. That method makes sure a parseable file
' exists, clears its read-only flag, builds the in-memory "Current" table, fills in every entry,
' registers the Database and User entries with AddRow, and finally runs the startup-language and
' startup-file steps. Because the properties depend on cfgItem being filled, they only give
' meaningful results once a constructor has finished. Boolean options are kept as text such as
' "-1", "0" or "True" and converted back when read.
Imports System.IO
Imports System.Xml
Imports Telbebex.Common

Namespace Setup
Partial Public Class Configuration
#Region "Instance Variables"
    Private Const CFGKeyName As String = "configkey"
    ''' <summary>
    ''' Holds the "Current" table that InitConfigurationItems builds; HasChanges reports this data
    ''' set's pending edits, but only in setup mode.
    ''' </summary>
    Private dsConfig As New DataSet("Configuration")
    ''' <summary>
    ''' Holds the key, default and level of every option. It is empty until InitConfigurationItems
    ''' fills it, and each property passes one of its members to GetNode or SaveNode.
    ''' </summary>
    Private cfgItem As ConfigItems
    ''' <summary>
    ''' Both constructors set this before InitConfigurationItems runs, because every file check in
    ''' that method goes through the ConfigFileName property.
    ''' </summary>
    Private m_ConfigFileName As String = String.Empty
    ''' <summary>
    ''' Always under the application data folder, even when a caller passes its own config file
    ''' path.
    ''' </summary>
    Private fileStartUp As String = String.Empty
    '################################################################
    Private m_setupMode As Boolean = False
    ''' <summary>
    ''' Starts at 1, the same number as the ActiveUserID default.
    ''' </summary>
    Private m_selectedUserID As Integer = 1
    '################################################################

    Private configHash As Hashtable

    Private m_Regulation18 As Boolean = False
    Private m_isAuditor As Boolean = False
    ''' <summary>
    ''' Looks up resources with the base name "Setup" in the assembly that contains SetupForm.
    ''' </summary>
    Private RM As New System.Resources.ResourceManager("Setup", GetType(SetupForm).Assembly)
    Private m_ScannerPort As String
    Private m_EmailSetup As EmailSettings

#End Region

#Region "Public Constants"

    Friend Const PRODUCTID As Integer = 1

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Puts App.config in the application data folder, creates the hash table, then loads and
    ''' prepares the configuration. The path must be assigned first, because InitConfigurationItems
    ''' reads ConfigFileName.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_ConfigFileName = System.IO.Path.Combine(GetApplicationDataPath(), "App.config")
        fileStartUp = System.IO.Path.Combine(GetApplicationDataPath(), "StartUp")
        configHash = New Hashtable
        InitConfigurationItems()
    End Sub

    ''' <summary>
    ''' Same steps as the default constructor, but uses the caller's config file path. The StartUp
    ''' path still comes from the application data folder and is not affected by configFile.
    ''' </summary>
    Public Sub New(ByVal configFile As String)
        MyBase.New()
        m_ConfigFileName = configFile
        fileStartUp = System.IO.Path.Combine(GetApplicationDataPath(), "StartUp")
        configHash = New Hashtable
        InitConfigurationItems()
    End Sub

#End Region

    ''' <summary>
    ''' Makes sure a loadable config file exists, prepares the "Current" table, then assigns every
    ''' option's key, default and level. In the code shown it runs once per constructor call.
    ''' </summary>
    Private Sub InitConfigurationItems()
        ' A missing file is simply created; an existing file is test-parsed first.
        If Not File.Exists(ConfigFileName) Then
            CreateAppConfig()
        Else
            Dim xml As XmlDocument = New XmlDocument
            ' Declared up front and reused as the variable of the Catch clause below.
            Dim ex As Exception
            Try
                ' Used only as a parse check: the loaded document is thrown away and is not kept
                ' for later reads.
                xml.Load(ConfigFileName)
            Catch ex
                ' Any load failure, not only malformed XML, deletes the file and builds a fresh
                ' one, so every setting the old file held is lost.
                File.Delete(ConfigFileName)
                ' Both the missing-file path and the failed-load path call CreateAppConfig, so the
                ' GetAttributes call below expects a file at ConfigFileName; GetAttributes throws
                ' if the file is absent.
                CreateAppConfig()
            End Try
        End If

        ' Runs on both paths, including for a file that was just created. Setting Normal clears
        ' all other attributes as well, such as Hidden, not only ReadOnly. Writing to a read-only
        ' file raises an exception in .NET.
        If (File.GetAttributes(ConfigFileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            File.SetAttributes(ConfigFileName, FileAttributes.Normal)
        End If

        If dsConfig.Tables.IndexOf("Current") > 0 Then dsConfig.Tables.Remove("Current")
        ' Each row of "Current" has an Int32 Index (default 0), an Int32 Level (default 2) and a
        ' String Default (default empty). The columns are added untyped and then given a type,
        ' which is allowed while the table holds no data.
        dsConfig.Tables.Add("Current")
        dsConfig.Tables("Current").Columns.Add("Index")
        dsConfig.Tables("Current").Columns("Index").DataType = Type.GetType("System.Int32")
        dsConfig.Tables("Current").Columns("Index").DefaultValue = 0
        dsConfig.Tables("Current").Columns.Add("Level")
        dsConfig.Tables("Current").Columns("Level").DataType = Type.GetType("System.Int32")
        dsConfig.Tables("Current").Columns("Level").DefaultValue = 2
        dsConfig.Tables("Current").Columns.Add("Default")
        dsConfig.Tables("Current").Columns("Default").DataType = Type.GetType("System.String")
        dsConfig.Tables("Current").Columns("Default").DefaultValue = String.Empty

        With cfgItem
            '=========================Program Level Options========================
            .DatabaseType.Index = "databasetype"
            ' Program-level options use readable text keys and only get a key, default and level
            ' here. Unlike the Database and User options further down, none of them is passed to
            ' AddRow.
            .DatabaseType.Default = "0"
            .DatabaseType.Level = TConfigurationLevel.Program
            .DatabasePath.Index = "databasepath"
            ' The default database file sits in the same application data folder as App.config.
            .DatabasePath.Default = System.IO.Path.Combine(GetApplicationDataPath(), "telbebex.mdb")
            .DatabasePath.Level = TConfigurationLevel.Program
            .ServerName.Index = "servername"
            .ServerName.Default = "localhost"
            .ServerName.Level = TConfigurationLevel.Program
            .ReplicationServerName.Index = "replicationservername"
            .ReplicationServerName.Default = String.Empty
            .ReplicationServerName.Level = TConfigurationLevel.Program
            .DatabaseName.Index = "databasename"
            .DatabaseName.Default = "Telbebex"
            .DatabaseName.Level = TConfigurationLevel.Program
            .UserName.Index = "username"
            .UserName.Default = String.Empty
            .UserName.Level = TConfigurationLevel.Program
            .UserPassword.Index = "userpassword"
            .UserPassword.Default = String.Empty
            .UserPassword.Level = TConfigurationLevel.Program
            .ActiveUserID.Index = "ActiveUserID"
            .ActiveUserID.Default = "1"
            .ActiveUserID.Level = TConfigurationLevel.Program
            .SMTPServer.Index = "SMTPServer"
            .SMTPServer.Default = String.Empty
            .SMTPServer.Level = TConfigurationLevel.Program
            .SignOnOff.Index = "SignOnOff"
            .SignOnOff.Default = "OFF"
            .SignOnOff.Level = TConfigurationLevel.Program
            .PrintController.Index = "PrintController"
            .PrintController.Default = String.Empty
            .PrintController.Level = TConfigurationLevel.Program
            .UseTransactions.Index = "UseTransactions"
            ' Boolean options use "-1" for True and "0" for False, the values CInt gives for True
            ' and False. Converting "-1" to Boolean yields True, and converting "0" yields False.
            .UseTransactions.Default = "-1"
            .UseTransactions.Level = TConfigurationLevel.Program
            .UseThreading.Index = "UseThreading"
            .UseThreading.Default = "0"
            .UseThreading.Level = TConfigurationLevel.Program
            .SQLLog.Index = "SQLLog"
            .SQLLog.Default = "0"
            .SQLLog.Level = TConfigurationLevel.Program
            .CheckForUpdates.Index = "CheckForUpdates"
            .CheckForUpdates.Default = "-1"
            .CheckForUpdates.Level = TConfigurationLevel.Program
            .LastCheckDate.Index = "LastCheckDate"
            .LastCheckDate.Default = String.Empty
            .LastCheckDate.Level = TConfigurationLevel.Program
            .InfoServiceCounter.Index = "MarketingServiceCounter"
            .InfoServiceCounter.Default = String.Empty
            .InfoServiceCounter.Level = TConfigurationLevel.Program
            .Skin.Index = "Skin"
            .Skin.Default = "Standard"
            .Skin.Level = TConfigurationLevel.Program
            .Language.Index = "Language"
            ' The value comes from GetLanguageByTwoLetterISOLanguageName for the current culture's
            ' two-letter code, converted to a string. The default therefore depends on the culture
            ' at construction time.
            .Language.Default = CType(GetLanguageByTwoLetterISOLanguageName(Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName), String)
            .Language.Level = TConfigurationLevel.Program
            .InstanceCheck.Index = "InstanceCheck"
            .InstanceCheck.Default = "-1"
            .InstanceCheck.Level = TConfigurationLevel.Program
            .Country.Index = "Country"
            .Country.Default = "0"
            .Country.Level = TConfigurationLevel.Program
            .HideDocumentFooter.Index = "HideDocumentFooter"
            .HideDocumentFooter.Default = "0"
            .HideDocumentFooter.Level = TConfigurationLevel.Program
            .DefaultUserName.Index = "defaultusername"
            .DefaultUserName.Default = "sa"
            .DefaultUserName.Level = TConfigurationLevel.Program
            .DefaultUserPassword.Index = "defaultuserpassword"
            .DefaultUserPassword.Default = String.Empty
            .DefaultUserPassword.Level = TConfigurationLevel.Program
            .DefaultDatabaseName.Index = "defaultdatabasename"
            .DefaultDatabaseName.Default = "telbebex"
            .DefaultDatabaseName.Level = TConfigurationLevel.Program
            .AllowPMSSItemsSynchronization.Index = "AllowPMSSItemsSynchronization"
            .AllowPMSSItemsSynchronization.Default = "-1"
            .AllowPMSSItemsSynchronization.Level = TConfigurationLevel.Program
            .WorkStationLockedObjectID.Index = "WorkStationLockedObject"
            .WorkStationLockedObjectID.Default = "0"
            .WorkStationLockedObjectID.Level = TConfigurationLevel.Program
            .PrintLot.Index = "PrintLot"
            .PrintLot.Default = "0"
            .PrintLot.Level = TConfigurationLevel.Program
            .SenderaEmail.Index = "SenderaEmail"
            .SenderaEmail.Default = String.Empty
            .SenderaEmail.Level = TConfigurationLevel.Program
            .SenderaPassword.Index = "SenderaPassword"
            .SenderaPassword.Default = String.Empty
            .SenderaPassword.Level = TConfigurationLevel.Program

            '===================Database Level Options ===================

            .AutoProduce.Index = "1"
            ' From here on, Index holds a number in text form instead of a name. Each entry is
            ' passed to AddRow right after its three fields are set.
            .AutoProduce.Default = "1"
            .AutoProduce.Level = TConfigurationLevel.Database
            ' AddRow comes after the Index, Default and Level assignments, so the entry it
            ' receives is already complete.
            AddRow(.AutoProduce)
            '============================================================================
            '===================User Level Options ===================
            '============================================================================

            .ClientDisplayInfo.Index = "3"
            .ClientDisplayInfo.Default = "0"
            .ClientDisplayInfo.Level = TConfigurationLevel.User
            AddRow(.ClientDisplayInfo)
            .ColoredInvalidQtty.Index = "4"
            .ColoredInvalidQtty.Default = "-1"
            .ColoredInvalidQtty.Level = TConfigurationLevel.User
            AddRow(.ColoredInvalidQtty)
            .DocumentsCopies.Index = "5"
            .DocumentsCopies.Default = "0"
            .DocumentsCopies.Level = TConfigurationLevel.User
            AddRow(.DocumentsCopies)
            .FPPrintSource.Index = "7"
            .FPPrintSource.Default = "0"
            .FPPrintSource.Level = TConfigurationLevel.User
            AddRow(.FPPrintSource)
            .HideDeliveryPrices.Index = "8"
            .HideDeliveryPrices.Default = "0"
            .HideDeliveryPrices.Level = TConfigurationLevel.User
            AddRow(.HideDeliveryPrices)
            .HideQuantityInGoods.Index = "10"
            .HideQuantityInGoods.Default = "0"
            .HideQuantityInGoods.Level = TConfigurationLevel.User
            AddRow(.HideQuantityInGoods)
            .NegativeQtty.Index = "12"
            .NegativeQtty.Default = "-1"
            ' Set to Database level even though it sits among the User options; VATPrice,
            ' WorkMethod, DocsByObjects and others below do the same.
            .NegativeQtty.Level = TConfigurationLevel.Database
            AddRow(.NegativeQtty)
            .OperationType.Index = "13"
            .OperationType.Default = "0"
            .OperationType.Level = TConfigurationLevel.User
            AddRow(.OperationType)
            .PaymentMethod.Index = "14"
            .PaymentMethod.Default = "2"
            .PaymentMethod.Level = TConfigurationLevel.User
            AddRow(.PaymentMethod)
            .PriceFormat.Index = "15"
            .PriceFormat.Default = "0"
            .PriceFormat.Level = TConfigurationLevel.User
            AddRow(.PriceFormat)
            .PrintPreview.Index = "16"
            .PrintPreview.Default = "-1"
            .PrintPreview.Level = TConfigurationLevel.User
            AddRow(.PrintPreview)
            .QttyFormat.Index = "17"
            .QttyFormat.Default = "0"
            .QttyFormat.Level = TConfigurationLevel.User
            AddRow(.QttyFormat)
            .Restriction.Index = "18"
            .Restriction.Default = "0"
            .Restriction.Level = TConfigurationLevel.User
            AddRow(.Restriction)
            .VATPrice.Index = "20"
            .VATPrice.Default = "0"
            .VATPrice.Level = TConfigurationLevel.Database
            AddRow(.VATPrice)
            .WarningSaveChages.Index = "21"
            .WarningSaveChages.Default = "-1"
            .WarningSaveChages.Level = TConfigurationLevel.User
            AddRow(.WarningSaveChages)
            .Wizard.Index = "22"
            .Wizard.Default = "-1"
            .Wizard.Level = TConfigurationLevel.User
            AddRow(.Wizard)
            .WorkMethod.Index = "23"
            .WorkMethod.Default = "0"
            .WorkMethod.Level = TConfigurationLevel.Database
            AddRow(.WorkMethod)
            .ShowStatusBar.Index = "24"
            .ShowStatusBar.Default = "-1"
            .ShowStatusBar.Level = TConfigurationLevel.User
            AddRow(.ShowStatusBar)
            .ShowToolbar.Index = "25"
            .ShowToolbar.Default = "-1"
            .ShowToolbar.Level = TConfigurationLevel.User
            AddRow(.ShowToolbar)
            .Assistant.Index = "26"
            .Assistant.Default = "-1"
            .Assistant.Level = TConfigurationLevel.User
            AddRow(.Assistant)
            .Serialization.Index = "27"
            .Serialization.Default = "-1"
            .Serialization.Level = TConfigurationLevel.User
            AddRow(.Serialization)
            .StandartPrint.Index = "29"
            .StandartPrint.Default = "1"
            .StandartPrint.Level = TConfigurationLevel.User
            AddRow(.StandartPrint)
            .AutoComplete.Index = "30"
            .AutoComplete.Default = "-1"
            .AutoComplete.Level = TConfigurationLevel.User
            AddRow(.AutoComplete)
            .RevisionPaymentType.Index = "34"
            .RevisionPaymentType.Default = "1"
            .RevisionPaymentType.Level = TConfigurationLevel.User
            AddRow(.RevisionPaymentType)
            .AutoBackup.Index = "35"
            .AutoBackup.Default = "3600000"
            .AutoBackup.Level = TConfigurationLevel.User
            AddRow(.AutoBackup)
            .UserDiscount.Index = "36"
            .UserDiscount.Default = "100"
            .UserDiscount.Level = TConfigurationLevel.User
            AddRow(.UserDiscount)
            .LastSynchronizedEmailID.Index = "37"
            .LastSynchronizedEmailID.Default = "0"
            .LastSynchronizedEmailID.Level = TConfigurationLevel.Database
            ' Comes right after LastSynchronizedEmailID's fields are assigned, before DocStyle.
            AddRow(.LastSynchronizedEmailID)
            .DocStyle.Index = "38"
            .DocStyle.Default = "0"
            .DocStyle.Level = TConfigurationLevel.User
            AddRow(.DocStyle)
            .InnerFormat.Index = "39"
            .InnerFormat.Default = "0"
            .InnerFormat.Level = TConfigurationLevel.Database
            AddRow(.InnerFormat)
            .VATPercent.Index = "40"
            .VATPercent.Default = "20"
            .VATPercent.Level = TConfigurationLevel.Database
            AddRow(.VATPercent)
            .DropConfirmation.Index = "41"
            .DropConfirmation.Default = "0"
            .DropConfirmation.Level = TConfigurationLevel.User
            AddRow(.DropConfirmation)
            .CodeSort.Index = "42"
            .CodeSort.Default = "0"
            .CodeSort.Level = TConfigurationLevel.User
            AddRow(.CodeSort)
            .QuickInvoice.Index = "43"
            .QuickInvoice.Default = "0"
            .QuickInvoice.Level = TConfigurationLevel.User
            AddRow(.QuickInvoice)
            .TransferPriceOut.Index = "44"
            .TransferPriceOut.Default = "0"
            .TransferPriceOut.Level = TConfigurationLevel.User
            AddRow(.TransferPriceOut)
            .PrintZeroPayment.Index = "45"
            .PrintZeroPayment.Default = "0"
            .PrintZeroPayment.Level = TConfigurationLevel.User
            AddRow(.PrintZeroPayment)
            .UsersByObjects.Index = "47"
            .UsersByObjects.Default = "0"
            .UsersByObjects.Level = TConfigurationLevel.User
            AddRow(.UsersByObjects)

            .DocsByObjects.Index = "48"
            .DocsByObjects.Default = "0"
            .DocsByObjects.Level = TConfigurationLevel.Database
            AddRow(.DocsByObjects)

            .UsersByRegObjects.Index = "49"
            .UsersByRegObjects.Default = "0"
            .UsersByRegObjects.Level = TConfigurationLevel.User
            AddRow(.UsersByRegObjects)

            '100% or 0% 
            .DiscountCalculation.Index = "50"
            .DiscountCalculation.Default = "0"
            .DiscountCalculation.Level = TConfigurationLevel.User
            AddRow(.DiscountCalculation)


            '-------------------
            .MixedPayment.Index = "51"
            .MixedPayment.Default = "0"
            .MixedPayment.Level = TConfigurationLevel.User
            AddRow(.MixedPayment)

            .CompleteRevision.Index = "52"
            .CompleteRevision.Default = "0"
            .CompleteRevision.Level = TConfigurationLevel.User
            AddRow(.CompleteRevision)

            '-------------------
            .AdditionalColumns.Index = "53"
            .AdditionalColumns.Default = "0"
            .AdditionalColumns.Level = TConfigurationLevel.User
            AddRow(.AdditionalColumns)
            '-------------------
            .PriceRulesActive.Index = "54"
            .PriceRulesActive.Default = "-1"
            .PriceRulesActive.Level = TConfigurationLevel.User
            AddRow(.PriceRulesActive)
            '-------------------
            .PriceRulesPreview.Index = "55"
            .PriceRulesPreview.Default = "-1"
            .PriceRulesPreview.Level = TConfigurationLevel.User
            AddRow(.PriceRulesPreview)
            '-------------------
            .VATRegistration.Index = "56"
            .VATRegistration.Default = "-1"
            .VATRegistration.Level = TConfigurationLevel.Database
            AddRow(.VATRegistration)
            '------------------
            .LimitedDocuments.Index = "57"
            .LimitedDocuments.Default = "0"
            .LimitedDocuments.Level = TConfigurationLevel.User
            AddRow(.LimitedDocuments)
            ' Add Option if Toolbar icon is displayed
            .UseToolBarSmallIcons.Index = "58"
            .UseToolBarSmallIcons.Default = "0"
            .UseToolBarSmallIcons.Level = TConfigurationLevel.User
            AddRow(.UseToolBarSmallIcons)

            '-----------------Total backup count------------------
            .MaxBackupCount.Index = "59"
            ' CType(50, String) gives "50". The CType(0, String) and CType(-1, String) defaults
            ' further down give "0" and "-1" in the same way.
            .MaxBackupCount.Default = CType(50, String)
            .MaxBackupCount.Level = TConfigurationLevel.User
            AddRow(.MaxBackupCount)

            '-----------------Allow items with no price for sale ------------------
            .AllowSaleWithNoPrice.Index = "60"
            .AllowSaleWithNoPrice.Default = "-1"
            .AllowSaleWithNoPrice.Level = TConfigurationLevel.User
            AddRow(.AllowSaleWithNoPrice)
            '-----------------Allow changing sale price on document---
            .AllowChangeSalePrice.Index = "61"
            .AllowChangeSalePrice.Default = "-1"
            .AllowChangeSalePrice.Level = TConfigurationLevel.User
            AddRow(.AllowChangeSalePrice)

            '-----------------Allow to lock operations actions
            .OperationsLockMode.Index = "66"
            .OperationsLockMode.Default = "0"
            .OperationsLockMode.Level = TConfigurationLevel.User
            AddRow(.OperationsLockMode)
            '-----------------Write Off by PriceOut  
            .WriteOffByPriceOut.Index = "70"
            .WriteOffByPriceOut.Default = "0"
            .WriteOffByPriceOut.Level = TConfigurationLevel.User
            AddRow(.WriteOffByPriceOut)
            ' Allow log advanced data
            .LogAdvancedData.Index = "71"
            .LogAdvancedData.Default = "0"
            .LogAdvancedData.Level = TConfigurationLevel.Database
            AddRow(.LogAdvancedData)
            ' Used for synchronization
            .LastSynchronizedItemnID.Index = "72"
            .LastSynchronizedItemnID.Default = "0"
            .LastSynchronizedItemnID.Level = TConfigurationLevel.Database
            AddRow(.LastSynchronizedItemnID)
            ' Used as unique identifier of database
            .DatabaseGUID.Index = "73"
            .DatabaseGUID.Default = "0"
            .DatabaseGUID.Level = TConfigurationLevel.Database
            AddRow(.DatabaseGUID)

            ' Options collection for validation
            .GoodNameDuplicate.Index = "74"
            ' All eleven duplicate checks, numbered 74 to 84, are User level with default "0",
            ' which reads as False.
            .GoodNameDuplicate.Default = "0"
            .GoodNameDuplicate.Level = TConfigurationLevel.User
            AddRow(.GoodNameDuplicate)
            .GoodCodeDuplicate.Index = "75"
            .GoodCodeDuplicate.Default = "0"
            .GoodCodeDuplicate.Level = TConfigurationLevel.User
            AddRow(.GoodCodeDuplicate)
            .GoodBarcodeDuplicate.Index = "76"
            .GoodBarcodeDuplicate.Default = "0"
            .GoodBarcodeDuplicate.Level = TConfigurationLevel.User
            AddRow(.GoodBarcodeDuplicate)
            .GoodCatalogDuplicate.Index = "77"
            .GoodCatalogDuplicate.Default = "0"
            .GoodCatalogDuplicate.Level = TConfigurationLevel.User
            AddRow(.GoodCatalogDuplicate)
            .PartnerNameDuplicate.Index = "78"
            .PartnerNameDuplicate.Default = "0"
            .PartnerNameDuplicate.Level = TConfigurationLevel.User
            AddRow(.PartnerNameDuplicate)
            .PartnerCodeDuplicate.Index = "79"
            .PartnerCodeDuplicate.Default = "0"
            .PartnerCodeDuplicate.Level = TConfigurationLevel.User
            AddRow(.PartnerCodeDuplicate)
            .PartnerTaxNoDuplicate.Index = "80"
            .PartnerTaxNoDuplicate.Default = "0"
            .PartnerTaxNoDuplicate.Level = TConfigurationLevel.User
            AddRow(.PartnerTaxNoDuplicate)
            .PartnerBulstatDuplicate.Index = "81"
            .PartnerBulstatDuplicate.Default = "0"
            .PartnerBulstatDuplicate.Level = TConfigurationLevel.User
            AddRow(.PartnerBulstatDuplicate)
            .ObjectCodeDuplicate.Index = "82"
            .ObjectCodeDuplicate.Default = "0"
            .ObjectCodeDuplicate.Level = TConfigurationLevel.User
            AddRow(.ObjectCodeDuplicate)
            .UserNameDuplicate.Index = "83"
            .UserNameDuplicate.Default = "0"
            .UserNameDuplicate.Level = TConfigurationLevel.User
            AddRow(.UserNameDuplicate)
            .UserCodeDuplicate.Index = "84"
            .UserCodeDuplicate.Default = "0"
            .UserCodeDuplicate.Level = TConfigurationLevel.User
            AddRow(.UserCodeDuplicate)
            '-----------------------------------------------------------
            ' Add Option if Assistant form for branch with is displayed
            .IsNotAssistantForm.Index = "85"
            .IsNotAssistantForm.Default = "0"
            .IsNotAssistantForm.Level = TConfigurationLevel.User
            AddRow(.IsNotAssistantForm)

            .SmartPrinterAddress.Index = "86"
            .SmartPrinterAddress.Default = CType("http://localhost:8000", String)
            .SmartPrinterAddress.Level = TConfigurationLevel.User
            AddRow(.SmartPrinterAddress)

            .GroupPayment.Index = "87"
            .GroupPayment.Default = CType(0, String)
            .GroupPayment.Level = TConfigurationLevel.User
            AddRow(.GroupPayment)

            .DefaultQtty.Index = "88"
            .DefaultQtty.Default = CType(0, String)
            .DefaultQtty.Level = TConfigurationLevel.User
            AddRow(.DefaultQtty)

            .DuplicateExistingInvoice.Index = "89"
            .DuplicateExistingInvoice.Default = CType(0, String)
            .DuplicateExistingInvoice.Level = TConfigurationLevel.User
            AddRow(.DuplicateExistingInvoice)

            .FiscalReceiptCalculationMode.Index = "90"
            .FiscalReceiptCalculationMode.Default = CType(0, String)
            .FiscalReceiptCalculationMode.Level = TConfigurationLevel.User
            AddRow(.FiscalReceiptCalculationMode)

            .AllCurrenciesChange.Index = "91"
            .AllCurrenciesChange.Default = CType(0, String)
            .AllCurrenciesChange.Level = TConfigurationLevel.User
            AddRow(.AllCurrenciesChange)

            .ComissionPercent.Index = "92"
            .ComissionPercent.Default = CType(0, String)
            .ComissionPercent.Level = TConfigurationLevel.User
            AddRow(.ComissionPercent)


            .PartnersFormAdditionalColumns.Index = "93"
            .PartnersFormAdditionalColumns.Default = CType(0, String)
            .PartnersFormAdditionalColumns.Level = TConfigurationLevel.User
            AddRow(.PartnersFormAdditionalColumns)

            .GoodsFormAdditionalColumns.Index = "94"
            .GoodsFormAdditionalColumns.Default = CType(0, String)
            .GoodsFormAdditionalColumns.Level = TConfigurationLevel.User
            AddRow(.GoodsFormAdditionalColumns)

            .AutoPrepaid.Index = "95"
            ' Defaults to "-1", so it reads as True when converted to Boolean, unlike the nearby
            ' "0" defaults.
            .AutoPrepaid.Default = CType(-1, String)
            .AutoPrepaid.Level = TConfigurationLevel.User
            AddRow(.AutoPrepaid)

            .ShowInfoPanels.Index = "96"
            .ShowInfoPanels.Default = CType(0, String)
            .ShowInfoPanels.Level = TConfigurationLevel.User
            AddRow(.ShowInfoPanels)


            .DocumentModifyIsAllowed.Index = "97"
            .DocumentModifyIsAllowed.Default = CType(0, String)
            .DocumentModifyIsAllowed.Level = TConfigurationLevel.User
            AddRow(.DocumentModifyIsAllowed)

            .OSSRegistration.Index = "98"
            .OSSRegistration.Default = "0"
            .OSSRegistration.Level = TConfigurationLevel.Database
            AddRow(.OSSRegistration)


            ' The entries from here on are Program level again, with text keys and no AddRow call,
            ' even though they come after the numbered options.
            .Version.Index = "Version"
            .Version.Default = "3.07"
            .Version.Level = TConfigurationLevel.Program

            .PrintLandscape.Index = "PrintLandscape"
            .PrintLandscape.Default = "0"
            .PrintLandscape.Level = TConfigurationLevel.Program

            .ReportPrintFilters.Index = "ReportPrintFilters"
            .ReportPrintFilters.Default = "0"
            .ReportPrintFilters.Level = TConfigurationLevel.Program

            .EmailSetup.Index = "EmailSetup"
            .EmailSetup.Default = String.Empty
            .EmailSetup.Level = TConfigurationLevel.Program

            ' This is the last entry. SetStartUpLanguage and DeleteStartUpFile run only after this
            ' block, so every entry, Language included, already has its key and default when they
            ' run.
            .ScannerPort.Index = "ScannerPort"
            .ScannerPort.Default = String.Empty
            .ScannerPort.Level = TConfigurationLevel.Program

        End With

        'fix Start Up Language
        SetStartUpLanguage()

        ' Remove unused config file
        DeleteStartUpFile()

    End Sub


#Region "Properties"

    ''' <summary>
    ''' Reads and writes the Version entry as plain text, with no Boolean or number conversion.
    ''' </summary>
    Public Property Version() As String
        Get
            Return CStr(GetNode(cfgItem.Version))
        End Get
        Set(ByVal Value As String)
            SaveNode(cfgItem.Version, Value)
        End Set
    End Property

    ''' <summary>
    ''' The setter uses CStr, so True is saved as "True", not "-1"; the CType on read accepts both
    ''' forms. This getter has no InvalidCastException fallback, so stored text that cannot be
    ''' converted makes it throw, unlike InstanceCheck.
    ''' </summary>
    Public Property PrintLandscape() As Boolean
        Get
            Return CType(GetNode(cfgItem.PrintLandscape), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            SaveNode(cfgItem.PrintLandscape, CStr(Value))
        End Set
    End Property

    ''' <summary>
    ''' Stored the same way as PrintLandscape: True is saved as "True" and read back with CType,
    ''' with no fallback to the default.
    ''' </summary>
    Public Property ReportPrintFilters() As Boolean
        Get
            Return CType(GetNode(cfgItem.ReportPrintFilters), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            SaveNode(cfgItem.ReportPrintFilters, CStr(Value))
        End Set
    End Property

    ''' <summary>
    ''' If the stored text cannot be converted, the getter falls back to the entry's default. For a
    ''' stored "abc", the cast throws, the default "-1" is used, and the result is True.
    ''' </summary>
    Public Property InstanceCheck() As Boolean
        Get

            Try
                Return CType(GetNode(cfgItem.InstanceCheck), Boolean)
            Catch ex As InvalidCastException
                Return CType(cfgItem.InstanceCheck.Default, Boolean)
            End Try
        End Get
        Set(ByVal NewValue As Boolean)
            ' CInt(True) is -1 and CInt(False) is 0, so this writes "-1" or "0", the same form as
            ' the default.
            SaveNode(cfgItem.InstanceCheck, CInt(NewValue).ToString)
        End Set
    End Property

    ''' <summary>
    ''' Works like InstanceCheck: stored text that cannot be converted falls back to the default
    ''' "-1", which gives True. Writes store "-1" or "0".
    ''' </summary>
    Public Property AllowPMSSItemsSynchronization() As Boolean
        Get

            Try
                Return CType(GetNode(cfgItem.AllowPMSSItemsSynchronization), Boolean)
            Catch ex As InvalidCastException
                Return CType(cfgItem.AllowPMSSItemsSynchronization.Default, Boolean)
            End Try
        End Get
        Set(ByVal NewValue As Boolean)
            SaveNode(cfgItem.AllowPMSSItemsSynchronization, CInt(NewValue).ToString)
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the configuration data has unsaved changes in setup mode.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean
        Get
            ' dsConfig.HasChanges is checked only in setup mode; outside it, pending edits in the
            ' data set are not reported.
            If m_setupMode Then
                Return dsConfig.HasChanges
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting this only replaces the stored path. It does not reload, create or unlock a file;
    ''' those steps happen in InitConfigurationItems during construction.
    ''' </summary>
    Public Property ConfigFileName() As String
        Get
            Return m_ConfigFileName
        End Get
        Set(ByVal Value As String)
            m_ConfigFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to the default "1" when the stored value cannot be converted to Integer, so such
    ''' an entry yields user 1.
    ''' </summary>
    Public Property ActiveUserID() As Integer
        Get
            Try
                Return CType(GetNode(cfgItem.ActiveUserID), Integer)
            Catch ex As InvalidCastException
                Return CType(cfgItem.ActiveUserID.Default, Integer)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The new ID is saved first, then passed to Serialization.SerializationIndex and, as
            ' text, to ElementStatePersistency.FolderIndex, so all three use the same user number.
            ' If SaveNode throws, neither of the other two is updated.
            SaveNode(cfgItem.ActiveUserID, CStr(Value))
            Telbebex.Common.Serialization.SerializationIndex = Value
            ElementStatePersistency.FolderIndex = CStr(Value)
        End Set
    End Property
#End Region
End Class
End Namespace
