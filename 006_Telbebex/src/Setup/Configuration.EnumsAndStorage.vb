' Declares the option enums that configuration settings store, the record that describes each
' setting, and private helpers that read and write setting values. A read finds the setting's key
' in the default view of the "Current" table of dsConfig. It then picks a column from the
' setting's level or the user ID, and falls back to the setting's default. A write goes to the
' configuration table as an update, with an insert when no row matched. In setup mode, reads and
' writes target m_selectedUserID instead of ActiveUserID, so calls made while editing another
' user's settings land in that user's column.
Option Strict On
Imports Telbebex.Controls
Imports Telbebex.Common
Imports System.Text

Namespace Setup
Partial Public Class Configuration

#Region "Properties and Fields"

#Region "Enums"

    ''' <summary>
    ''' Chooses where a setting is read from for the active user in GetFromDatasetInner: Program
    ''' returns the built-in default without any lookup, Database reads the "Database" column, and
    ''' User reads the "USER_&lt;id&gt;" column.
    ''' </summary>
    Public Enum TConfigurationLevel As Byte
        Program
        Database
        User
    End Enum

    ''' <summary>
    ''' Values start at 0 with Standard, so every later member is one more than its digit count, for
    ''' example NoDigits = 1 and SixDigits = 7.
    ''' </summary>
    Public Enum TNumericPrecision As Byte
        Standard
        NoDigits
        OneDigit
        TwoDigits
        ThreeDigits
        FourDigits
        FiveDigits
        SixDigits
    End Enum

    Public Enum TDocumentSet As Byte
        Standart
        Mini
        Specialize
    End Enum

    ''' <summary>
    ''' Classic has the same stored value as Standart (0) and PriceOutProportional the same as
    ''' Alternative (1), so a setting written under either name reads back as the same number.
    ''' </summary>
    Public Enum TDiscountMethod As Byte
        Standart
        Alternative
        Classic = Standart
        PriceOutProportional = Alternative
    End Enum

    Public Enum TStandartPrint As Byte
        Always
        Confirmation
        Never
        Pcl
    End Enum

    Public Enum TDocumentCopies As Byte
        OneCopies
        TwoCopies
        ThreeCopies
    End Enum

    Public Enum EnumLockModes As Integer
        Disabled
        Today
        Yesterday
        ThreeDays
        FiveDays
        SevenDays
        FifteenDays
        ThisWeek
        ThisMonth
        ThisYear
    End Enum

    Public Enum CheckMatching As Byte
        Confirmation
        Always
        Never
    End Enum

    ''' <summary>
    ''' A bit set whose members can be combined with Or. Code Or Barcode is stored as 8 + 16 = 24,
    ''' and HasFlag(Barcode) on that value is true. The highest member, PriceGroup8 = 2^24, fits in
    ''' the Integer base type.
    ''' </summary>
    <Flags()>
    Public Enum TAdditionalColumns As Integer
        None = 0
        Code = 8
        Barcode = 16
        Catalog = 32
        Note = 64
        Currency = 128
        StoreQuantity = 256
        TaxNo = 512
        Bulstat = 1024
        City = 2048
        Address = 4096
        Phone = 8192
        CardNumber = 16384
        WholeSalePrice = 32768
        RetailPrice = 65536
        PriceGroup1 = 131072
        PriceGroup2 = 262144
        PriceGroup3 = 524288
        PriceGroup4 = 1048576
        PriceGroup5 = 2097152
        PriceGroup6 = 4194304
        PriceGroup7 = 8388608
        PriceGroup8 = 16777216
    End Enum

    ''' <summary>
    ''' Each member's value is the document count it names, and NoLimit is 0.
    ''' </summary>
    Public Enum TDocsLimitation As Integer
        NoLimit = 0
        Limit_50 = 50
        Limit_100 = 100
        Limit_250 = 250
        Limit_500 = 500
        Limit_1000 = 1000
        Limit_2500 = 2500
    End Enum

    Public Enum TFiscalReceiptCalculationMode As Byte
        Standard
        Аlternative
        Summarized
    End Enum

    Public Enum TLotMethod As Integer
        FIFO
        LIFO
        Choice
        FEFO
    End Enum

    Public Enum TOperationType As Byte
        SetEveryOperation
        WithTaxCredit
        WithoutTaxCredit
        FreeDeals
        ImportWithTaxCredit
        ImportWithoutTaxCredit
        Export
    End Enum

    Public Enum TPaymentMethod As Byte
        ClientPaidAll
        PaymentWindowManual
        PaymentWindowAuto
        AllasDuty
    End Enum

    ''' <summary>
    ''' SmartPrinter is 4, and Smart and FiscalPrintingMachine are the same value, so
    ''' VirtualFiscalPrinter, which follows the last alias, gets 5.
    ''' </summary>
    Public Enum TPrintReceiptSource As Integer
        None
        FPServerOld
        FPManagerNew
        DeviceManager
        SmartPrinter
        Smart = SmartPrinter
        FiscalPrintingMachine = SmartPrinter
        VirtualFiscalPrinter
    End Enum

    Public Enum TRestriction As Byte
        AllAvailable
        Delivery
        Sales
        Waste
        Revision
    End Enum

    Public Enum TRevisionPaymentType As Byte
        ByInPrices
        ByOutPrices
        ''' <summary>
        ''' PriceIn shares value 0 with ByInPrices.
        ''' </summary>
        PriceIn = ByInPrices
    End Enum

    Public Enum TTransferPrice As Byte
        PriceIn
        PriceOutSupplier
        PriceOutRecipient
        ''' <summary>
        ''' priceOutExt shares value 2 with PriceOutRecipient.
        ''' </summary>
        priceOutExt = PriceOutRecipient
    End Enum

    ''' <summary>
    ''' Several aliases share numbers with the main members: SerialNumberWork and BatchStockCards
    ''' are both 2 (LotsFIFO), and ExcelrisColet is 4 (LotsChoise). A stored 2 can therefore be read
    ''' under any of those names.
    ''' </summary>
    Public Enum TWorkMethod As Integer
        NoLotsAveragePrice
        NoLotsLastPrice
        LotsFIFO
        LotsLIFO
        LotsChoise
        LotsFEFO
        wmDBase = NoLotsAveragePrice
        LotWork = NoLotsLastPrice
        SerialNumberWork = LotsFIFO
        BatchStockCards = LotsFIFO
        ExcelrisColet = LotsChoise
    End Enum

#End Region

#Region "Dataset"

    ''' <summary>
    ''' Describes one setting. Index is the key looked up in the "Current" view, Default is returned
    ''' when the key or column is missing, and Level selects the column for the active user.
    ''' </summary>
    Private Structure ConfigurationItem
        Public Index As String
        ''' <summary>
        ''' Brackets are required because Default is a Visual Basic keyword.
        ''' </summary>
        Public [Default] As String
        Public Level As TConfigurationLevel
    End Structure

    ''' <summary>
    ''' Groups one ConfigurationItem per setting, so callers pass a whole descriptor (key, default
    ''' and level) to the get and save helpers rather than a bare key string.
    ''' </summary>
    Private Structure ConfigItems
        Public ActiveUserID As ConfigurationItem
        Public DatabaseType As ConfigurationItem
        Public DatabasePath As ConfigurationItem
        Public ServerName As ConfigurationItem
        Public ReplicationServerName As ConfigurationItem
        Public DatabaseName As ConfigurationItem
        Public UserName As ConfigurationItem
        Public UserPassword As ConfigurationItem
        Public SignOnOff As ConfigurationItem
        Public PrintController As ConfigurationItem
        Public UseTransactions As ConfigurationItem
        Public UseThreading As ConfigurationItem
        Public SQLLog As ConfigurationItem
        Public CheckForUpdates As ConfigurationItem
        Public LastCheckDate As ConfigurationItem
        Public InfoServiceCounter As ConfigurationItem
        Public InstanceCheck As ConfigurationItem
        Public HideDocumentFooter As ConfigurationItem
        Public DefaultUserName As ConfigurationItem
        Public DefaultUserPassword As ConfigurationItem
        Public DefaultDatabaseName As ConfigurationItem
        Public AllowPMSSItemsSynchronization As ConfigurationItem
        Public AutoComplete As ConfigurationItem
        Public AutoBackup As ConfigurationItem
        Public MaxBackupCount As ConfigurationItem
        Public UserDiscount As ConfigurationItem
        Public PriceFormat As ConfigurationItem
        Public QttyFormat As ConfigurationItem
        Public DefaultQtty As ConfigurationItem
        Public OperationsLockMode As ConfigurationItem
        Public LogAdvancedData As ConfigurationItem
        Public Assistant As ConfigurationItem
        Public Serialization As ConfigurationItem
        Public ShowStatusBar As ConfigurationItem
        Public ShowInfoPanels As ConfigurationItem
        Public ShowToolbar As ConfigurationItem
        Public Wizard As ConfigurationItem
        Public WarningSaveChages As ConfigurationItem
        Public ColoredInvalidQtty As ConfigurationItem
        Public Restriction As ConfigurationItem
        Public HideDeliveryPrices As ConfigurationItem
        Public HideQuantityInGoods As ConfigurationItem
        Public CodeSort As ConfigurationItem
        Public LimitedDocuments As ConfigurationItem
        Public UseToolBarSmallIcons As ConfigurationItem
        Public OperationType As ConfigurationItem
        Public PaymentMethod As ConfigurationItem
        Public RevisionPaymentType As ConfigurationItem
        Public QuickInvoice As ConfigurationItem
        Public TransferPriceOut As ConfigurationItem
        Public WriteOffByPriceOut As ConfigurationItem
        Public DiscountCalculation As ConfigurationItem
        Public MixedPayment As ConfigurationItem
        Public CompleteRevision As ConfigurationItem
        Public AdditionalColumns As ConfigurationItem
        Public PriceRulesActive As ConfigurationItem
        Public PriceRulesPreview As ConfigurationItem
        Public AllowSaleWithNoPrice As ConfigurationItem
        Public AllowChangeSalePrice As ConfigurationItem
        Public AutoPrepaid As ConfigurationItem
        Public StandartPrint As ConfigurationItem
        Public PrintPreview As ConfigurationItem
        Public FPPrintSource As ConfigurationItem
        Public SmartPrinterAddress As ConfigurationItem
        Public ClientDisplayInfo As ConfigurationItem
        Public DocumentsCopies As ConfigurationItem
        Public DocStyle As ConfigurationItem
        Public PrintZeroPayment As ConfigurationItem
        Public PrintLot As ConfigurationItem
        Public FiscalReceiptCalculationMode As ConfigurationItem
        Public WorkMethod As ConfigurationItem
        Public NegativeQtty As ConfigurationItem
        Public AutoProduce As ConfigurationItem
        Public VATPrice As ConfigurationItem
        Public VATPercent As ConfigurationItem
        Public DocsByObjects As ConfigurationItem
        Public Skin As ConfigurationItem
        Public Language As ConfigurationItem
        Public Country As ConfigurationItem
        Public SMTPServer As ConfigurationItem
        Public EmailSetup As ConfigurationItem
        Public ScannerPort As ConfigurationItem
        Public VATRegistration As ConfigurationItem
        Public OSSRegistration As ConfigurationItem
        Public InnerFormat As ConfigurationItem
        Public DropConfirmation As ConfigurationItem
        Public UsersByObjects As ConfigurationItem
        Public UsersByRegObjects As ConfigurationItem
        Public Version As ConfigurationItem
        Public PrintLandscape As ConfigurationItem
        Public ReportPrintFilters As ConfigurationItem
        Public LastSynchronizedItemnID As ConfigurationItem
        Public LastSynchronizedEmailID As ConfigurationItem
        Public DatabaseGUID As ConfigurationItem
        Public GoodNameDuplicate As ConfigurationItem
        Public GoodCodeDuplicate As ConfigurationItem
        Public GoodBarcodeDuplicate As ConfigurationItem
        Public GoodCatalogDuplicate As ConfigurationItem
        Public PartnerNameDuplicate As ConfigurationItem
        Public PartnerCodeDuplicate As ConfigurationItem
        Public PartnerTaxNoDuplicate As ConfigurationItem
        Public PartnerBulstatDuplicate As ConfigurationItem
        Public ObjectCodeDuplicate As ConfigurationItem
        Public UserNameDuplicate As ConfigurationItem
        Public UserCodeDuplicate As ConfigurationItem
        Public IsNotAssistantForm As ConfigurationItem
        Public WorkStationLockedObjectID As ConfigurationItem
        Public GroupPayment As ConfigurationItem
        Public DuplicateExistingInvoice As ConfigurationItem
        Public AllCurrenciesChange As ConfigurationItem
        Public ComissionPercent As ConfigurationItem
        Public PartnersFormAdditionalColumns As ConfigurationItem
        Public GoodsFormAdditionalColumns As ConfigurationItem
        Public DocumentModifyIsAllowed As ConfigurationItem
        Public SenderaEmail As ConfigurationItem
        Public SenderaPassword As ConfigurationItem
    End Structure

#End Region

#End Region

#Region "Private"

#Region "Save functions"

    ''' <summary>
    ''' Upserts a single key for one user and returns the number of affected rows, or 0 after
    ''' reporting an error. For a key that does not exist yet, the UPDATE affects 0 rows, so the
    ''' INSERT runs and normally returns 1.
    ''' </summary>
    Private Function SaveKey(ByVal db As Telbebex.Data.Database, ByVal UserID As Integer, ByVal Key As String, ByVal Value As String) As Integer
        Dim _query As String = String.Empty
        Try
            _query = "UPDATE configuration SET [Value] = ? WHERE UserID = ? AND [Key] = ?"
            ' The "?" placeholders are positional, so the arguments must follow the placeholder
            ' order: Value, UserID, Key here, and Key, Value, UserID in the insert below.
            SaveKey = db.ExecuteNonQuery(_query, Value, UserID, Key)
            If SaveKey <= 0 Then
                _query = "  INSERT INTO configuration ([Key], [Value], UserID) VALUES (?, ?, ?)"
                SaveKey = db.ExecuteNonQuery(_query, Key, Value, UserID)
            End If
        Catch ex As Exception
            ErrorReport.ShowError(ex, "Configuration.SaveKey", "")
            SaveKey = 0
        End Try
    End Function

    ''' <summary>
    ''' Routes a write to the user being edited in setup mode, otherwise to the active user, in the
    ''' same way the parameterless GetFromDataset routes reads.
    ''' </summary>
    Private Sub SaveIntoDataset(ByVal Item As ConfigurationItem, ByVal Value As String)
        If m_setupMode Then
            SaveIntoDataSetInner(Item, Value, m_selectedUserID)
        Else
            SaveIntoDataSetInner(Item, Value, ActiveUserID)
        End If
    End Sub
#End Region

#Region "Get functions"

    ''' <summary>
    ''' Resolves a setting value for a user. For the active user, the item's level picks the column.
    ''' For any other ID, GetColumnName maps the ID itself, so the item's level is ignored: user 7
    ''' reads "USER_7" and ID -1 reads "Database". When the key row or the column is missing, the
    ''' item's default is returned.
    ''' </summary>
    Private Function GetFromDatasetInner(ByVal Item As ConfigurationItem, ByVal UserID As Integer) As String
        Dim _columnName As String = String.Empty
        Dim _value As String = Item.Default
        If UserID = ActiveUserID Then
            Select Case Item.Level
                Case TConfigurationLevel.Program
                    Return Item.Default
                Case TConfigurationLevel.Database
                    _columnName = "Database"
                Case TConfigurationLevel.User
                    _columnName = "USER_" & UserID.ToString
            End Select
        Else
            _columnName = GetColumnName(UserID)
        End If
        ' DataView.Find searches the view's sort key, so it only works when the view is sorted on
        ' the key column. It returns -1 when Item.Index is not found.
        Dim KeyIndex As Integer = dsConfig.Tables("Current").DefaultView.Find(Item.Index)

        ' Both checks must pass before the cell is read. A user without a column yet, or a key
        ' with no row, keeps the default chosen above.
        If KeyIndex >= 0 AndAlso dsConfig.Tables("Current").Columns.Contains(_columnName) Then
            _value = CStr(dsConfig.Tables("Current").DefaultView(KeyIndex).Item(_columnName))
        End If
        Return _value
    End Function

    Private Function GetFromDataset(ByVal Item As ConfigurationItem, ByVal UserID As Integer) As String
        Return GetFromDatasetInner(Item, UserID)
    End Function

    Private Function GetFromDataset(ByVal Item As ConfigurationItem) As String
        If m_setupMode Then
            Return GetFromDatasetInner(Item, m_selectedUserID)
        Else
            Return GetFromDatasetInner(Item, ActiveUserID)
        End If
    End Function

    ''' <summary>
    ''' Stores an object ID for a user under Item and returns False, after reporting the error, when
    ''' the user ID is not positive or saving throws. When the user's column already exists, the
    ''' write is skipped if the stored ID already matches. For items other than the two object
    ''' items, the current ID stays 0, so any non-zero ObjectID is written.
    ''' </summary>
    Private Function SetObjectInner(ByVal UserID As Integer, ByVal ObjectID As Integer, ByVal Item As ConfigurationItem) As Boolean
        Try
            If UserID <= 0 Then
                Throw (New Exception("UserID must be greater then 0"))
            End If
            If dsConfig.Tables("Current").Columns.IndexOf(GetColumnName(UserID)) > -1 Then
                Dim CurrenltyObjectID As Integer
                Select Case Item.Index
                    Case cfgItem.UsersByObjects.Index
                        CurrenltyObjectID = GetObjectID(UserID)
                    Case cfgItem.UsersByRegObjects.Index
                        CurrenltyObjectID = GetObjectRegID(UserID)
                End Select

                If ObjectID <> CurrenltyObjectID Then SaveIntoDataSetInner(Item, ObjectID.ToString, UserID)
            Else
                ' With no column for this user there is no current value to compare, so the value
                ' is written unconditionally.
                SaveIntoDataSetInner(Item, ObjectID.ToString, UserID)
            End If

        Catch ex As Exception
            ErrorReport.ShowError(ex, "Configuration.SetObjectInner", "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads an integer setting for a user and returns 0 without a lookup for user IDs of 0 or
    ''' below. If the stored text does not convert with CInt, the error is reported and the item's
    ''' default is converted instead.
    ''' </summary>
    Private Function GetObjectInner(ByVal UserID As Integer, ByVal Item As ConfigurationItem) As Integer
        If UserID <= 0 Then Return 0
        Try
            Return CInt(GetFromDataset(Item, UserID))
        Catch ex As Exception
            ErrorReport.ShowError(ex, "Configuration.GetObjectInner", "")
            Return CInt(Item.Default)
        End Try
    End Function

    ''' <summary>
    ''' Builds the default print routing string by concatenating one fragment per operation type.
    ''' The fragments appear in the order of the calls below, which is not numeric order, so
    ''' reordering the calls changes the stored default.
    ''' </summary>
    Private Function DefaultPrintController() As String
        Dim Result As New System.Text.StringBuilder
        Result.Append(OperationDefaultPrintController(CType(2, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(1, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(8, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(3, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(11, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(15, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(16, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(17, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(41, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(42, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(43, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(19, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(13, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(14, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(12, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(9, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(10, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(4, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(24, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(5, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(28, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(34, CommonModule.TOperType)))
        Result.Append(OperationDefaultPrintController(CType(40, CommonModule.TOperType)))
        Return Result.ToString
    End Function

    ''' <summary>
    ''' Produces "&lt;N&gt;&lt;printer&gt;1&lt;/printer&gt;&lt;/N&gt;" for one operation type, where
    ''' N is the type's numeric value and printer is the name of the system default printer. For
    ''' type 2 and a printer named P the result is "&lt;2&gt;&lt;P&gt;1&lt;/P&gt;&lt;/2&gt;".
    ''' </summary>
    Private Function OperationDefaultPrintController(ByVal Oper As CommonModule.TOperType) As String

        Dim res As New StringBuilder
        ' A new PrintDocument starts with the system default printer in its PrinterSettings, which
        ' is where the printer name comes from. It is disposed once the name has been read.
        Dim PrintDocument As New Printing.PrintDocument
        res.Append("<").Append(CInt(Oper).ToString).Append(">").Append("<").Append(PrintDocument.PrinterSettings.PrinterName).Append(">").Append("1").Append("</").Append(PrintDocument.PrinterSettings.PrinterName).Append(">").Append("</").Append(CInt(Oper).ToString).Append(">")
        PrintDocument.Dispose()
        Return res.ToString
    End Function

    ''' <summary>
    ''' Maps an ID to a column in the "Current" table: -2 and 0 give "Program", -1 gives "Database",
    ''' and every other value gives "USER_" followed by the number. For example, 12 gives "USER_12"
    ''' and -3 gives "USER_-3".
    ''' </summary>
    Private Function GetColumnName(ByVal UserID As Integer) As String
        Select Case UserID
            Case -2
                Return "Program"
            Case -1
                Return "Database"
            Case 0
                Return "Program"
            Case Else
                Return "USER_" & UserID.ToString
        End Select
    End Function

#End Region

#End Region


End Class
End Namespace
