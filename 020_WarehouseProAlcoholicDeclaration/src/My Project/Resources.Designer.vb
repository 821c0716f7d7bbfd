Namespace My.Resources

    ''' <summary>
    ''' The project's images, kept as PNG files embedded beside this file.
    ''' </summary>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As System.Drawing.Bitmap
            Using stream As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("WarehouseProAlcoholicDeclarations." & name & ".png")
                Return New System.Drawing.Bitmap(stream)
            End Using
        End Function

        Friend ReadOnly Property pencil() As System.Drawing.Bitmap
            Get
                Return GetImage("pencil")
            End Get
        End Property

        Friend ReadOnly Property Down() As System.Drawing.Bitmap
            Get
                Return GetImage("Down")
            End Get
        End Property

    End Module

End Namespace
