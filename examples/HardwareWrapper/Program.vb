Imports Telbebex.Common.CommonModule
Imports Telbebex.Setup
Imports Telbebex.WarehousePro

''' <summary>
''' Prints a receipt of one item on the fiscal printer of the Device Test Tool's settings (set up
''' here on the DeviceManager stand-in when there is none) and shows what the printer was sent.
''' </summary>
Module Program

    Sub Main()
        Dim config As New Configuration()
        Dim wrapper As New HardwareWrapper(DatabaseFactory.OpenDatabase(config), config)
        Dim record As String = Path.Combine(wrapper.GetDeviceTestToolPath(), "Fiscal_Printer_00.txt")
        If Not wrapper.IsConnectedFP() Then
            Dim printer As New DeviceManager.FPMainClass With {.Device = New DeviceManager.FPDeviceItem With {.ID = 1, .Driver = "FPStandIn"}}
            printer.SaveSettings(Path.Combine(wrapper.GetDeviceTestToolPath(), "DeviceTestTool.config"), "Fiscal_Printer_00")
            wrapper = New HardwareWrapper(DatabaseFactory.OpenDatabase(config), config)
        End If
        File.Delete(record)

        Dim receipt As New CashReceipt With {.Total = 2.5, .PaidCash = 2.5}
        receipt.ReceiptLines.Add(New ReceiptLine With {.Code = "1", .Name = "Bread", .Price = 2.5, .Quantity = 1, .VATCode = "Б", .VATValue = 0.2})
        Dim data As New ECRReceipt
        data.SourceDocs.Add(New ReceiptSource With {.OperType = TOperType.Sale, .Acct = 1})
        Console.WriteLine("PrintReceipt: " & wrapper.PrintReceipt(receipt, data, False).ToString() & ", receipt number " & data.ReceiptID)
        Console.Write(File.ReadAllText(record))
    End Sub

End Module
