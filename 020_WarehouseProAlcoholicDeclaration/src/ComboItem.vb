''' <summary>
''' An item of a combo box: the text shown (DisplayMember "Text") and the value it stands for
''' (ValueMember "Value").
''' </summary>
Public Class ComboItem

    Public Property Text As String
    Public Property Value As Object

    Public Overrides Function ToString() As String
        Return Text
    End Function

End Class
