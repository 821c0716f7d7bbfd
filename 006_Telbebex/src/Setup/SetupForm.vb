' Declares the state and the controls of a settings form, as one part of the SetupForm class,
' which derives from Telbebex.Controls.MIForm. Plain private fields hold the data the form works
' with: a save-dialog result, global settings, user list items, two Database references and three
' device managers, along with Boolean flags and fields named as earlier values. Friend WithEvents
' fields hold the combo boxes, labels, buttons, text boxes and group boxes, so the form's handlers
' can bind to their events with Handles clauses. One Shared field keeps a DeviceManagerSetup that
' every instance of the form sees. Option Strict On makes every narrowing conversion between these
' field types explicit and rules out late binding.
Option Explicit On 
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms
Imports Telbebex.Setup.VB.Global_Renamed
Imports Telbebex.Common
Imports Configuration = Telbebex.Common.Configuration.AppConfiguration
Imports Telbebex.Common.Settings
Imports nc = Telbebex.Common.NativeConsts
Imports System.Drawing.Imaging
Imports CryEngine = CrystalDecisions.CrystalReports.Engine
Imports Telbebex.CashRegisterSettings
Imports Telbebex.DeviceManagerSettings
Imports Telbebex.DBConnectionSettings
Imports Telbebex.NotificationSettings
Imports Telbebex.TaxCalculationSetting.RegistrationSetting
Imports System.Collections.Generic
Imports Telbebex.Data
Imports Telbebex.Common.TTranslate
Imports Telbebex.Setup.BarcodeSettings
Namespace Setup
Partial Public Class SetupForm
	Inherits Telbebex.Controls.MIForm

#Region "Declarations"
	''' <summary>
	''' Starts as the default of SaveDialogResult (Nothing, or zero if it is a value type) until
	''' code of the class assigns it.
	''' </summary>
	Private m_result As SaveDialogResult
	Private currentGlobalSettings As TGlobalSettings
	''' <summary>
	''' Declared without bounds, so the array is Nothing until it is created; code that indexes it
	''' must make sure it exists first.
	''' </summary>
	Private arrUserItems() As ListViewItem
	''' <summary>
	''' Configuration.TWorkMethod resolves through the Configuration import alias, so it is a type
	''' nested in Telbebex.Common.Configuration.AppConfiguration.
	''' </summary>
	Private oldWorkMethod As Configuration.TWorkMethod
	Private oldVatPriceValue As Boolean

	''' <summary>
	''' Configuration here is the import alias for Telbebex.Common.Configuration.AppConfiguration,
	''' so this field is an AppConfiguration and not a System.Configuration type.
	''' </summary>
	Private config As Configuration
	''' <summary>
	''' Two separate Database references, both Nothing until the class assigns them.
	''' </summary>
	Private dbApplication As Database
	Private dbReplication As Database

	''' <summary>
	''' This flag and the two Boolean fields after it are False when the form is constructed.
	''' </summary>
	Private oldMustLogAdvancedData As Boolean
	Private FPPrintSourceNonUserChange As Boolean
	Private oldPrintZeroPay As Boolean
	''' <summary>
	''' The three device managers are Nothing at construction, so any use before assignment throws a
	''' NullReferenceException.
	''' </summary>
	Private printManager As PrintersDeviceManager
	Private displayManager As DisplayDeviceManager
	Private scaleManager As ScaleDeviceManager
	''' <summary>
	''' The DeviceManagerSettings qualifier selects the Settings type from that namespace, not a
	''' same-named type reachable through the Telbebex.Common.Settings import.
	''' </summary>
	Private m_settings As DeviceManagerSettings.Settings
	''' <summary>
	''' These five flags all start as False, so each state they track counts as not yet reached when
	''' a new form opens.
	''' </summary>
	Private isBtnAdditionalColumnsClicked As Boolean
	Private isDeviceManagerQuestionAsked As Boolean
	Private isDeviceManagerDriverLoaded As Boolean
	Private isDeviceManagerTest As Boolean
	Private isSmartPrinterOnLocalHost As Boolean
	''' <summary>
	''' A compile-time constant: every use of the name gets the same literal text, spaces and dashes
	''' included.
	''' </summary>
	Private Const disabledString As String = " - - - "

	''' <summary>
	''' With WithEvents, any Handles clause bound to one of these fields follows the field:
	''' assigning a new control detaches the handlers from the old one and attaches them to the new
	''' one.
	''' </summary>
	Friend WithEvents cbAllowPMSSSync As Controls.MIComboBox
	Friend WithEvents lblAllowPMSSSync As Controls.MILabel

	Friend WithEvents btnEmailTest As Controls.MIButton
	Friend WithEvents tbEmailPassword As Controls.MITextBox
	Friend WithEvents lblEmailPassword As Controls.MILabel
	Friend WithEvents tbEmail As Controls.MITextBox
	Friend WithEvents lblEmail As Controls.MILabel
	''' <summary>
	''' A Windows Forms ErrorProvider shows an error icon next to a control once SetError gets
	''' non-empty text for it, and clears the icon when the text is empty.
	''' </summary>
	Friend WithEvents EmailErrorProvider As ErrorProvider
	Friend WithEvents pbAccept As System.Windows.Forms.PictureBox
	Friend WithEvents cbScanner As Controls.MIComboBox
	Friend WithEvents tbSmartPrinterAddress As Telbebex.Controls.MITextBox
	Friend WithEvents lblSmartPrinterAddress As Telbebex.Controls.MILabel
	Friend WithEvents cbTransferPriceOut As Controls.MIComboBox
	Friend WithEvents cbWriteOffByPriceOut As Controls.MIComboBox
	Friend WithEvents cbFiscalReceiptCalculationMode As Controls.MIComboBox
	Friend WithEvents lblTransferPriceOut As Controls.MILabel
	Friend WithEvents lblWriteOffByPriceOut As Controls.MILabel
	Friend WithEvents lblFiscalReceiptCalculationMode As Controls.MILabel
	Friend WithEvents lblDiscountMethod As Controls.MILabel
	Friend WithEvents lblComissionPercent As Controls.MILabel
	Friend WithEvents tbUserComissionPercent As Controls.MITextBox
	Friend WithEvents lblAutoPrepaid As Controls.MILabel
	Friend WithEvents cmbAutoPrepaid As Controls.MIComboBox
	Friend WithEvents cbOSSRegistration As Controls.MIComboBox
	Friend WithEvents lblOSSRegistration As Controls.MILabel
	Friend WithEvents lblScanner As Controls.MILabel

#End Region

	''' <summary>
	''' Holds components that are not controls; it stays Nothing until code of the class creates it.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' cmClone uses the older ContextMenu type and mnuColumns uses ContextMenuStrip. The two are
	''' separate APIs, and they attach to controls through the ContextMenu and ContextMenuStrip
	''' properties respectively.
	''' </summary>
	Friend WithEvents cmClone As System.Windows.Forms.ContextMenu
	Friend WithEvents mnuColumns As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents tvComponents As System.Windows.Forms.TreeView
	Friend WithEvents btnCancel As Telbebex.Controls.MIButton
	Friend WithEvents ilTreeViewImages As System.Windows.Forms.ImageList
	Friend WithEvents gbVisualSettings As Telbebex.Controls.MIGroupBox
	Friend WithEvents cbWizard As Telbebex.Controls.MIComboBox
	Friend WithEvents cbWarningSaveChages As Telbebex.Controls.MIComboBox
	Friend WithEvents cbColoredInvalidQtty As Telbebex.Controls.MIComboBox
	Friend WithEvents gbPrint As Telbebex.Controls.MIGroupBox
	Friend WithEvents cbDocumentsCopies As Telbebex.Controls.MIComboBox
	Friend WithEvents cbClientDisplayInfo As Telbebex.Controls.MIComboBox
	Friend WithEvents cbFPPPrint As Telbebex.Controls.MIComboBox
	Friend WithEvents cbPrintPreview As Telbebex.Controls.MIComboBox
	Friend WithEvents cbHideDeliveryPricesInGoods As Telbebex.Controls.MIComboBox
	Friend WithEvents cbHideQuantityInGoods As Telbebex.Controls.MIComboBox
	Friend WithEvents gbSpecialSettings As Telbebex.Controls.MIGroupBox
	Friend WithEvents gbKernelSettings As Telbebex.Controls.MIGroupBox
	Friend WithEvents gbOperationSettings As Telbebex.Controls.MIGroupBox
	Friend WithEvents cbPaymentMethod As Telbebex.Controls.MIComboBox
	Friend WithEvents lblPrintToDisplay As Telbebex.Controls.MILabel
	Friend WithEvents lblPrintToCashDevice As Telbebex.Controls.MILabel
	Friend WithEvents lblPrintPreview As Telbebex.Controls.MILabel
	Friend WithEvents lblAutoProduce As Telbebex.Controls.MILabel
	Friend WithEvents lblWorkWithNegativeQtty As Telbebex.Controls.MILabel
	Friend WithEvents lblQttyFormat As Telbebex.Controls.MILabel
	Friend WithEvents lblDefaultQtty As Telbebex.Controls.MILabel
	Friend WithEvents lblOperationsLockMode As Telbebex.Controls.MILabel
	Friend WithEvents cmbOperationsLockMode As Telbebex.Controls.MIComboBox
	Friend WithEvents lblGroupPayment As Telbebex.Controls.MILabel
	Friend WithEvents cbGroupPayment As Telbebex.Controls.MIComboBox
	Friend WithEvents lblLogAdvanceData As Telbebex.Controls.MILabel
	Friend WithEvents cmbLogAdvancedData As Telbebex.Controls.MIComboBox
	Friend WithEvents lblPriceFormat As Telbebex.Controls.MILabel
	Friend WithEvents lblRevisionPaymentType As Telbebex.Controls.MILabel
	Friend WithEvents lblPaymentMode As Telbebex.Controls.MILabel
	Friend WithEvents lblAutoBackup As Telbebex.Controls.MILabel
	Friend WithEvents lblMaxDiscount As Telbebex.Controls.MILabel
	Friend WithEvents clnUsersAndGroups As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblPrintLot As Telbebex.Controls.MILabel
	Friend WithEvents chPrintLot As Telbebex.Controls.MIComboBox
	Friend WithEvents cbDocsbyObjects As Telbebex.Controls.MIComboBox
	Friend WithEvents lblDocsbyObjects As Telbebex.Controls.MILabel
	Friend WithEvents cbDiscountMethod As Telbebex.Controls.MIComboBox
	Friend WithEvents gbDatabase As Telbebex.Controls.MIGroupBox
	Friend WithEvents lblMixedPayment As Telbebex.Controls.MILabel
	Friend WithEvents cbMixedPayment As Telbebex.Controls.MIComboBox
	Friend WithEvents lblCompleteRevision As Telbebex.Controls.MILabel
	Friend WithEvents cbCompleteRevision As Telbebex.Controls.MIComboBox
	Friend WithEvents gbOthers As Telbebex.Controls.MIGroupBox
	Friend WithEvents gbDeviceManager As Telbebex.Controls.MIGroupBox
	Friend WithEvents lblVisualStyle As Telbebex.Controls.MILabel
	Friend WithEvents tbSMTPServer As Telbebex.Controls.MITextBox
	Friend WithEvents lblSMTPServer As Telbebex.Controls.MILabel
	Friend WithEvents cbLanguage As Telbebex.Controls.MIComboBox
	Friend WithEvents cbCheckForUpdates As Telbebex.Controls.MIComboBox
	Friend WithEvents cbTheme As Telbebex.Controls.MIComboBox
	Friend WithEvents lblCheckForUpdates As Telbebex.Controls.MILabel
	Friend WithEvents lblLanguage As Telbebex.Controls.MILabel
	''' <summary>
	''' A PropertyGrid lists the public properties of the object given to its SelectedObject
	''' property and writes edits straight back to that object.
	''' </summary>
	Friend WithEvents pgSettings As System.Windows.Forms.PropertyGrid
	Friend WithEvents pnlDeviceManager As Telbebex.Controls.MIPanel
	Friend WithEvents btnNewBase As Telbebex.Controls.MIButton
	Friend WithEvents lblDatabasePath As Telbebex.Controls.MILabel
	Friend WithEvents tbDBPath As Telbebex.Controls.MITextBox
	Friend WithEvents cbAdditionalColumns As Telbebex.Controls.MIComboBox
	Friend WithEvents btnAdditionalColumns As Telbebex.Controls.MITouchButton
	Friend WithEvents lblAdditionalColumns As Telbebex.Controls.MILabel
	Friend WithEvents cbPriceRulesPreview As Telbebex.Controls.MIComboBox
	Friend WithEvents cbPriceRulesActive As Telbebex.Controls.MIComboBox
	Friend WithEvents lblPriceRulesActive As Telbebex.Controls.MILabel
	Friend WithEvents lblPriceRulesPreview As Telbebex.Controls.MILabel
	Friend WithEvents lblDocsLimitation As Telbebex.Controls.MILabel
	Friend WithEvents cbDocsLimitation As Telbebex.Controls.MIComboBox
	Friend WithEvents cbCountry As Telbebex.Controls.MIComboBox
	Friend WithEvents lblCountry As Telbebex.Controls.MILabel
	Friend WithEvents cbMaxBackupCount As Telbebex.Controls.MIComboBox
	Friend WithEvents lblMaxBackupCount As Telbebex.Controls.MILabel
	Friend WithEvents lblAllowSaleWithNoPrice As Telbebex.Controls.MILabel
	Friend WithEvents cmbAllowSaleWithNoPrice As Telbebex.Controls.MIComboBox
	Friend WithEvents lblAllowChangeSalePrice As Telbebex.Controls.MILabel
	Friend WithEvents cmbAllowChangeSalePrice As Telbebex.Controls.MIComboBox

#Region "Variables"
	''' <summary>
	''' Shared, so a single value serves every SetupForm instance and outlives any one form. It is
	''' Nothing until assigned, and whatever one form stores there, the next form finds.
	''' </summary>
	Private Shared m_setup As DeviceManagerSetup
#End Region

End Class
End Namespace
