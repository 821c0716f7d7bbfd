Imports Telbebex.Data

Namespace Setup
''' <summary>
''' Warehouse Pro's settings program: the Settings dialog over the settings in App.config and the
''' warehouse database they name, for the active user.
''' </summary>
Public Module SetupProgram

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim config As New Configuration()
        Dim db As Database = OpenDatabase(config)
        config.Load(db)
        ' User levels 3 to 0 are the administrator, supervisor, user and read-only permissions.
        Dim level As Integer = CInt(db.ExecuteScalar("SELECT UserLevel FROM users WHERE ID = ?", config.ActiveUserID))
        Dim permissions As String = If(level >= 3, "0001", If(level = 2, "0002", If(level = 1, "0003", "0005")))
        Using form As New SetupForm(config, db, db, permissions, level)
            Application.Run(form)
        End Using
    End Sub

End Module
End Namespace
