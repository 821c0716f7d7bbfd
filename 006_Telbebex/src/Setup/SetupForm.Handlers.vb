Imports System.Net
Imports System.Net.Mail
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Controls
Imports Telbebex.Data
Imports Telbebex.Resources

Namespace Setup
Partial Public Class SetupForm

    ''' <summary>
    ''' Edits are per user from here on: the active user is selected, the first settings page is
    ''' shown, and changes reach config once formLoaded is set.
    ''' </summary>
    Private Sub SetupForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        config.SetupMode = True
        config.SelectedUserID = config.ActiveUserID
        tbEmail.Text = config.EmailSetup.Email
        tbEmailPassword.Text = config.EmailSetup.Password
        For Each item As ListViewItem In lvUsersAndGroups.Items
            If CInt(item.Tag) = config.ActiveUserID Then item.Selected = True
        Next
        If tvComponents.Nodes.Count > 0 Then tvComponents.SelectedNode = tvComponents.Nodes(0)
        formLoaded = True
        btnApplySelected.Enabled = False
    End Sub

    ''' <summary>
    ''' Shows the chosen node's group box; the device manager page (node 5) is the program's, so
    ''' the settings are read again for it.
    ''' </summary>
    Private Sub tvComponents_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvComponents.AfterSelect
        For Each node As TreeNode In tvComponents.Nodes
            CType(node.Tag, MIGroupBox).Visible = node Is e.Node
        Next
        If e.Node.Index = 5 Then ShowUserSettings()
    End Sub

    ''' <summary>
    ''' Shows the settings of the user (or of the program or database level) chosen in the list.
    ''' </summary>
    Private Sub lvUsersAndGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvUsersAndGroups.SelectedIndexChanged
        If FillingUsers OrElse lvUsersAndGroups.SelectedItems.Count = 0 Then Return
        config.SelectedUserID = CInt(lvUsersAndGroups.SelectedItems(0).Tag)
        ShowUserSettings()
    End Sub

    Private Sub ShowUserSettings()
        changingUser = True
        LoadUserConfigSettings()
        changingUser = False
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        SaveSettings()
        Close()
    End Sub

    Private Sub btnApplySelected_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApplySelected.Click
        SaveSettings()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        config.DiscardChanges()
        m_result = SaveDialogResult.Cancel
        Close()
    End Sub

    Private Sub SetupForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        config.SetupMode = False
    End Sub

    ''' <summary>
    ''' Writes the program settings that the dialog holds to App.config, and the database and user
    ''' settings to the configuration table.
    ''' </summary>
    Private Sub SaveSettings()
        With currentGlobalSettings
            config.DatabaseType = .DatabaseType
            config.DatabasePath = .DatabasePath
            config.ServerName = .ServerName
            config.ReplicationServerName = .ReplicationServerName
            config.DatabaseName = .DatabaseName
            config.UserName = .UserName
            config.UserPassword = .UserPassword
            config.SMTPServer = .SMTPServer
            config.ScannerPort = .ScannerPort
            config.Skin = .Skin
            config.Language = .Language
            config.Country = .Country
            config.CheckForUpdates = .CheckForUpdates
            config.AllowPMSSItemsSynchronization = .AllowPMSsItemsSync
            config.PrintLot = .PrintLot
        End With
        config.EmailSetup = config.EmailSetup
        config.SaveChanges(dbApplication)
        GetGlobalSettings(currentGlobalSettings)
        m_result = SaveDialogResult.Save
        btnApplySelected.Enabled = False
    End Sub

    ''' <summary>The database that the dialog's connection fields name.</summary>
    Private Function GetDatabaseInfo() As DatabaseInfo
        Dim settings As TGlobalSettings = currentGlobalSettings
        Return New DatabaseInfo With {.DatabaseType = settings.DatabaseType, .ServerName = settings.ServerName, .UserName = settings.UserName,
                                      .UserPassword = settings.UserPassword,
                                      .DatabaseName = If(settings.DatabaseType = TDBAccessType.Access, settings.DatabasePath, settings.DatabaseName)}
    End Function

    Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTestConnection.Click
        Try
            Using db As Database = OpenDatabase(GetDatabaseInfo())
                db.ExecuteScalar("SELECT COUNT(*) FROM users")
            End Using
            MIMessageBox.Show(Dictionary.GetResource("strConnectionSucceeded"), Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
        Catch ex As Exception
            MIMessageBox.Show(Dictionary.GetResource("strConnectionFailed") & vbCrLf & ex.Message, Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnNewBase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewBase.Click
        Dim db As Database = config.CreateNewDatabase(GetDatabaseInfo(), config.isRegulation18)
        If db IsNot Nothing Then
            db.Dispose()
            MIMessageBox.Show(Dictionary.GetResource("strNewBaseCreated"), Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Sends a test text to the fiscal printer and the customer display of the DeviceManager
    ''' library and says whether the printer answered.
    ''' </summary>
    Private Sub btnTestDeviceManager_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTestDeviceManager.Click
        If Not isDeviceManagerDriverLoaded Then
            MIMessageBox.Show(Dictionary.GetResource("strDeviceManagerNotLoaded"), Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
            Return
        End If
        isDeviceManagerTest = True
        Try
            Dim testText As String = Dictionary.GetResource("strDeviceManager")
            printManager.Driver.ReceiptAddText(testText)
            displayManager.Driver.DisplaySetText(testText)
            MIMessageBox.Show(Dictionary.GetResource(If(printManager.Driver.IsConnected, "strDeviceManagerConnected", "strDeviceManagerNotConnected")), Text,
                              MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
        Catch ex As Exception
            ErrorReport.ShowError(ex, "btnTestDeviceManager_Click", Dictionary.GetResource("strDeviceManager"))
        Finally
            isDeviceManagerTest = False
        End Try
    End Sub

    ''' <summary>Makes the DeviceManager library the receipts' print source.</summary>
    Private Sub btnDefaultDeviceManager_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDefaultDeviceManager.Click
        cbFPPPrint.SelectedIndex = Configuration.TPrintReceiptSource.DeviceManager
    End Sub

    ''' <summary>
    ''' Sends a test message to the e-mail address, through its provider's SMTP server or, for an
    ''' unknown provider, the SMTP server setting ("host" or "host:port").
    ''' </summary>
    Private Sub btnEmailTest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEmailTest.Click
        Dim mail As EmailSettings = config.EmailSetup
        Dim host As String = mail.SMTPServerHost
        Dim port As Integer = mail.SMTPServerPort
        If String.IsNullOrEmpty(host) Then
            Dim server As String() = currentGlobalSettings.SMTPServer.Split(":"c)
            host = server(0)
            If server.Length > 1 Then port = CInt(server(1))
        End If
        Try
            Using client As New SmtpClient(host, port) With {.EnableSsl = mail.SSL}
                If mail.Password <> String.Empty Then client.Credentials = New NetworkCredential(mail.Email, mail.Password)
                client.Send(mail.Email, mail.Email, Dictionary.GetResource("strEmailTestSubject"), Dictionary.GetResource("strEmailTestBody"))
            End Using
            MIMessageBox.Show(Dictionary.GetResource("strEmailTestSent"), Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Information)
        Catch ex As Exception
            MIMessageBox.Show(Dictionary.GetResource("strEmailTestFailed") & vbCrLf & ex.Message, Text, MIMessageBox.MIMessageBoxButtons.OK, MIMessageBox.MIMessageBoxIcon.Warning)
        End Try
    End Sub

End Class
End Namespace
