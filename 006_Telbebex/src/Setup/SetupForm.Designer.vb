Imports Telbebex.Controls

Namespace Setup
Partial Class SetupForm
    Inherits Telbebex.Controls.MIForm

    Friend WithEvents ilUsersAndGroups As ImageList
    Friend WithEvents lvUsersAndGroups As ListView

    Friend WithEvents lblMenus As Telbebex.Controls.MILabel
    Friend WithEvents tbPassword As Telbebex.Controls.MITextBox
    Friend WithEvents tbUserName As Telbebex.Controls.MITextBox
    Friend WithEvents tbServerName As Telbebex.Controls.MITextBox

    Friend WithEvents cbDBType As Telbebex.Controls.MIComboBox
    Friend WithEvents tbDBName As Telbebex.Controls.MITextBox
    Friend WithEvents cbSerialization As Telbebex.Controls.MIComboBox
    Friend WithEvents cbToolbar As Telbebex.Controls.MIComboBox
    Friend WithEvents cbStatusbar As Telbebex.Controls.MIComboBox
    Friend WithEvents cbAssistant As Telbebex.Controls.MIComboBox

    Friend WithEvents lblDBName As Telbebex.Controls.MILabel
    Friend WithEvents lblPassword As Telbebex.Controls.MILabel
    Friend WithEvents lblName As Telbebex.Controls.MILabel
    Friend WithEvents lblServer As Telbebex.Controls.MILabel
    Friend WithEvents lblDBType As Telbebex.Controls.MILabel

    Friend WithEvents btnApplySelected As Telbebex.Controls.MIButton
    Friend WithEvents btnSave As Telbebex.Controls.MIButton

    Friend WithEvents cbStandartPrinter As Telbebex.Controls.MIComboBox

    Friend WithEvents cbAutoComplete As Telbebex.Controls.MIComboBox
    Friend WithEvents cbRestriction As Telbebex.Controls.MIComboBox
    Friend WithEvents cbWorkMethod As Telbebex.Controls.MIComboBox
    Friend WithEvents cbAutoProduce As Telbebex.Controls.MIComboBox
    Friend WithEvents cbNegativeQtty As Telbebex.Controls.MIComboBox
    Friend WithEvents cbRevisionPayment As Telbebex.Controls.MIComboBox
    Friend WithEvents cbAutoBackup As Telbebex.Controls.MIComboBox

    Friend WithEvents tbUserDiscountPercent As Telbebex.Controls.MITextBox

    Friend WithEvents cbDocStyle As Telbebex.Controls.MIComboBox

    Friend WithEvents lblUsers As Telbebex.Controls.MILabel

    Friend WithEvents cbQttyFormat As Telbebex.Controls.MIComboBox

    Friend WithEvents cbDefaultQtty As Telbebex.Controls.MIComboBox

    Friend WithEvents cbPriceFormat As Telbebex.Controls.MIComboBox

    Friend WithEvents lblAutoComplete As Telbebex.Controls.MILabel
    Friend WithEvents cbCodeSort As Telbebex.Controls.MIComboBox
    Friend WithEvents lblCodeSort As Telbebex.Controls.MILabel
    Friend WithEvents tbReplicationsServerName As Telbebex.Controls.MITextBox
    Friend WithEvents lblLocalServer As Telbebex.Controls.MILabel
    Friend WithEvents TelbebexToolTip As ToolTip
    Friend WithEvents btnTestConnection As Telbebex.Controls.MIButton
    Friend WithEvents btnTestDeviceManager As Telbebex.Controls.MIButton
    Friend WithEvents btnDefaultDeviceManager As Telbebex.Controls.MIButton
    Friend WithEvents cbDelInvoice As Telbebex.Controls.MIComboBox
    Friend WithEvents lblDelInvoice As Telbebex.Controls.MILabel
    Friend WithEvents lblVat As Telbebex.Controls.MILabel
    Friend WithEvents cbVATRegistration As Telbebex.Controls.MIComboBox
    Friend WithEvents cbVATPrice As Telbebex.Controls.MIComboBox
    Friend WithEvents cbPrintZeroPay As MIComboBox
    Friend WithEvents lblPrintZeroPay As MILabel
    Friend WithEvents lblDocsVisualStyle As MILabel
    Friend WithEvents lblWorkMethod As MILabel
    Friend WithEvents lblVATRegistration As MILabel
    Friend WithEvents lblSpecialInterface As MILabel
    Friend WithEvents lblShowStatusBar As MILabel
    Friend WithEvents lblShowToolbar As MILabel
    Friend WithEvents lblSerialization As MILabel
    Friend WithEvents lblAssistant As MILabel
    Friend WithEvents lblMarkInvalidValues As MILabel
    Friend WithEvents lblSaveWarning As MILabel
    Friend WithEvents lblTipOfTheDay As MILabel
    Friend WithEvents lblHideGoodsPriceIn As MILabel
    Friend WithEvents lblHideGoodsQtty As MILabel
    Friend WithEvents lblPrint As MILabel
    Friend WithEvents lblDocsCopiesCount As MILabel
End Class
End Namespace
