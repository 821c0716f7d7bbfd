Namespace My.Resources

    ''' <summary>
    ''' The project's images, kept as PNG files embedded beside this file.
    ''' </summary>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As System.Drawing.Bitmap
            Using stream As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("Telbebex." & name & ".png")
                Return New System.Drawing.Bitmap(stream)
            End Using
        End Function

        Friend ReadOnly Property accept() As System.Drawing.Bitmap
            Get
                Return GetImage("accept")
            End Get
        End Property

    End Module

End Namespace
