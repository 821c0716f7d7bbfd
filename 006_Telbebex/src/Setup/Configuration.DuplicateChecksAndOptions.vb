' Exposes stored program settings as typed properties on the configuration object, and holds the
' print-decision and sign-on helpers. Most properties share one pattern: the getter reads the
' value through GetFromDataset using a cfgItem key and converts it to the property type. If any
' exception occurs, it returns that key's Default instead. The setter writes a string through
' SaveIntoDataset, turning booleans and enums into numbers with CInt first. ScannerPort and
' EmailSetup instead cache their value in a backing field, load it from configHash or GetNode, and
' write it with SaveNode. GetPrintAction combines StandartPrint, PrintPreview, WarningSaveChages
' and printer availability into a PrintAction, and may persist a changed StandartPrint through
' SaveChanges.
Imports Telbebex.Common.CommonModule
Imports Telbebex.Resources.Dictionary
Imports System.Xml.Serialization
Imports System.Data
Imports Telbebex.Data
Imports Telbebex.Common
Imports Telbebex.Controls.MIMessageBox
Imports System.Data.Sql
Imports Telbebex.MISASecurity
Imports System.Math
Imports System.Security

Namespace Setup
Partial Public Class Configuration

#Region "PrintPreview"
    'Preview of PriceRules
    Property PriceRulesPreview() As Boolean
        Get
            Try
                ' The stored value is converted to Boolean on return; a failed read or a failed
                ' conversion both fall into the Catch.
                Return GetFromDataset(Me.cfgItem.PriceRulesPreview)
            Catch ex As Exception
                ' The fallback is the item's Default, so a missing or malformed entry never
                ' surfaces as an error to callers.
                Return cfgItem.PriceRulesPreview.Default
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' In Visual Basic CInt(True) is -1, so True is stored as "-1" and False as "0"; any
            ' reader of this entry must accept -1 as true.
            Me.SaveIntoDataset(cfgItem.PriceRulesPreview, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Showing the documents in document list 'Documents Panel'"
    Property DocumentsLimitation() As TDocsLimitation
        Get
            Try
                ' Converting to an enum does not check the range, so a stored number that matches
                ' no TDocsLimitation member is returned unchanged rather than falling back to the
                ' default.
                Return CType(GetFromDataset(cfgItem.LimitedDocuments), TDocsLimitation)
            Catch ex As Exception
                Return CType(cfgItem.LimitedDocuments.Default, TDocsLimitation)
            End Try
        End Get
        Set(ByVal Value As TDocsLimitation)
            ' The enum is stored by its underlying integer, so renumbering TDocsLimitation members
            ' would change the meaning of values already saved.
            Me.SaveIntoDataset(cfgItem.LimitedDocuments, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "TOOLBAR smallIcons"
    Property UseToolBarSmallIcons() As Boolean
        Get
            Try
                ' Uses the same read-or-default pattern as PriceRulesPreview, with its own cfgItem
                ' key.
                Return GetFromDataset(cfgItem.UseToolBarSmallIcons)
            Catch ex As Exception
                Return cfgItem.UseToolBarSmallIcons.Default
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Me.SaveIntoDataset(cfgItem.UseToolBarSmallIcons, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "IDLastSinchronizedItem"
    Property LastSynchronizedItemnID() As Integer
        Get
            Try
                ' The stored text is converted to Integer; if it cannot be converted, the Catch
                ' returns the default rather than zero.
                Return GetFromDataset(cfgItem.LastSynchronizedItemnID)
            Catch ex As Exception
                Return cfgItem.LastSynchronizedItemnID.Default
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Integer.ToString writes no group separators, so the saved text reads back as the
            ' same number.
            Me.SaveIntoDataset(cfgItem.LastSynchronizedItemnID, Value.ToString)
        End Set
    End Property
#End Region

#Region "DatabaseGUID"
    Property DatabaseGUID() As String
        Get
            Try
                ' A failed read returns the item's Default rather than Nothing.
                Return GetFromDataset(cfgItem.DatabaseGUID)
            Catch ex As Exception
                Return cfgItem.DatabaseGUID.Default
            End Try
        End Get
        Set(ByVal Value As String)
            ' The string is passed through without conversion; whatever SaveIntoDataset does with
            ' Nothing or an empty string decides what a later read returns.
            Me.SaveIntoDataset(cfgItem.DatabaseGUID, Value)
        End Set
    End Property
#End Region

#Region "Reject new good with duplicate name"
    Property GoodDuplicateName() As CheckMatching
        Get
            Try
                ' Each duplicate-check setting has its own key, so name, code, catalog code and
                ' barcode checks for goods can be configured independently; the CheckMatching
                ' value is only stored here and acted on by its callers.
                Return CType(GetFromDataset(cfgItem.GoodNameDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.GoodNameDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            ' Stored as the enum's integer, the same encoding used by every CheckMatching property
            ' in this class.
            Me.SaveIntoDataset(cfgItem.GoodNameDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new good with duplicate code"
    Property GoodDuplicateCode() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.GoodCodeDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.GoodCodeDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.GoodCodeDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new good with duplicate catalogCode"
    Property GoodDuplicateCatalog() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.GoodCatalogDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.GoodCatalogDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.GoodCatalogDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new good with duplicate barcode"
    Property GoodDuplicateBarcode() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.GoodBarcodeDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.GoodBarcodeDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.GoodBarcodeDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new partner with duplicate Name"
    Property PartnerDuplicateName() As CheckMatching
        Get
            Try
                ' The partner checks mirror the goods checks one key per field, so adding a new
                ' checked field means adding a new cfgItem key and a matching property.
                Return CType(GetFromDataset(cfgItem.PartnerNameDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.PartnerNameDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.PartnerNameDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new partner with duplicate code"
    Property PartnerDuplicateCode() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.PartnerCodeDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.PartnerCodeDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.PartnerCodeDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new partner with duplicate TaxNO"
    Property PartnerDuplicateTaxNo() As CheckMatching
        Get
            Try
                ' Tax number and Bulstat use separate keys, so either check can be on while the
                ' other is off.
                Return CType(GetFromDataset(cfgItem.PartnerTaxNoDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.PartnerTaxNoDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.PartnerTaxNoDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new partner with duplicate Bulstat"
    Property PartnerDuplicateBulstat() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.PartnerBulstatDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.PartnerBulstatDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.PartnerBulstatDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new Object with duplicate code"
    Property ObjectDuplicateCode() As CheckMatching
        Get
            Try
                ' Uses the same read-or-default pattern as the goods and partner checks.
                Return CType(GetFromDataset(cfgItem.ObjectCodeDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.ObjectCodeDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.ObjectCodeDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new UserName with duplicate username"
    Property UserDuplicateName() As CheckMatching
        Get
            Try
                ' User name and user code checks are stored separately, just like the partner
                ' checks.
                Return CType(GetFromDataset(cfgItem.UserNameDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.UserNameDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.UserNameDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Reject new Username with duplicate UserCode"
    Property UserDuplicateCode() As CheckMatching
        Get
            Try
                Return CType(GetFromDataset(cfgItem.UserCodeDuplicate), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.UserCodeDuplicate.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.UserCodeDuplicate, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "Is Assistant Form"
    Property IsAssistantForm() As Boolean
        Get
            Try
                ' The entry stores the negated flag, so the getter inverts it. For example, a
                ' stored "0" reads as True and a stored "-1" reads as False.
                Return Not CBool(GetFromDataset(cfgItem.IsNotAssistantForm))
            Catch ex As Exception
                ' The default is also taken from the negated entry and inverted, so the fallback
                ' follows the same rule as a stored value.
                Return Not CBool(cfgItem.IsNotAssistantForm.Default)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Not Value is encoded before saving. For example, setting True stores CInt(False) =
            ' "0", and setting False stores CInt(True) = "-1".
            Me.SaveIntoDataset(cfgItem.IsNotAssistantForm, CInt(Not Value).ToString)
        End Set
    End Property
#End Region

#Region "Scanner port"
    Property ScannerPort() As String
        Get
            ' The value is loaded lazily on first read and then cached. Because the test is on
            ' Nothing, a source that yields Nothing is queried again on every read.
            If m_ScannerPort Is Nothing Then
                ' An entry in configHash takes precedence; GetNode is consulted only when the hash
                ' has no key for this item.
                m_ScannerPort = If(configHash.Contains(cfgItem.ScannerPort), configHash(cfgItem.ScannerPort), GetNode(cfgItem.ScannerPort))
            End If
            Return m_ScannerPort
        End Get
        Set(ByVal Value As String)
            ' The cache is updated before SaveNode, and SaveNode's result is not checked, so the
            ' in-memory value changes even if the save does not succeed.
            m_ScannerPort = Value
            SaveNode(cfgItem.ScannerPort, m_ScannerPort)
        End Set
    End Property
#End Region

#Region "EmailSettings"
    Property EmailSetup() As EmailSettings
        Get
            If m_EmailSetup Is Nothing Then
                ' The stored text is XML that is deserialized once into an EmailSettings object;
                ' later reads return that same cached instance.
                m_EmailSetup = XMLDeserialize(Of EmailSettings)(If(configHash.Contains(cfgItem.EmailSetup), configHash(cfgItem.EmailSetup), GetNode(cfgItem.EmailSetup)))
            End If
            ' Callers receive the cached instance itself, so changing its fields alters what later
            ' reads see but saves nothing until the setter is assigned.
            Return m_EmailSetup
        End Get
        Set(ByVal Value As EmailSettings)
            m_EmailSetup = Value
            ' The whole object is serialized back to XML and written as one node, replacing the
            ' previous settings entirely.
            SaveNode(cfgItem.EmailSetup, XMLSerialize(m_EmailSetup))
        End Set
    End Property
#End Region

#Region "GroupPayment"
    Property GroupPayment() As TGroupPayment
        Get
            Try
                ' As with the other enum settings, an undefined stored number passes through the
                ' conversion instead of falling back to the default.
                Return CType(GetFromDataset(cfgItem.GroupPayment), TGroupPayment)
            Catch ex As Exception
                Return CType(cfgItem.GroupPayment.Default, TGroupPayment)
            End Try
        End Get
        Set(ByVal Value As TGroupPayment)
            Me.SaveIntoDataset(cfgItem.GroupPayment, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "DatatSetConfig"
    Property DataSetConfig() As DataSet
        Get
            ' Returns the dsConfig reference itself; changes made to the returned DataSet act on
            ' the same object this class holds.
            Return dsConfig
        End Get
        Set(ByVal Value As DataSet)
            ' Assigning replaces the dsConfig reference outright; nothing from the previous
            ' DataSet is carried over.
            dsConfig = Value
        End Set
    End Property
#End Region

#Region "DefaultQtty"
    Property DefaultQtty() As Double
        Get
            Try
                ' The stored text is converted to Double; if it cannot be converted, the Catch
                ' returns the item's Default.
                Return GetFromDataset(cfgItem.DefaultQtty)
            Catch ex As Exception
                Return cfgItem.DefaultQtty.Default
            End Try
        End Get
        Set(ByVal Value As Double)
            ' Double.ToString uses the current culture, so 1.5 may be written as "1,5"; reading it
            ' back relies on GetFromDataset converting under a compatible culture.
            Me.SaveIntoDataset(cfgItem.DefaultQtty, Value.ToString)
        End Set
    End Property
#End Region

#Region "Is payment cash allowed"
    Public ReadOnly Property IsPaymentCashAllowed() As Boolean
        Get
            ' The result is a constant True and does not depend on any stored setting.
            Return True
        End Get
    End Property
#End Region

#Region "Calculation mode of the fiscal receipt"
    Public Property FiscalReceiptCalculationMode() As TFiscalReceiptCalculationMode
        Get
            Try
                ' The mode is stored as the enum's integer, using the same pattern as the other
                ' enum settings.
                Return CType(GetFromDataset(cfgItem.FiscalReceiptCalculationMode), TFiscalReceiptCalculationMode)
            Catch ex As Exception
                Return CType(cfgItem.FiscalReceiptCalculationMode.Default, TFiscalReceiptCalculationMode)
            End Try
        End Get
        Set(ByVal Value As TFiscalReceiptCalculationMode)
            Me.SaveIntoDataset(cfgItem.FiscalReceiptCalculationMode, CInt(Value).ToString)
        End Set
    End Property
#End Region


#Region "InvoiceNumberIsExist"
    Property ExistingInvoiceDuplicate() As CheckMatching
        Get
            Try
                ' The value is converted to CheckMatching; a failed read returns the item's
                ' Default.
                Return CType(GetFromDataset(cfgItem.DuplicateExistingInvoice), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.DuplicateExistingInvoice.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.DuplicateExistingInvoice, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "AllCurrenciesChange"
    Property ChangeAllCurrencies() As CheckMatching
        Get
            Try
                ' Uses the same CheckMatching pattern, with its own key.
                Return CType(GetFromDataset(cfgItem.AllCurrenciesChange), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.AllCurrenciesChange.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.AllCurrenciesChange, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "DocumentModifyIsAllowed"
    Property DocumentModifyIsAllowed() As CheckMatching
        Get
            Try
                ' Stored like the duplicate checks, as the integer of a CheckMatching value.
                Return CType(GetFromDataset(cfgItem.DocumentModifyIsAllowed), CheckMatching)
            Catch ex As Exception
                Return CType(cfgItem.DocumentModifyIsAllowed.Default, CheckMatching)
            End Try
        End Get
        Set(ByVal Value As CheckMatching)
            Me.SaveIntoDataset(cfgItem.DocumentModifyIsAllowed, CInt(Value).ToString)
        End Set
    End Property
#End Region

#Region "IsAuditor"
    Property IsAuditor() As Boolean
        Get
            ' Unlike the neighbouring settings, this flag lives only in m_isAuditor and is never
            ' written through SaveIntoDataset or SaveNode.
            Return m_isAuditor
        End Get
        Set(ByVal Value As Boolean)
            m_isAuditor = Value
        End Set
    End Property
#End Region

#Region "ComissionPercent"
    Property ComissionPercent() As Double
        Get
            Try
                ' Uses the same culture-dependent Double round trip as DefaultQtty.
                Return GetFromDataset(cfgItem.ComissionPercent)
            Catch ex As Exception
                Return cfgItem.ComissionPercent.Default
            End Try
        End Get
        Set(ByVal Value As Double)
            Me.SaveIntoDataset(cfgItem.ComissionPercent, Value.ToString)
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Decides what to do after a document or operation is finished: DontAnything to stop,
    ''' DontPrint to skip printing, or Print / PrintPreview. Prompts shown depend on StandartPrint,
    ''' and the Confirmation prompt may change and persist StandartPrint.
    ''' </summary>
    Public Function GetPrintAction(ByVal IsOperation As Boolean, ByVal Caption As String, ByVal dbApp As Database,
                                   Optional isPrintAgain As Boolean = False) As PrintAction
        ' When printing again, every prompt is skipped and only printer availability and
        ' PrintPreview decide the result.
        If Not isPrintAgain Then
            ' Always, Confirmation, and every other value (handled by Case Else) lead to different
            ' prompt paths.
            Select Case StandartPrint
                Case Telbebex.Setup.Configuration.TStandartPrint.Always
                    If IsOperation Then
                        ' For operations, the save confirmation is shown only when
                        ' WarningSaveChages is on. Answering No aborts everything; answering Yes
                        ' falls through to the printer checks.
                        If WarningSaveChages AndAlso Telbebex.Controls.MIMessageBox.Show(
                            Telbebex.Resources.Dictionary.GetResource("strSaveOper"),
                            Caption, MIMessageBoxButtons.YesNo,
                            MIMessageBoxIcon.Question,
                            MessageBoxDefaultButtonEx.Button1) =
                            Telbebex.Controls.MIMessageBox.DialogResult.No Then
                            Return PrintAction.DontAnything
                        End If
                    End If
                Case Telbebex.Setup.Configuration.TStandartPrint.Confirmation
                    Dim Result As Telbebex.Controls.MIMessageBox.DialogResult
                    ' With preview on, operations get the save confirmation before the print
                    ' question; with preview off, they go straight to the print question.
                    If PrintPreview Then
                        If IsOperation Then
                            If WarningSaveChages AndAlso Telbebex.Controls.MIMessageBox.Show(
                                Telbebex.Resources.Dictionary.GetResource("strSaveOper"),
                                Caption, MIMessageBoxButtons.YesNo,
                                MIMessageBoxIcon.Question,
                                MessageBoxDefaultButtonEx.Button1) =
                                Telbebex.Controls.MIMessageBox.DialogResult.No Then
                                Return PrintAction.DontAnything
                            End If
                            ' For operations the print question offers Cancel and a "don't ask
                            ' again" checkbox, initially unchecked.
                            Result = Telbebex.Controls.MIMessageBox.Show(
                                Telbebex.Resources.Dictionary.GetResource("strAskPrint"), Caption,
                                  MIMessageBoxButtons.YesNoCancel, MIMessageBoxIcon.Information,
                                  MessageBoxDefaultButtonEx.Button1,
                                  Telbebex.Resources.Dictionary.GetResource("strDontAskMeAgain"), False)
                            ' A checked box turns the answer into a standing rule. Yes sets Always
                            ' and No sets Never, while Cancel leaves the mode unchanged but still
                            ' calls SaveChanges.
                            If Telbebex.Controls.MIMessageBox.CheckBoxChecked Then
                                If Result = Telbebex.Controls.MIMessageBox.DialogResult.Yes Then
                                    StandartPrint = TStandartPrint.Always
                                ElseIf Result = Telbebex.Controls.MIMessageBox.DialogResult.No Then
                                    StandartPrint = TStandartPrint.Never
                                End If
                                ' SaveChanges(dbApp) persists the new mode, which is why the
                                ' function needs a Database argument.
                                Me.SaveChanges(dbApp)
                            End If
                        Else
                            ' For non-operations only Yes or No is offered and there is no
                            ' checkbox, so Result can never be Cancel on this path.
                            Result = Telbebex.Controls.MIMessageBox.Show(
                                Telbebex.Resources.Dictionary.GetResource("strAskPrint"), Caption,
                                 MIMessageBoxButtons.YesNo, MIMessageBoxIcon.Information,
                                 MessageBoxDefaultButtonEx.Button1)
                        End If
                    Else
                        If IsOperation Then
                            ' Same prompt and checkbox handling as the preview branch, minus the
                            ' save confirmation.
                            Result = Telbebex.Controls.MIMessageBox.Show(
                                Telbebex.Resources.Dictionary.GetResource("strAskPrint"), Caption,
                                  MIMessageBoxButtons.YesNoCancel, MIMessageBoxIcon.Information,
                                  MessageBoxDefaultButtonEx.Button1,
                                  Telbebex.Resources.Dictionary.GetResource("strDontAskMeAgain"), False)
                            If Telbebex.Controls.MIMessageBox.CheckBoxChecked Then
                                If Result = Telbebex.Controls.MIMessageBox.DialogResult.Yes Then
                                    StandartPrint = TStandartPrint.Always
                                ElseIf Result = Telbebex.Controls.MIMessageBox.DialogResult.No Then
                                    StandartPrint = TStandartPrint.Never
                                End If
                                ' Worked case: Confirmation mode, preview off, operation; the user
                                ' ticks the box and answers Yes. StandartPrint becomes Always and
                                ' is saved, and if a printer is available the function returns
                                ' Print.
                                Me.SaveChanges(dbApp)
                            End If
                        Else
                            Result = Telbebex.Controls.MIMessageBox.Show(
                                Telbebex.Resources.Dictionary.GetResource("strAskPrint"), Caption,
                                 MIMessageBoxButtons.YesNo, MIMessageBoxIcon.Information,
                                 MessageBoxDefaultButtonEx.Button1)
                        End If
                    End If
                    ' Cancel aborts the whole action and No skips only printing; Yes leaves the
                    ' Select and continues to the printer check.
                    If Result = Telbebex.Controls.MIMessageBox.DialogResult.Cancel Then
                        Return PrintAction.DontAnything
                    ElseIf Result = Telbebex.Controls.MIMessageBox.DialogResult.No Then
                        Return PrintAction.DontPrint
                    End If
                ' Reached for Never and for any other stored value. The optional save confirmation
                ' still runs, but the result is never a print.
                Case Else
                    If IsOperation Then
                        If WarningSaveChages AndAlso Telbebex.Controls.MIMessageBox.Show(
                            Telbebex.Resources.Dictionary.GetResource("strSaveOper"),
                            Caption, MIMessageBoxButtons.YesNo,
                            MIMessageBoxIcon.Question,
                            MessageBoxDefaultButtonEx.Button1) =
                            Telbebex.Controls.MIMessageBox.DialogResult.No Then
                            Return PrintAction.DontAnything
                        End If
                    End If
                    Return PrintAction.DontPrint
            End Select
        End If
        ' Checked after any prompts, so a user who answered Yes still gets DontPrint when no
        ' printer is available.
        If Not IsPrinterAvailable() Then
            Return PrintAction.DontPrint
        Else
            ' PrintPreview selects preview or direct print; the same flag also decided earlier
            ' whether the save prompt was shown in Confirmation mode.
            If PrintPreview Then
                Return PrintAction.PrintPreview
            Else
                Return PrintAction.Print
            End If
        End If
    End Function
#Region "Shutdown the program"
    ''' <summary>
    ''' Marks the program as signed on. The result is True only when SignOnOff was exactly "OFF"
    ''' before and SaveNode reports success in writing "ON".
    ''' </summary>
    Public Function SignOn() As Boolean
        Dim x As Boolean = True
        ' Any value other than "OFF", including an empty one, counts as already signed on.
        If SignOnOff <> "OFF" Then x = False
        ' And does not short-circuit, so SaveNode writes "ON" even when x is False. For example,
        ' if SignOnOff is already "ON", the node is rewritten and the function still returns
        ' False.
        If x And SaveNode(cfgItem.SignOnOff, "ON") Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Logging out from soft"
    Public Sub SignOff()
        ' Goes through the SignOnOff property, so whatever its setter does to persist the value
        ' applies here.
        Me.SignOnOff = "OFF"
    End Sub
#End Region

End Class
End Namespace
