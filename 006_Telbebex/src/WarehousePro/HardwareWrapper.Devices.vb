Namespace WarehousePro

Partial Public Class HardwareWrapper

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
