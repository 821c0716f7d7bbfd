' Fills the setup form's controls from the shared config object, both the per-user settings and,
' on first load only, the global database, mail and locale settings. LoadUserConfigSettings is the
' central routine: it maps config values to combo indexes, then enables or disables controls
' depending on whether the form is loaded, which user is selected (-2 gets the default-user
' treatment) and the fiscal regulation mode. GetGlobalSettings snapshots the global values into a
' TGlobalSettings structure, and leaving the server or user name box refreshes default server
' credentials.
Namespace Setup
Partial Public Class SetupForm
    Inherits Telbebex.Controls.MIForm

    ''' <summary>
    ''' Most Boolean settings map to a combo index through CInt(value) * -1, because a VB True
    ''' converts to -1: True gives index 1 and False gives index 0. oldSelectedUser records which
    ''' user was loaded so later code can compare against it.
    ''' </summary>
    Private Sub LoadUserConfigSettings()
        oldSelectedUser = config.SelectedUserID
        cbAutoComplete.SelectedIndex = CInt(config.AutoComplete) * -1

        ' Only the seven listed values select an entry; any other AutoBackup value leaves the
        ' combo's current selection unchanged.
        Select Case config.AutoBackup
            Case 0
                cbAutoBackup.SelectedIndex = 0
            Case 900000
                cbAutoBackup.SelectedIndex = 1
            Case 1800000
                cbAutoBackup.SelectedIndex = 2
            Case 3600000
                cbAutoBackup.SelectedIndex = 3
            Case 7200000
                cbAutoBackup.SelectedIndex = 4
            Case 14400000
                cbAutoBackup.SelectedIndex = 5
            Case 28800000
                cbAutoBackup.SelectedIndex = 6
        End Select
        ' A count below 10 is treated as unset and replaced with 200 in config itself. The combo
        ' list starts at 10, so the index is the count minus 10: 200 gives index 190 and 10 gives
        ' index 0.
        If config.MaxBackupCount < 10 Then
            config.MaxBackupCount = 200
        End If
        cbMaxBackupCount.SelectedIndex = config.MaxBackupCount - 10

        tbUserDiscountPercent.Text = config.UserDiscount
        tbUserComissionPercent.Text = config.ComissionPercent
        cbPriceFormat.SelectedIndex = config.PriceFormat
        cbQttyFormat.SelectedIndex = config.QttyFormat
        cbDefaultQtty.SelectedIndex = config.DefaultQtty
        cmbOperationsLockMode.SelectedIndex = CInt(config.OperationsLockMode)
        cmbLogAdvancedData.SelectedIndex = CInt(config.MustLogAdvancedData) * -1
        cbGroupPayment.SelectedIndex = config.GroupPayment

        cbAssistant.SelectedIndex = CInt(config.Assistant) * -1
        cbWizard.SelectedIndex = CInt(config.Wizard) * -1
        cbToolbar.SelectedIndex = CInt(config.ShowToolbar) * -1
        cbStatusbar.SelectedIndex = CInt(config.ShowStatusBar) * -1

        cbSerialization.SelectedIndex = CInt(config.Serialization) * -1
        cbWarningSaveChages.SelectedIndex = CInt(config.WarningSaveChages) * -1
        cbColoredInvalidQtty.SelectedIndex = CInt(config.ColoredInvalidQtty) * -1
        cbRestriction.SelectedIndex = config.Restriction
        cbCodeSort.SelectedIndex = CInt(config.CodeSort) * -1
        Select Case config.DocumentsLimitation
            Case Configuration.TDocsLimitation.NoLimit
                cbDocsLimitation.SelectedIndex = 0
            Case Configuration.TDocsLimitation.Limit_50
                cbDocsLimitation.SelectedIndex = 1
            Case Configuration.TDocsLimitation.Limit_100
                cbDocsLimitation.SelectedIndex = 2
            Case Configuration.TDocsLimitation.Limit_250
                cbDocsLimitation.SelectedIndex = 3
            Case Configuration.TDocsLimitation.Limit_500
                cbDocsLimitation.SelectedIndex = 4
            Case Configuration.TDocsLimitation.Limit_1000
                cbDocsLimitation.SelectedIndex = 5
            Case Configuration.TDocsLimitation.Limit_2500
                cbDocsLimitation.SelectedIndex = 6
        End Select
        cbPaymentMethod.SelectedIndex = config.PaymentMethod
        cbRevisionPayment.SelectedIndex = CInt(config.RevisionPaymentType)
        cbTransferPriceOut.SelectedIndex = CInt(config.TransferPriceOut)
        cbFiscalReceiptCalculationMode.SelectedIndex = CInt(config.FiscalReceiptCalculationMode)
        cbWriteOffByPriceOut.SelectedIndex = CInt(config.WriteOffByPriceOut) * -1
        cbDelInvoice.SelectedIndex = CInt(config.QuickInvoice) * -1
        cbDiscountMethod.SelectedIndex = config.DiscountCalculation
        cbMixedPayment.SelectedIndex = CInt(config.MixedPayment) * -1
        cbCompleteRevision.SelectedIndex = CInt(config.CompleteRevision) * -1

        UpdateAdditionalColumnsContextMenu()

        cbPriceRulesActive.SelectedIndex = CInt(config.PriceRulesActive) * -1
        cbPriceRulesPreview.SelectedIndex = CInt(config.PriceRulesPreview) * -1

        cbHideQuantityInGoods.SelectedIndex = CInt(config.HideQuantityInGoods) * -1
        cbHideDeliveryPricesInGoods.SelectedIndex = CInt(config.HideDeliveryPrices) * -1
        cmbAllowSaleWithNoPrice.SelectedIndex = CInt(config.AllowSaleWithNoPrice) * -1
        cmbAllowChangeSalePrice.SelectedIndex = CInt(config.AllowChangeSalePrice) * -1
        cmbAutoPrepaid.SelectedIndex = CInt(config.AutoPrepaid) * -1

        cbStandartPrinter.SelectedIndex = config.StandartPrint
        cbPrintPreview.SelectedIndex = CInt(config.PrintPreview) * -1
        ' Preview is only meaningful for two of the standard-printer choices, so it is greyed out
        ' when the third entry (index 2) is selected.
        cbPrintPreview.Enabled = (cbStandartPrinter.SelectedIndex <> 2)
        tbSmartPrinterAddress.Text = config.SmartPrinterAddress
        cbClientDisplayInfo.SelectedIndex = CInt(config.ClientDisplayInfo) * -1
        cbDocumentsCopies.SelectedIndex = config.DocumentsCopies
        chPrintLot.SelectedIndex = CInt(config.PrintLot) * -1

        cbDocStyle.SelectedIndex = config.DocStyle

        ' The flag stays True only while this method writes the print-source and zero-pay combos,
        ' so any code that reads it can tell these programmatic changes apart from user edits.
        FPPrintSourceNonUserChange = True
        ' Under regulation 18 after the form has loaded, zero-payment printing is forced to its
        ' first entry. Only the two fiscal-printer sources keep their choice, shown at their enum
        ' value minus 3. Every other source falls back to index 0.
        If formLoaded AndAlso config.isRegulation18 Then
            cbPrintZeroPay.SelectedIndex = 0
            Select Case config.FPPrintSource
                Case Configuration.TPrintReceiptSource.FiscalPrintingMachine, Configuration.TPrintReceiptSource.VirtualFiscalPrinter
                    cbFPPPrint.SelectedIndex = CInt(config.FPPrintSource) - 3
                Case Else
                    cbFPPPrint.SelectedIndex = 0
            End Select
        Else
            cbPrintZeroPay.SelectedIndex = CInt(config.PrintZeroPayment) * -1
            cbFPPPrint.SelectedIndex = config.FPPrintSource
        End If
        FPPrintSourceNonUserChange = False

        ' Any exception from this comparison is swallowed, which leaves the address box's enabled
        ' state as it was.
        Try
            tbSmartPrinterAddress.Enabled = config.FPPrintSource = Configuration.TPrintReceiptSource.SmartPrinter
        Catch ex As Exception

        End Try

        ' Node 5 of the component tree hosts the device property grid. It becomes editable only
        ' when the device manager driver is loaded, the user has write permission, and the print
        ' source is DeviceManager.
        If Not tvComponents.SelectedNode Is Nothing Then
            If tvComponents.SelectedNode.Index = 5 Then
                If isDeviceManagerDriverLoaded AndAlso Me.HasDeviceManagerConfigWritePermission() And config.FPPrintSource = Configuration.TPrintReceiptSource.DeviceManager Then
                    pgSettings.Enabled = True
                Else
                    pgSettings.Enabled = False
                End If
            End If
        End If

        cbWorkMethod.SelectedIndex = config.WorkMethod
        cbNegativeQtty.SelectedIndex = CInt(config.NegativeQtty) * -1
        ' A negative mode is normalised to 1 and written back to config before it is used as an
        ' index, because SelectedIndex would not accept it.
        If (config.AutoProduceMode < 0) Then
            config.AutoProduceMode = 1
        End If
        cbAutoProduce.SelectedIndex = config.AutoProduceMode
        cbVATPrice.SelectedIndex = CInt(config.VATPrice) * -1
        cbVATRegistration.SelectedIndex = CInt(config.VATRegistration) * -1
        cbOSSRegistration.SelectedIndex = CInt(config.OSSRegistration) * -1

        ' User -2 always shows the default docs-by-objects value, read-only. Other users see and
        ' may edit their own value, unless they are auditors (handled below).
        If config.SelectedUserID = -2 Then
            cbDocsbyObjects.SelectedIndex = CInt(config.DefaultDocsByObjects) * (-1)

            cbDocsbyObjects.Enabled = False
        Else
            cbDocsbyObjects.SelectedIndex = CInt(config.DocsByObjects) * -1
            cbDocsbyObjects.Enabled = True
        End If

        If config.IsAuditor Then
            cbDocsbyObjects.Enabled = False
        End If

        ' These run after the combos are filled, so they see the freshly loaded lot and
        ' negative-quantity selections.
        ChangeLot()
        ChangeNegativeQtty()
        ' IndexOf returns -1 when the stored port is not among the items, so an unknown or empty
        ' port falls back to the first entry.
        cbScanner.SelectedIndex = cbScanner.Items.IndexOf(config.ScannerPort)
        If cbScanner.SelectedIndex = -1 Then
            cbScanner.SelectedIndex = 0
        End If

        If formLoaded Then
            ' For user -2 the device-related controls are enabled. The regulation-18 print-source
            ' mapping is reapplied here, inside the non-user-change flag, and the commission box
            ' is disabled.
            If config.SelectedUserID = -2 Then
                tbSmartPrinterAddress.Enabled = True
                cbClientDisplayInfo.Enabled = True

                FPPrintSourceNonUserChange = True
                cbFiscalReceiptCalculationMode.Enabled = True
                cbFPPPrint.Enabled = True
                If config.isRegulation18 Then
                    cbPrintZeroPay.Enabled = False

                    Select Case config.FPPrintSource
                        Case Configuration.TPrintReceiptSource.FiscalPrintingMachine, Configuration.TPrintReceiptSource.VirtualFiscalPrinter
                            cbFPPPrint.SelectedIndex = CInt(config.FPPrintSource) - 3
                        Case Else
                            cbFPPPrint.SelectedIndex = 0
                    End Select
                Else
                    cbPrintZeroPay.Enabled = True
                    cbFPPPrint.Enabled = True
                End If
                FPPrintSourceNonUserChange = False

                Try
                    tbSmartPrinterAddress.Enabled = config.FPPrintSource = Configuration.TPrintReceiptSource.SmartPrinter
                Catch ex As Exception

                End Try
                tbUserComissionPercent.Enabled = False
            Else
                ' Node 5 may only show user -2's settings. The selected user is switched to -2 and
                ' the whole method runs again, which then takes the -2 branch above and so cannot
                ' recurse further. Exit Sub stops the rest of this pass from overwriting those
                ' results.
                If Not tvComponents.SelectedNode Is Nothing AndAlso tvComponents.SelectedNode.Index = 5 AndAlso config.SelectedUserID <> -2 Then
                    config.SelectedUserID = -2

                    LoadUserConfigSettings()
                    Exit Sub
                End If

                ' For ordinary users the device and fiscal controls are read-only. Zero-payment
                ' printing stays editable only outside regulation 18.
                tbSmartPrinterAddress.Enabled = False
                cbClientDisplayInfo.Enabled = False

                cbFiscalReceiptCalculationMode.Enabled = False
                cbFPPPrint.Enabled = False

                If Not config.isRegulation18 Then
                    cbPrintZeroPay.Enabled = True
                End If

                tbUserComissionPercent.Enabled = True
            End If
        End If

        ' Global settings are loaded into their controls only once, before the form is marked
        ' loaded. The snapshot in currentGlobalSettings is taken first, so the controls are filled
        ' from the same values that the snapshot holds.
        If Not formLoaded Then
            GetGlobalSettings(currentGlobalSettings)
            SetControlsStateRegulation18()
            With currentGlobalSettings
                cbDBType.SelectedIndex = CInt(.DatabaseType)
                tbDBPath.Text = .DatabasePath
                tbServerName.Text = .ServerName
                tbReplicationsServerName.Text = .ReplicationServerName
                tbDBName.Text = .DatabaseName
                tbUserName.Text = .UserName
                tbPassword.Text = .UserPassword

                tbSMTPServer.Text = .SMTPServer

                ' Language and country are chosen by SelectedValue, the enum's integer, rather
                ' than by position in the list.
                cbLanguage.SelectedValue = CInt(.Language)
                cbCountry.SelectedValue = CInt(.Country)
                cbCheckForUpdates.SelectedIndex = CInt(.CheckForUpdates) * -1

                cbAllowPMSSSync.SelectedIndex = CInt(.AllowPMSsItemsSync) * -1
            End With
            FillThemeCombo()
            ChangeDatabaseType()
        End If
    End Sub

    ''' <summary>
    ''' Copies each global value from config field by field. EmailSetup is stored as a clone, so
    ''' changing the snapshot's email settings does not touch the object that config holds.
    ''' </summary>
    Private Sub GetGlobalSettings(ByRef globalSettings As TGlobalSettings)
        globalSettings.DatabaseType = config.DatabaseType
        globalSettings.DatabasePath = config.DatabasePath
        globalSettings.ServerName = config.ServerName
        globalSettings.ReplicationServerName = config.ReplicationServerName
        globalSettings.DatabaseName = config.DatabaseName
        globalSettings.UserName = config.UserName
        globalSettings.UserPassword = config.UserPassword

        globalSettings.SMTPServer = config.SMTPServer
        globalSettings.EmailSetup = CType(config.EmailSetup.Clone(), EmailSettings)

        globalSettings.ScannerPort = config.ScannerPort
        globalSettings.Skin = config.Skin
        globalSettings.Language = config.Language
        globalSettings.Country = config.Country
        globalSettings.CheckForUpdates = config.CheckForUpdates
        globalSettings.AllowPMSsItemsSync = config.AllowPMSSItemsSynchronization
        globalSettings.PrintLot = config.PrintLot
    End Sub

    ''' <summary>
    ''' Both the user name box and the server name box share this handler, so default credentials
    ''' are recomputed whenever focus leaves either of them.
    ''' </summary>
    Private Sub OnServerControlLeave(ByVal sender As Object, ByVal e As EventArgs) Handles tbUserName.Leave, tbServerName.Leave
        SetDefaultServerCredentials()
    End Sub

End Class
End Namespace
