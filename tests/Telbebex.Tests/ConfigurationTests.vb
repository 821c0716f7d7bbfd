Imports Telbebex.Common.CommonModule
Imports Telbebex.Data
Imports Telbebex.Setup

Public Class ConfigurationTests

    Private Shared ReadOnly TestServer As String = If(Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER"), "127.0.0.1,3307")

    ''' <summary>
    ''' Each test gets a path of its own in the temp folder, so no test reads another's settings.
    ''' </summary>
    Private Shared Function NewConfigFile() As String
        Return Path.Combine(Path.GetTempPath(), "whpro-" & Guid.NewGuid().ToString("N") & ".config")
    End Function

    <Fact>
    Public Sub ProgramSettingsSurviveAReopenAndAreStoredEncrypted()
        Dim file As String = NewConfigFile()
        Dim config As New Configuration(file)
        config.ServerName = "db.example"
        config.UserPassword = "s3cret"
        config.Country = TCountry.Kenya

        ' No save call is made, so setting a property writes the file at once; a second instance
        ' on the same file reads the values back.
        Dim reopened As New Configuration(file)
        Assert.Equal("db.example", reopened.ServerName)
        Assert.Equal("s3cret", reopened.UserPassword)
        Assert.Equal(TCountry.Kenya, reopened.Country)
        ' The password is written encrypted, so its plain text appears nowhere in the file.
        Assert.DoesNotContain("s3cret", System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub AnUnreadableValueFallsBackToItsDefault()
        Dim file As String = NewConfigFile()
        Dim config As New Configuration(file)
        config.ServerName = "db.example"
        ' Replace finds the stored text only because encrypting the same value gives the same
        ' text. The result is a value that cannot be decrypted.
        System.IO.File.WriteAllText(file, System.IO.File.ReadAllText(file).Replace(Telbebex.Common.Crypto.EncryptText("db.example"), "not-encrypted"))

        ' The unreadable server name gives way to the default instead of failing the load.
        Assert.Equal("localhost", New Configuration(file).ServerName)
    End Sub

    <Theory>
    <InlineData(TDBAccessType.MySQL)>
    <InlineData(TDBAccessType.MSSQL)>
    Public Sub CreateServerDatabaseMakesAWarehouseDatabase(dbType As TDBAccessType)
        Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn")
        Dim engine As Database.DatabaseTypes = If(dbType = TDBAccessType.MySQL, Database.DatabaseTypes.dbMySQL, Database.DatabaseTypes.dbMSSQL)
        Dim name As String = "whtest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim config As New Configuration(NewConfigFile())
        ' Country is set before the database is made, because the new database's VAT groups are
        ' chosen by it.
        config.Country = TCountry.Kenya
        Using server As New Database(TestServer, "root", "telbebex", String.Empty, engine)
            config.CreateServerDatabase(server, dbType, name, "telbebex")
        End Using
        Try
            Using db As New Database(TestServer, "root", "telbebex", name, engine)
                ' Kenya's case rewrites VAT group 1 and adds five more.
                Assert.Equal(16.0, CDbl(db.ExecuteScalar("SELECT VATValue FROM vatgroups WHERE ID = ?", 1)))
                Assert.Equal(6L, CLng(db.ExecuteScalar("SELECT COUNT(*) FROM vatgroups")))
                Assert.Equal(1L, CLng(db.ExecuteScalar("SELECT COUNT(*) FROM users WHERE ID = ?", 1)))
                ' Payment method 0 is the cash payment type the new database starts with.
                Assert.Equal("Cash", CStr(db.ExecuteScalar("SELECT Name FROM paymenttypes WHERE PaymentMethod = ?", 0)))
            End Using
        Finally
            ' The database is dropped in Finally so a failed assertion does not leave it on the
            ' server.
            Using server As New Database(TestServer, "root", "telbebex", String.Empty, Database.DatabaseTypes.dbMySQL)
                server.ExecuteNonQuery("Direct DROP DATABASE " & name)
            End Using
        End Try
    End Sub

End Class
