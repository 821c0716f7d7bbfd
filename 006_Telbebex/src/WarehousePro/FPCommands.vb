Namespace WarehousePro
''' <summary>
''' What the fiscal printer is asked to do with a CashReceipt.
''' </summary>
Public Enum FPCommands
    PrintReceipt = 0
    PrintPartialReceipt = 1
End Enum
End Namespace
