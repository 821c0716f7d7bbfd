Imports System.IO
Imports System.IO.Ports
Imports Telbebex.Common
Imports Telbebex.Common.CommonModule
Imports Telbebex.Controls
Imports Telbebex.Data
Imports Telbebex.Resources

Namespace Setup
Partial Public Class SetupForm

    ''' <summary>
    ''' How the dialog was closed.
    ''' </summary>
    Public Enum SaveDialogResult
        Cancel = 0
        Save = 1
    End Enum

    ''' <summary>
    ''' The program-level settings as the dialog holds them until they are saved.
    ''' </summary>
    Private Structure TGlobalSettings
        Dim DatabaseType As TDBAccessType
        Dim DatabasePath As String
        Dim ServerName As String
        Dim ReplicationServerName As String
        Dim DatabaseName As String
        Dim UserName As String
        Dim UserPassword As String
        Dim SMTPServer As String
        Dim EmailSetup As EmailSettings
        Dim ScannerPort As String
        Dim Skin As String
        Dim Language As TLanguage
        Dim Country As TCountry
        Dim CheckForUpdates As Boolean
        Dim AllowPMSsItemsSync As Boolean
        Dim PrintLot As Boolean
    End Structure

    ''' <summary>
    ''' A theme offered in the theme list: its shown name and its skin file name.
    ''' </summary>
    Private Structure Themes
        Dim ThemeName As String
        Dim FileName As String
    End Structure

    ''' <summary>
    ''' One tree node per settings group, in this order; node 5 is the device manager.
    ''' </summary>
    Private Sub FillOptionsTreeView()
        tvComponents.Nodes.Clear()
        For Each group As MIGroupBox In {gbKernelSettings, gbOperationSettings, gbVisualSettings, gbPrint,
                                         gbSpecialSettings, gbDeviceManager, gbDatabase, gbOthers}
            tvComponents.Nodes.Add(New TreeNode(group.Text) With {.Tag = group})
        Next
    End Sub

    ''' <summary>
    ''' Lists the program and database levels (IDs -2 and -1) and the users from dsUsers, each item
    ''' tagged with its ID.
    ''' </summary>
    Private Sub FillUserItems()
        FillingUsers = True
        lvUsersAndGroups.Items.Clear()
        lvUsersAndGroups.Items.Add(New ListViewItem(Dictionary.GetResource("strProgramLevel")) With {.Tag = -2})
        lvUsersAndGroups.Items.Add(New ListViewItem(Dictionary.GetResource("strDatabaseLevel")) With {.Tag = -1})
        If dsUsers.Tables.Count > 0 Then
            For Each row As DataRow In dsUsers.Tables(0).Rows
                lvUsersAndGroups.Items.Add(New ListViewItem(CStr(row("Name"))) With {.Tag = CInt(row("ID"))})
            Next
        End If
        FillingUsers = False
    End Sub

    ''' <summary>
    ''' The users list's menu: copy the selected user's settings to the user clicked.
    ''' </summary>
    Private Sub CreateContextMenu()
        cmClone.MenuItems.Clear()
        If dsUsers.Tables.Count = 0 Then Return
        For Each row As DataRow In dsUsers.Tables(0).Rows
            Dim destUserID As Integer = CInt(row("ID"))
            cmClone.MenuItems.Add(CStr(row("Name")), Sub(s, e)
                                                          If lvUsersAndGroups.SelectedItems.Count = 0 Then Return
                                                          config.Clone(CInt(lvUsersAndGroups.SelectedItems(0).Tag), destUserID)
                                                          btnApplySelected.Enabled = True
                                                      End Sub)
        Next
    End Sub

    ''' <summary>
    ''' One checked item per additional column of the product lists.
    ''' </summary>
    Private Sub CreateColumnsContextMenu()
        mnuColumns.Items.Clear()
        For Each column As Configuration.TAdditionalColumns In [Enum].GetValues(GetType(Configuration.TAdditionalColumns))
            If column = Configuration.TAdditionalColumns.None Then Continue For
            Dim item As New ToolStripMenuItem(column.ToString()) With {.Tag = column, .CheckOnClick = True}
            AddHandler item.CheckedChanged, Sub(s, e)
                                                If componentsChanging Then Return
                                                Dim flag As Configuration.TAdditionalColumns = CType(CType(s, ToolStripMenuItem).Tag, Configuration.TAdditionalColumns)
                                                config.AdditionalColumns = If(CType(s, ToolStripMenuItem).Checked, config.AdditionalColumns Or flag, config.AdditionalColumns And Not flag)
                                                btnApplySelected.Enabled = True
                                            End Sub
            mnuColumns.Items.Add(item)
        Next
        UpdateAdditionalColumnsContextMenu()
    End Sub

    Private Sub UpdateAdditionalColumnsContextMenu()
        componentsChanging = True
        For Each item As ToolStripMenuItem In mnuColumns.Items
            item.Checked = (config.AdditionalColumns And CType(item.Tag, Configuration.TAdditionalColumns)) <> 0
        Next
        componentsChanging = False
    End Sub

    ''' <summary>
    ''' Registers the DeviceManager library beside the program, where Windows has it to register.
    ''' </summary>
    Private Sub RegisterDeviceManagerDLL()
        Dim library As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeviceManager.dll")
        If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso File.Exists(library) Then
            Try
                Process.Start("regsvr32", "/s """ & library & """").WaitForExit()
            Catch ex As Exception
                ErrorReport.ShowError(ex, "SetupForm.RegisterDeviceManagerDLL", "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' True when the device settings folder can be written.
    ''' </summary>
    Private Function HasDeviceManagerConfigWritePermission() As Boolean
        Try
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Telbebex", "Device Test Tool")
            Directory.CreateDirectory(folder)
            Dim probe As String = Path.Combine(folder, Path.GetRandomFileName())
            File.WriteAllText(probe, String.Empty)
            File.Delete(probe)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Printing lots makes sense only when the work method keeps lots.
    ''' </summary>
    Private Sub ChangeLot()
        chPrintLot.Enabled = config.WorkMethod >= Configuration.TWorkMethod.LotsFIFO
    End Sub

    ''' <summary>
    ''' Automatic production covers missing quantities, so it is offered only while negative
    ''' quantities are not allowed.
    ''' </summary>
    Private Sub ChangeNegativeQtty()
        cbAutoProduce.Enabled = Not config.NegativeQtty
    End Sub

    ''' <summary>
    ''' Under Regulation 18 zero payments and advanced logging are fixed by the regulation.
    ''' </summary>
    Private Sub SetControlsStateRegulation18()
        Dim regulation18 As Boolean = config.isRegulation18 AndAlso currentGlobalSettings.Country = TCountry.Bulgaria
        cbPrintZeroPay.Enabled = Not regulation18
        cmbLogAdvancedData.Enabled = Not regulation18
    End Sub

    ''' <summary>
    ''' Access needs a file; the servers need a server, a login and a database name.
    ''' </summary>
    Private Sub ChangeDatabaseType()
        currentGlobalSettings.DatabaseType = CType(cbDBType.SelectedIndex, TDBAccessType)
        Dim isAccess As Boolean = currentGlobalSettings.DatabaseType = TDBAccessType.Access
        tbDBPath.Enabled = isAccess
        tbServerName.Enabled = Not isAccess
        tbUserName.Enabled = Not isAccess
        tbPassword.Enabled = Not isAccess
        tbDBName.Enabled = Not isAccess
        SetDefaultServerCredentials()
    End Sub

    ''' <summary>
    ''' An empty login name gets the server type's default login.
    ''' </summary>
    Private Sub SetDefaultServerCredentials()
        If tbUserName.Enabled AndAlso tbUserName.Text.Trim = String.Empty Then
            tbUserName.Text = DefaultDBUserName
        End If
    End Sub

    ''' <summary>
    ''' Opens the scanner's port once to see that it is there; a port that can't be opened is
    ''' marked on the list.
    ''' </summary>
    Private Function ComPortOpen(ByVal portName As String) As Boolean
        If String.IsNullOrEmpty(portName) Then Return False
        Try
            Using port As New SerialPort(portName)
                port.Open()
            End Using
            EmailErrorProvider.SetError(cbScanner, String.Empty)
            Return True
        Catch ex As Exception
            EmailErrorProvider.SetError(cbScanner, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when a program-level setting differs from what config holds.
    ''' </summary>
    Private Function GlobalSettingsChanged() As Boolean
        Dim saved As TGlobalSettings
        GetGlobalSettings(saved)
        With currentGlobalSettings
            Return .DatabaseType <> saved.DatabaseType OrElse .DatabasePath <> saved.DatabasePath OrElse
                   .ServerName <> saved.ServerName OrElse .ReplicationServerName <> saved.ReplicationServerName OrElse
                   .DatabaseName <> saved.DatabaseName OrElse .UserName <> saved.UserName OrElse
                   .UserPassword <> saved.UserPassword OrElse .SMTPServer <> saved.SMTPServer OrElse
                   .EmailSetup <> saved.EmailSetup OrElse .ScannerPort <> saved.ScannerPort OrElse .Skin <> saved.Skin OrElse
                   .Language <> saved.Language OrElse .Country <> saved.Country OrElse
                   .CheckForUpdates <> saved.CheckForUpdates OrElse .AllowPMSsItemsSync <> saved.AllowPMSsItemsSync OrElse
                   .PrintLot <> saved.PrintLot
        End With
    End Function

End Class
End Namespace
