Imports System.IO
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data

Namespace Setup
''' <summary>
''' Creates a new, empty warehouse database as DatabaseInfo describes it and opens it.
''' </summary>
Public Module DatabaseFactory

    ''' <summary>
    ''' Access copies the template database to the path in DatabaseName (an IOException when that
    ''' file is in use); the servers run the new-database script of the saved configuration. With
    ''' overwrite off an existing Access file is kept from being replaced.
    ''' </summary>
    Public Function CreateNewDatabase(ByVal details As DatabaseInfo, ByVal isRegulation18 As Boolean, ByVal overwrite As Boolean) As Database
        Dim config As New Configuration()
        Select Case details.DatabaseType
            Case TDBAccessType.Access
                File.Copy(config.GetTemplateDatabaseName(), details.DatabaseName, overwrite)
                Dim db As New Database(String.Empty, details.UserName, details.UserPassword, details.DatabaseName, Database.DatabaseTypes.ACCESS)
                config.SetVATGroupsByCountry_MSAccess(db)
                Return db
            Case Else
                Dim engine As Database.DatabaseTypes = If(details.DatabaseType = TDBAccessType.MySQL, Database.DatabaseTypes.MYSQL, Database.DatabaseTypes.MSSQL)
                Using server As New Database(details.ServerName, details.UserName, details.UserPassword, String.Empty, engine)
                    config.CreateServerDatabase(server, details.DatabaseType, details.DatabaseName, details.UserPassword)
                End Using
                Return New Database(details.ServerName, details.UserName, details.UserPassword, details.DatabaseName, engine)
        End Select
    End Function

End Module
End Namespace
