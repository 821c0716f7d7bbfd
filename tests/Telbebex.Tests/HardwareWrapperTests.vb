Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup
Imports Telbebex.WarehousePro

''' <summary>
''' The device layer over the DeviceManager stand-in: devices set up in the Device Test Tool's
''' settings, receipts, the print server, displays and the scale, on a warehouse database with a
''' sale of two goods in two VAT groups and one of three goods in three groups.
''' </summary>
Public Class HardwareWrapperTests

    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")
    ''' <summary>
    ''' One database serves the whole class and is named with a random suffix.
    ''' </summary>
    Private Shared ReadOnly Warehouse As String = "hwwh_" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private Shared ReadOnly Config As Configuration

    ''' <summary>
    ''' This runs once before the first test; the rows below are the only sales data the wrapper
    ''' reads.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Config = New Configuration(Path.Combine(Path.GetTempPath(), "whpro-hw-" & Guid.NewGuid().ToString("N") & ".config")) With {
            .DatabaseType = TDBAccessType.MSSQL, .ServerName = TestServer, .UserName = "root", .UserPassword = "telbebex", .DatabaseName = Warehouse}
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.MSSQL)
            Config.CreateServerDatabase(server, TDBAccessType.MSSQL, Warehouse, "telbebex")
        End Using
        Using db As Database = OpenDatabase()
            ' The new database's own VAT groups are removed so the codes and rates below are the
            ' only ones.
            db.ExecuteNonQuery("DELETE FROM vatgroups")
            db.ExecuteNonQuery("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('Б', 'VAT 20', 20), ('Г', 'VAT 9', 9)")
            ' IDs rise in order of insertion, so MIN is the 20% group and MAX the 9% group; Bread
            ' goes to the first group and Room to the second.
            db.ExecuteNonQuery("INSERT INTO goods (Name, TaxGroup) VALUES ('Bread', (SELECT MIN(ID) FROM vatgroups)), ('Room', (SELECT MAX(ID) FROM vatgroups))")
            ' A sale of 60.00 in the first group and 40.00 in the second, VAT included.
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, Qtty, PriceOut, VatOut) SELECT 2, 7, ID, 1, " &
                               "CASE Name WHEN 'Bread' THEN 50 ELSE 36.7 END, CASE Name WHEN 'Bread' THEN 10 ELSE 3.3 END FROM goods WHERE Name IN ('Bread', 'Room')")
            ' Document 8 sells 10.00 in each of three groups.
            db.ExecuteNonQuery("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('А', 'VAT 0', 0)")
            ' MAX is now the 0% group, so Water lands there and document 8 spans three groups.
            db.ExecuteNonQuery("INSERT INTO goods (Name, TaxGroup) VALUES ('Water', (SELECT MAX(ID) FROM vatgroups))")
            db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, Qtty, PriceOut, VatOut) SELECT 2, 8, ID, 1, 10, 0 FROM goods WHERE Name IN ('Bread', 'Room', 'Water')")
        End Using
    End Sub

    ''' <summary>
    ''' The database is opened directly instead of through the configuration, so each test gets its
    ''' own connection.
    ''' </summary>
    Private Shared Function OpenDatabase() As Database
        Return New Database(TestServer, "root", "telbebex", Warehouse, Database.DatabaseTypes.MSSQL)
    End Function

    ''' <summary>Sets the devices up as the Device Test Tool does, and clears their records.</summary>
    Private Shared Function SetUpDevices(ParamArray devices As (Section As String, Driver As String)()) As String
        ' The folder comes from the wrapper itself, so the files below are the ones it will read.
        Dim folder As String = New HardwareWrapper(Config).GetDeviceTestToolPath()
        ' The settings file is rebuilt from nothing, so only the devices listed in this call are
        ' configured; with none listed, no device is set up.
        File.Delete(Path.Combine(folder, "DeviceTestTool.config"))
        For Each device In devices
            File.Delete(Path.Combine(folder, device.Section & ".txt"))
            ' The serial is built from the section name, which is what GetFPSerial returns later.
            Dim driver As New DeviceManager.FPMainClass With {.Device = New DeviceManager.FPDeviceItem With {.ID = 1, .Driver = device.Driver}, .Serial = "DT-" & device.Section, .IP = "127.0.0.1"}
            driver.SaveSettings(Path.Combine(folder, "DeviceTestTool.config"), device.Section)
        Next
        Return folder
    End Function

    Private Shared Function Record(folder As String, section As String) As String()
        Return File.ReadAllLines(Path.Combine(folder, section & ".txt"))
    End Function

    ''' <summary>
    ''' Lines of 60 and 40 match sale acct 7 in the database. The VAT values are fractions and reach
    ''' the printer as 20 and 9.
    ''' </summary>
    Private Shared Function NewSale(paidCash As Double) As (Receipt As CashReceipt, Data As ECRReceipt)
        Dim receipt As New CashReceipt With {.Total = 100, .PaidCash = paidCash}
        receipt.ReceiptLines.Add(New ReceiptLine With {.Code = "1", .Name = "Bread", .Price = 60, .Quantity = 1, .VATCode = "Б", .VATValue = 0.2})
        receipt.ReceiptLines.Add(New ReceiptLine With {.Code = "2", .Name = "Room", .Price = 40, .Quantity = 1, .VATCode = "Г", .VATValue = 0.09})
        Dim data As New ECRReceipt
        data.SourceDocs.Add(New ReceiptSource With {.OperType = TOperType.Sale, .Acct = 7})
        Return (receipt, data)
    End Function

    <Fact>
    Public Sub OnlyTheDevicesSetUpInTheDeviceTestToolOpen()
        SetUpDevices(("Fiscal_Printer_00", "FPStandIn"))
        Dim wrapper As New HardwareWrapper(OpenDatabase(), Config)
        Assert.True(wrapper.IsConnectedFP())
        Assert.Equal("DT-Fiscal_Printer_00", wrapper.GetFPSerial())
        ' No scale is set up, so the quantity is 0.
        Assert.Equal(0.0, wrapper.GetQuantity(1, "Bread", ""))

        ' With no devices set up, there is no printer and the receipt fails.
        SetUpDevices()
        Dim sale = NewSale(100)
        Assert.Equal(PrintResult.Failed, New HardwareWrapper(OpenDatabase(), Config).PrintReceipt(sale.Receipt, sale.Data, False))
    End Sub

    <Fact>
    Public Sub PrintReceiptSendsTheLinesAndPaymentsAndFillsTheReceiptData()
        Dim folder As String = SetUpDevices(("Fiscal_Printer_00", "FPStandIn"))
        Dim sale = NewSale(100)
        Assert.Equal(PrintResult.OK, New HardwareWrapper(OpenDatabase(), Config).PrintReceipt(sale.Receipt, sale.Data, False))
        ' The printer records one call per step, in order: open, two items, one payment of 100,
        ' then print.
        Assert.Equal({"ReceiptNew", "ReceiptAddItem|1|Bread|60|1|Б|20||0|1|0", "ReceiptAddItem|2|Room|40|1|Г|9||0|1|0",
                      "ReceiptAddPayment|100|0|False|", "ReceiptPrint|False|False|False|0"}, Record(folder, "Fiscal_Printer_00"))
        Assert.Equal(1, sale.Data.ReceiptID)
        Assert.Equal(Today, sale.Data.ReceiptDate.Date)
    End Sub

    <Fact>
    Public Sub APartialPaymentIsSplitAcrossTheSalesVATGroups()
        Dim folder As String = SetUpDevices(("Fiscal_Printer_00", "FPStandIn"))
        Dim sale = NewSale(50)
        ' Only half of the 100 is paid.
        sale.Receipt.Total = 50
        sale.Receipt.ReceiptLines.Add(New ReceiptLine With {.Name = "Thank you", .IsText = True})
        Assert.Equal(PrintResult.OK, New HardwareWrapper(OpenDatabase(), Config).PrintPartialReceipt(sale.Receipt, sale.Data, False))
        Dim lines As String() = Record(folder, "Fiscal_Printer_00")
        ' The 50 is split in the proportion of the sale's groups: 50 × 60/100 = 30 in the 20%
        ' group and 50 × 40/100 = 20 in the 9% group, sent as items of sign -1.
        Assert.Equal({"ReceiptAddItem||ЧАСТИЧНО ПЛАЩАНЕ|30|1|Б|20||-1|1|4", "ReceiptAddItem||ЧАСТИЧНО ПЛАЩАНЕ|20|1|Г|9||-1|1|4"},
                     lines.Where(Function(l) l.StartsWith("ReceiptAddItem")))
        ' The sold line itself goes out only as text, quantity times price.
        Assert.Contains("ReceiptAddText|1.000 x 60.00", lines)
        Assert.Contains("ReceiptAddText|Thank you", lines)

        ' 20.00 over three equal groups: the rounded parts still add up to the amount paid.
        folder = SetUpDevices(("Fiscal_Printer_00", "FPStandIn"))
        Dim split As New ECRReceipt
        split.SourceDocs.Add(New ReceiptSource With {.OperType = TOperType.Sale, .Acct = 8})
        Assert.Equal(PrintResult.OK, New HardwareWrapper(OpenDatabase(), Config).PrintPartialReceipt(New CashReceipt With {.Total = 20, .PaidCash = 20}, split, False))
        ' 20 / 3 = 6.666… per group, and three parts of 6.67 would make 20.01, so the sum is
        ' checked against 20 to two decimals.
        Assert.Equal(20, Record(folder, "Fiscal_Printer_00").Where(Function(l) l.StartsWith("ReceiptAddItem")).Sum(Function(l) Double.Parse(l.Split("|"c)(3), Globalization.CultureInfo.InvariantCulture)), 2)
    End Sub

    <Fact>
    Public Sub ThePrintServerDriverLeavesTheReceiptInTheInternalLog()
        Dim folder As String = SetUpDevices(("Fiscal_Printer_00", "FPPrintServer"))
        Dim sale = NewSale(100)
        Assert.Equal(PrintResult.OK, New HardwareWrapper(OpenDatabase(), Config).PrintReceipt(sale.Receipt, sale.Data, False))
        ' The print-server driver writes no record file.
        Assert.False(File.Exists(Path.Combine(folder, "Fiscal_Printer_00.txt")))
        Using db As Database = OpenDatabase()
            ' Chr(1) separates the fields of the logged message, among them acct 7 and the total
            ' of 100.
            Dim sep As String = Chr(1)
            Assert.Equal(1, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM InternalLog WHERE Message = ?",
                                                  "PrintServer-127.0.0.1:FR" & sep & "False" & sep & "7" & sep & "2" & sep & "1" & sep & "100" & sep & sep & sep & "False" & sep)))
        End Using
    End Sub

    <Fact>
    Public Sub DisplaysShowItemsAndTotalsAndTheScaleWeighs()
        Dim folder As String = SetUpDevices(("Display_0", "FPStandIn"), ("Display_1", "FPStandIn"), ("Scale_00", "FPStandIn"))
        Dim wrapper As New HardwareWrapper(OpenDatabase(), Config)
        ' The second identical call is not sent again, so each display's record has the item once.
        wrapper.DisplaySendItem("Bread", 2.25D, 3D, 0D)
        wrapper.DisplaySendItem("Bread", 2.25D, 3D, 0D)
        wrapper.DisplaySendTotal(6.75)
        wrapper.ClearDisplays()
        ' The same item again is not resent, so the display does not flicker.
        Dim nl As String = Environment.NewLine
        For Each display As String In {"Display_0", "Display_1"}
            ' The item name is padded to 20 characters on the first row, and the second row shows
            ' quantity and price; the total and the clear follow.
            Assert.Equal("DisplaySetText|Bread" & Space(15) & vbCrLf & "     3    x 2.25" & nl & "DisplaySetText|" & Resources.Dictionary.GetResource("strTotalSum") & ": 6.75" & nl & "DisplayClearText" & nl,
                         File.ReadAllText(Path.Combine(folder, display & ".txt")))
        Next
        File.WriteAllText(Path.Combine(folder, "Scale_00.weight"), "1.25")
        Assert.Equal(1.25, wrapper.GetQuantity(2.5, "Bread", "1"))
        ' The file is removed so that later tests do not read a weight.
        File.Delete(Path.Combine(folder, "Scale_00.weight"))
    End Sub

End Class
