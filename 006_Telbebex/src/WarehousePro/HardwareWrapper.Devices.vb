Imports System.IO
Imports Telbebex.Controls.ErrorReport

Namespace WarehousePro

Partial Public Class HardwareWrapper

    ''' <summary>
    ''' Opens the devices set up in the Device Test Tool's settings: the fiscal printer, the
    ''' displays Display_0 to Display_9 and the scale. A device with no settings stays closed.
    ''' </summary>
    Public Sub OpenDevices()
        FP_Driver = OpenDevice(DeviceDescriptorFiscal)
        AvailableDisplays.Clear()
        For deviceID As Integer = 0 To SupportedDisplays - 1
            Display_Drivers(deviceID) = OpenDevice(String.Format(DeviceDescriptorDisplay, deviceID))
            If Display_Drivers(deviceID) IsNot Nothing Then AvailableDisplays.Add(deviceID)
        Next
        Display_Driver = If(AvailableDisplays.Count > 0, Display_Drivers(CInt(AvailableDisplays(0))), Nothing)
        Scale_Driver = OpenDevice(DeviceDescriptorScale)
    End Sub

    Private Function OpenDevice(descriptor As String) As DeviceManager.FPMainClass
        Try
            Dim driver As New DeviceManager.FPMainClass
            driver.ParentAppPath = GetDeviceTestToolPath()
            driver.country = m_CountryDM
            driver.ResourceManager.DictionaryFile = Path.Combine(GetDeviceTestToolPath(), DeviceManagerDictionary)
            If driver.LoadSettings(m_ConfigFileDM, descriptor) Then Return driver
        Catch ex As Exception
            ShowError(ex, NameOf(OpenDevice), descriptor)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The printer numbers each receipt itself: before a new receipt the numbers of the last one
    ''' are cleared from the receipt data.
    ''' </summary>
    Private Sub InitFPScriptInfo(ecrData As ECRReceipt)
        ecrData.ReceiptID = 0
        ecrData.ECRID = Nothing
        ecrData.Description = Nothing
    End Sub

End Class
End Namespace
