Imports System.IO
Imports Telbebex.Common.CommonModule
Imports Telbebex.Data

Namespace Setup
''' <summary>
''' Creates a new, empty warehouse database as DatabaseInfo describes it, and opens the one that
''' the settings name.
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
                Dim db As Database = OpenDatabase(details)
                config.SetVATGroupsByCountry_MSAccess(db)
                Return db
            Case Else
                Dim engine As Database.DatabaseTypes = If(details.DatabaseType = TDBAccessType.MySQL, Database.DatabaseTypes.MYSQL, Database.DatabaseTypes.MSSQL)
                Using server As New Database(details.ServerName, details.UserName, details.UserPassword, String.Empty, engine)
                    config.CreateServerDatabase(server, details.DatabaseType, details.DatabaseName, details.UserPassword)
                End Using
                Return OpenDatabase(details)
        End Select
    End Function

    ''' <summary>
    ''' The warehouse database that the settings name: the Access file of DatabasePath, or the
    ''' database DatabaseName on the server ServerName.
    ''' </summary>
    Public Function OpenDatabase(ByVal config As Configuration) As Database
        Return OpenDatabase(New DatabaseInfo With {.DatabaseType = config.DatabaseType, .ServerName = config.ServerName, .UserName = config.UserName,
                                                   .UserPassword = config.UserPassword, .DatabaseName = If(config.DatabaseType = TDBAccessType.Access, config.DatabasePath, config.DatabaseName)})
    End Function

    ''' <summary>The database that DatabaseInfo names (for Access, DatabaseName is the file).</summary>
    Public Function OpenDatabase(ByVal details As DatabaseInfo) As Database
        Select Case details.DatabaseType
            Case TDBAccessType.Access
                Return New Database(String.Empty, details.UserName, details.UserPassword, details.DatabaseName, Database.DatabaseTypes.ACCESS)
            Case TDBAccessType.MySQL
                Return New Database(details.ServerName, details.UserName, details.UserPassword, details.DatabaseName, Database.DatabaseTypes.MYSQL)
            Case Else
                Return New Database(details.ServerName, details.UserName, details.UserPassword, details.DatabaseName, Database.DatabaseTypes.MSSQL)
        End Select
    End Function

End Module
End Namespace
