' Writes each change made on the setup form's combos and text boxes into the settings objects,
' then refreshes the Apply button. One handler serves every control and picks a branch by the
' sender's Name. Per-user options go to config, while database, scanner, language, country, theme
' and similar machine-wide options go to currentGlobalSettings. Some branches first ask for a
' Yes/No confirmation; answering No puts the control back to the stored value and returns early,
' which skips the Apply-button refresh at the end. Several branches also enable or disable
' dependent controls or call other form methods such as ChangeLot, ChangeNegativeQtty,
' ChangeDatabaseType and SetControlsStateRegulation18.
Imports Telbebex.CommonModule
Imports System.Resources
Imports Telbebex.DBModule
Imports Telbebex.Common
Imports Telbebex.Controls
Imports Telbebex.Resources

Namespace Setup
    Partial Public Class SetupForm
        Inherits Controls.MIForm

        ''' <summary>
        ''' Shared by every settings control, so the sender must be one of the controls named in the
        ''' cases below; any other control's Name matches nothing and only refreshes the Apply
        ''' button.
        ''' </summary>
        Private Sub OnSettingsCombosChange(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Changes made while the form is still loading or while another user's settings are
            ' being loaded are ignored, so filling the controls in code does not write back into
            ' config or mark it changed.
            If formLoaded AndAlso Not changingUser Then
                DoEvents()
                ' Two-item Yes/No combos use CBool(SelectedIndex * -1) throughout: index 0 gives
                ' 0, which is False, and index 1 gives -1, which is True; any other nonzero index
                ' also gives True.
                Select Case DirectCast(sender, Control).Name
                    Case cbAutoComplete.Name
                        config.AutoComplete = CBool(cbAutoComplete.SelectedIndex * -1)

                    Case cbAutoBackup.Name
                        If Not cbAutoBackup.SelectedIndex = 0 Then
                            ' The interval doubles with each later index: index 1 gives 9 * 1 *
                            ' 100000 = 900000, index 2 gives 1800000 and index 3 gives 3600000;
                            ' index 0 stores 0.
                            config.AutoBackup = CInt(9 * 2 ^ (cbAutoBackup.SelectedIndex - 1) * 1000 * 100)
                        Else
                            config.AutoBackup = 0
                        End If
                        ' The maximum backup count only matters while backups are on, so its combo
                        ' follows the first item.
                        cbMaxBackupCount.Enabled = (cbAutoBackup.SelectedIndex <> 0)
                    Case cbMaxBackupCount.Name
                        ' Index 0 stands for 10 backups and each later item adds one, so index 5
                        ' stores 15.
                        config.MaxBackupCount = cbMaxBackupCount.SelectedIndex + 10
                    Case tbUserDiscountPercent.Name
                        ' An empty or non-numeric box is refilled with the stored value, so the CDbl
                        ' calls below have text to convert.
                        If tbUserDiscountPercent.Text.Trim = String.Empty OrElse Not IsNumeric(tbUserDiscountPercent.Text) Then
                            ' The stored value is written back into the box as text.
                            tbUserDiscountPercent.Text = config.UserDiscount
                        End If
                        ' A number outside 0 to 100 is also replaced by the stored value, so the
                        ' assignment below always receives a value in range.
                        If CDbl(tbUserDiscountPercent.Text) < 0 Or CDbl(tbUserDiscountPercent.Text) > 100 Then tbUserDiscountPercent.Text = config.UserDiscount
                        ' CInt rounds to the nearest even whole number on a tie, so 12.5 is stored
                        ' as 12 and 13.5 as 14; the commission branch below keeps the fraction
                        ' instead.
                        config.UserDiscount = CInt(CDbl(tbUserDiscountPercent.Text))
                    ' Uses the same refill and range checks as the discount box, but for the
                    ' commission percent.
                    Case tbUserComissionPercent.Name
                        If tbUserComissionPercent.Text.Trim = String.Empty OrElse Not IsNumeric(tbUserComissionPercent.Text) Then
                            tbUserComissionPercent.Text = config.ComissionPercent
                        End If
                        If CDbl(tbUserComissionPercent.Text) < 0 Or CDbl(tbUserComissionPercent.Text) > 100 Then tbUserComissionPercent.Text = config.ComissionPercent
                        config.ComissionPercent = CDbl(tbUserComissionPercent.Text)

                    Case cbPriceFormat.Name
                        config.PriceFormat = cbPriceFormat.SelectedIndex

                    Case cbQttyFormat.Name
                        config.QttyFormat = cbQttyFormat.SelectedIndex

                    Case cbDefaultQtty.Name
                        config.DefaultQtty = cbDefaultQtty.SelectedIndex

                    Case cmbOperationsLockMode.Name
                        ' The combo's item order must match the order of EnumLockModes, since the
                        ' index is cast straight to that enum.
                        config.OperationsLockMode = CType(cmbOperationsLockMode.SelectedIndex, Configuration.EnumLockModes)

                    Case cmbLogAdvancedData.Name
                        config.MustLogAdvancedData = CBool(cmbLogAdvancedData.SelectedIndex)
                        If cmbLogAdvancedData.Enabled Then
                            ' The user's choice is remembered only while the combo is enabled, so
                            ' a value set while it is disabled does not overwrite the remembered
                            ' one.
                            oldMustLogAdvancedData = CBool(cmbLogAdvancedData.SelectedIndex)
                        End If

                    Case cbGroupPayment.Name
                        config.GroupPayment = cbGroupPayment.SelectedIndex

                    Case cbAssistant.Name
                        config.Assistant = CBool(cbAssistant.SelectedIndex * -1)

                    Case cbWizard.Name
                        config.Wizard = CBool(cbWizard.SelectedIndex * -1)

                    Case cbToolbar.Name
                        config.ShowToolbar = CBool(cbToolbar.SelectedIndex * -1)

                    Case cbStatusbar.Name
                        config.ShowStatusBar = CBool(cbStatusbar.SelectedIndex * -1)

                    Case cbSerialization.Name
                        config.Serialization = CBool(cbSerialization.SelectedIndex * -1)

                    Case cbWarningSaveChages.Name
                        config.WarningSaveChages = CBool(cbWarningSaveChages.SelectedIndex * -1)

                    Case cbColoredInvalidQtty.Name
                        config.ColoredInvalidQtty = CBool(cbColoredInvalidQtty.SelectedIndex * -1)

                    Case cbRestriction.Name
                        config.Restriction = cbRestriction.SelectedIndex

                    Case cbCodeSort.Name
                        config.CodeSort = CBool(cbCodeSort.SelectedIndex * -1)

                    Case cbDocsLimitation.Name
                        ' Maps the indices 0 to 6 to the limit values; any other index, such as -1
                        ' when nothing is selected, leaves the stored limit as it was.
                        Select Case cbDocsLimitation.SelectedIndex
                            Case 0
                                config.DocumentsLimitation = Configuration.TDocsLimitation.NoLimit
                            Case 1
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_50
                            Case 2
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_100
                            Case 3
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_250
                            Case 4
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_500
                            Case 5
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_1000
                            Case 6
                                config.DocumentsLimitation = Configuration.TDocsLimitation.Limit_2500
                        End Select

                    Case cbPaymentMethod.Name
                        config.PaymentMethod = cbPaymentMethod.SelectedIndex

                    Case cbRevisionPayment.Name
                        config.RevisionPaymentType = cbRevisionPayment.SelectedIndex

                    Case cbTransferPriceOut.Name
                        config.TransferPriceOut = cbTransferPriceOut.SelectedIndex

                    Case cbFiscalReceiptCalculationMode.Name
                        config.FiscalReceiptCalculationMode = cbFiscalReceiptCalculationMode.SelectedIndex

                    Case cbWriteOffByPriceOut.Name
                        config.WriteOffByPriceOut = CBool(cbWriteOffByPriceOut.SelectedIndex * -1)

                    Case cbDelInvoice.Name
                        config.QuickInvoice = CBool(cbDelInvoice.SelectedIndex * -1)

                    Case cbDiscountMethod.Name
                        config.DiscountCalculation = cbDiscountMethod.SelectedIndex

                    Case cbMixedPayment.Name
                        config.MixedPayment = CBool(cbMixedPayment.SelectedIndex * -1)

                    Case cbCompleteRevision.Name
                        ' The warning is shown only when the user turns the option on (nonzero
                        ' index); turning it off is stored without asking.
                        If (cbCompleteRevision.SelectedIndex * -1) AndAlso _
                                (MIMessageBox.Show(Dictionary.GetResource("strWarning") & " " & Dictionary.GetResource("strCompleteRevisionChanged"), Dictionary.GetResource("strWarning"), _
                            MIMessageBox.MIMessageBoxButtons.YesNo, MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.No) Then
                            ' CInt(True) is -1, so a stored True puts the combo back on index 1
                            ' and a stored False on index 0.
                            cbCompleteRevision.SelectedIndex = CInt(config.CompleteRevision) * -1
                            Return
                        Else
                            config.CompleteRevision = CBool(cbCompleteRevision.SelectedIndex * -1)
                        End If

                    ' Has no branch of its own; a change here only refreshes the Apply button
                    ' below.
                    Case cbAdditionalColumns.Name

                    Case cbPriceRulesActive.Name
                        config.PriceRulesActive = CBool(cbPriceRulesActive.SelectedIndex * -1)
                        ' Preview can only be chosen while price rules are active, which is index
                        ' 1.
                        cbPriceRulesPreview.Enabled = (cbPriceRulesActive.SelectedIndex = 1)

                    Case cbPriceRulesPreview.Name
                        config.PriceRulesPreview = CBool(cbPriceRulesPreview.SelectedIndex * -1)

                    Case cbHideQuantityInGoods.Name
                        config.HideQuantityInGoods = CBool(cbHideQuantityInGoods.SelectedIndex * -1)

                    Case cbHideDeliveryPricesInGoods.Name
                        config.HideDeliveryPrices = CBool(cbHideDeliveryPricesInGoods.SelectedIndex * -1)

                    Case cmbAllowSaleWithNoPrice.Name
                        config.AllowSaleWithNoPrice = CBool(cmbAllowSaleWithNoPrice.SelectedIndex * -1)

                    Case cmbAllowChangeSalePrice.Name
                        config.AllowChangeSalePrice = CBool(cmbAllowChangeSalePrice.SelectedIndex * -1)

                    Case cmbAutoPrepaid.Name
                        config.AutoPrepaid = CBool(cmbAutoPrepaid.SelectedIndex * -1)

                    Case cbStandartPrinter.Name
                        config.StandartPrint = cbStandartPrinter.SelectedIndex
                        ' Print preview is disabled when the chosen index equals the Pcl value of
                        ' TStandartPrint.
                        cbPrintPreview.Enabled = Not (cbStandartPrinter.SelectedIndex = Configuration.TStandartPrint.Pcl)
                    Case cbPrintPreview.Name
                        config.PrintPreview = CBool(cbPrintPreview.SelectedIndex * -1)

                    Case cbFPPPrint.Name
                        ' The flag is set while the combo is being changed in code, so those
                        ' changes do not overwrite FPPrintSource.
                        If Not FPPrintSourceNonUserChange Then
                            If config.isRegulation18 Then
                                ' Under regulation 18 the combo lists only the sources from value
                                ' 3 upward, so index 0 stores 3 and index 2 stores 5.
                                config.FPPrintSource = cbFPPPrint.SelectedIndex + 3
                            Else
                                config.FPPrintSource = cbFPPPrint.SelectedIndex
                            End If
                            ' The smart printer address box is enabled only for the SmartPrinter
                            ' source, and the device settings grid only for DeviceManager.
                            tbSmartPrinterAddress.Enabled = config.FPPrintSource = Configuration.TPrintReceiptSource.SmartPrinter
                            pgSettings.Enabled = config.FPPrintSource = Configuration.TPrintReceiptSource.DeviceManager
                        End If
                    Case tbSmartPrinterAddress.Name
                        config.SmartPrinterAddress = tbSmartPrinterAddress.Text.Trim

                    Case cbPrintZeroPay.Name
                        config.PrintZeroPayment = CBool(cbPrintZeroPay.SelectedIndex * -1)
                        If cbPrintZeroPay.Enabled Then
                            ' As with the advanced-data log option, the choice is remembered only
                            ' while the combo is enabled.
                            oldPrintZeroPay = CBool(cbPrintZeroPay.SelectedIndex * -1)
                        End If
                    Case cbClientDisplayInfo.Name
                        config.ClientDisplayInfo = CBool(cbClientDisplayInfo.SelectedIndex * -1)
                    Case cbDocumentsCopies.Name
                        config.DocumentsCopies = cbDocumentsCopies.SelectedIndex
                    Case cbDocStyle.Name
                        config.DocStyle = cbDocStyle.SelectedIndex
                    Case cbWorkMethod.Name
                        ' Indices 0 and 1 form one group of work methods and indices 2 and up form
                        ' another. A warning is shown only when the choice crosses from one group
                        ' to the other; changes within a group are stored without asking.
                        If config.WorkMethod <= Configuration.TWorkMethod.LotWork And cbWorkMethod.SelectedIndex >= 2 Then
                            If MIMessageBox.Show(Dictionary.GetResource("strWarning") & " " & Dictionary.GetResource("strLotChanged"), _
                                                 Dictionary.GetResource("strWarning"), MIMessageBox.MIMessageBoxButtons.YesNo, MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.No Then
                                ' The stored WorkMethod value is used directly as the combo index,
                                ' so the combo's item order must match the enum.
                                cbWorkMethod.SelectedIndex = config.WorkMethod
                                Return
                            End If
                        End If

                        ' The reverse crossing, from the serial-number group back to index 0 or 1,
                        ' shows the same warning.
                        If config.WorkMethod >= Configuration.TWorkMethod.SerialNumberWork And cbWorkMethod.SelectedIndex <= 1 Then
                            If MIMessageBox.Show(Dictionary.GetResource("strWarning") & " " & Dictionary.GetResource("strLotChanged"), _
                                                 Dictionary.GetResource("strWarning"), MIMessageBox.MIMessageBoxButtons.YesNo, MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.No Then
                                cbWorkMethod.SelectedIndex = config.WorkMethod
                                Return
                            End If
                        End If
                        config.WorkMethod = cbWorkMethod.SelectedIndex
                        ' Runs only after the new method is stored, so ChangeLot reads the updated
                        ' config.
                        ChangeLot()

                    Case cbNegativeQtty.Name
                        config.NegativeQtty = CBool(cbNegativeQtty.SelectedIndex * -1)
                        ' Called after the new value is stored in config.
                        ChangeNegativeQtty()
                    Case cbAutoProduce.Name
                        config.AutoProduceMode = cbAutoProduce.SelectedIndex
                    Case cbVATPrice.Name
                        ' The warning is shown only when the choice really differs from the stored
                        ' value, so selecting the same value again stores it without asking.
                        If (config.VATPrice <> CBool(cbVATPrice.SelectedIndex * -1)) AndAlso _
                            (MIMessageBox.Show(Dictionary.GetResource("strWarning") & " " & Dictionary.GetResource("strVATChanged"), Dictionary.GetResource("strWarning"), _
                             MIMessageBox.MIMessageBoxButtons.YesNo, MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.No) Then
                            cbVATPrice.SelectedIndex = CInt(config.VATPrice) * -1
                            Return
                        Else
                            config.VATPrice = CBool(cbVATPrice.SelectedIndex * -1)
                        End If
                    Case cbVATRegistration.Name
                        config.VATRegistration = CBool(cbVATRegistration.SelectedIndex * -1)
                    Case cbOSSRegistration.Name
                        config.OSSRegistration = CBool(cbOSSRegistration.SelectedIndex * -1)
                    Case cbDocsbyObjects.Name
                        config.DocsByObjects = CBool(cbDocsbyObjects.SelectedIndex * -1)

                    Case cbDBType.Name
                        ' The database type is handled by ChangeDatabaseType; the connection
                        ' fields below are copied trimmed into the global settings.
                        ChangeDatabaseType()
                    Case tbDBPath.Name
                        currentGlobalSettings.DatabasePath = tbDBPath.Text.Trim
                    Case tbServerName.Name
                        currentGlobalSettings.ServerName = tbServerName.Text.Trim
                    Case tbReplicationsServerName.Name
                        currentGlobalSettings.ReplicationServerName = tbReplicationsServerName.Text.Trim
                    Case tbDBName.Name
                        currentGlobalSettings.DatabaseName = tbDBName.Text.Trim
                    Case tbUserName.Name
                        currentGlobalSettings.UserName = tbUserName.Text.Trim
                    Case tbPassword.Name
                        currentGlobalSettings.UserPassword = tbPassword.Text.Trim
                    Case tbSMTPServer.Name
                        currentGlobalSettings.SMTPServer = tbSMTPServer.Text.Trim

                    Case tbEmail.Name
                        ' The address is assigned only when it differs, so selecting the box again
                        ' without editing does not touch the email setup.
                        If config.EmailSetup.Email <> tbEmail.Text.Trim() Then config.EmailSetup.Email = tbEmail.Text.Trim()
                        btnEmailTest.Enabled = config.EmailSetup.IsEmailValid

                        If btnEmailTest.Enabled AndAlso config.EmailSetup.IsEmailValid Then
                            ' Looks up a known SMTP host whose Name matches the host part of the
                            ' validated address.
                            Dim host As SMTPHost = SMTPHosts.Hosts.Find(
                                Function(h) h.Name = config.EmailSetup.ValidatedEmail.Host)

                            ' Server, port and SSL are filled from the matched host only when a
                            ' host was found and the global email setup differs from config's, so
                            ' server details already stored for the same setup are kept.
                            If Not host Is Nothing AndAlso currentGlobalSettings.EmailSetup <> config.EmailSetup Then
                                config.EmailSetup.SMTPServerHost = host.Smtp.Host
                                config.EmailSetup.SMTPServerPort = host.Smtp.Port
                                config.EmailSetup.SSL = host.Smtp.EnableSsl
                            End If
                        End If

                        ' The error mark appears only for a non-blank address that fails
                        ' validation; an empty or blank box clears it.
                        EmailErrorProvider.SetError(tbEmail, If(Not config.EmailSetup.IsEmailValid AndAlso Not config.EmailSetup.Email Is Nothing AndAlso
                        Not IsNullOrWhiteSpace(config.EmailSetup.Email), Dictionary.GetResource("strInvalidEmail"), String.Empty))
                    Case cbScanner.Name
                        currentGlobalSettings.ScannerPort = CType(cbScanner.SelectedItem, String)
                        ' The chosen port name is stored and then opened straight away.
                        ComPortOpen(currentGlobalSettings.ScannerPort)

                    Case tbEmailPassword.Name
                        ' Unlike the address, the password is compared and stored without
                        ' trimming.
                        If config.EmailSetup.Password <> tbEmailPassword.Text Then config.EmailSetup.Password = tbEmailPassword.Text
                        btnEmailTest.Enabled = config.EmailSetup.IsEmailValid

                    Case cbLanguage.Name
                        ' SelectedValue holds the numeric TLanguage value, not the display text.
                        currentGlobalSettings.Language = CType(CInt(cbLanguage.SelectedValue), CommonModule.TLanguage)

                    Case cbCountry.Name
                        ' The check runs only under regulation 18, when the current country is
                        ' Bulgaria and the newly chosen country's text is not the localized name
                        ' of Bulgaria.
                        If config.isRegulation18 And currentGlobalSettings.Country = TCountry.Bulgaria And
                            cbCountry.Text <> Dictionary.GetResource("strBulgaria") Then
                            ' The confirmation is asked only if at least one ECRReceipts row with
                            ' ReceiptType 8 exists; otherwise the country changes without a
                            ' prompt.
                            If CLng(dbApplication.ExecuteScalar("SELECT COUNT(ID) From ECRReceipts WHERE ReceiptType = 8")) >= 1 Then
                                If MIMessageBox.Show("Вие ползвате версията, регистрирана пред НАП. Сигурни ли сте, че имате нужда от смяната на държава?", Dictionary.GetResource("strWarning"), _
                                                     MIMessageBox.MIMessageBoxButtons.YesNo, MIMessageBox.MIMessageBoxIcon.Warning) = MIMessageBox.DialogResult.No Then
                                    ' Puts the combo back to the stored country and returns before
                                    ' anything is saved.
                                    cbCountry.SelectedValue = CInt(currentGlobalSettings.Country)
                                    Return
                                End If
                            End If
                        End If

                        currentGlobalSettings.Country = CType(CInt(cbCountry.SelectedValue), TCountry)
                        ' Runs after the new country is stored, so the regulation 18 control
                        ' states are recalculated from it.
                        SetControlsStateRegulation18()
                    Case cbTheme.Name
                        ' The chosen skin is loaded at once, before Apply, so the new theme shows
                        ' right away; the name stored in the settings is taken from the trimmed
                        ' item text.
                        Telbebex.Controls.SkinManager.LoadSkin(Telbebex.Controls.SkinManager.GetSkinConfigName(cbTheme.SelectedItem.ToString))
                        currentGlobalSettings.Skin = Telbebex.Controls.SkinManager.GetSkinConfigName(cbTheme.SelectedItem.ToString.Trim)
                    Case cbCheckForUpdates.Name
                        currentGlobalSettings.CheckForUpdates = CBool(cbCheckForUpdates.SelectedIndex * -1)
                    Case cbAllowPMSSSync.Name
                        currentGlobalSettings.AllowPMSsItemsSync = CBool(cbAllowPMSSSync.SelectedIndex * -1)
                    Case chPrintLot.Name
                        currentGlobalSettings.PrintLot = CBool(chPrintLot.SelectedIndex * -1)
                End Select
                DoEvents()
                ' Apply is enabled when either config or the global settings have changes, and
                ' never while a device manager test is running. Branches that returned early after
                ' a No answer skip this refresh.
                btnApplySelected.Enabled = (config.HasChanges Or GlobalSettingsChanged()) AndAlso (Not isDeviceManagerTest)
                ' Auditors can change values on screen but never get the Apply button enabled.
                If config.IsAuditor Then
                    btnApplySelected.Enabled = False
                End If
                DoEvents()
            End If
        End Sub

    End Class
End Namespace
