' A plugin for the device-server host that prepares a Warehouse Pro database for alcohol
' declarations and opens MainForm to produce them. StartWorking checks that the database type is
' one of the two it supports and creates the ObjectsAlko and HistoryAlko tables if they are
' missing. It then deletes this module's earlier log rows and configures and shows a new MainForm
' from the server's settings. Closing that form calls StopWorking, which disposes the form and
' clears Started, so the next StartWorking runs the whole setup again.
Imports TelbebexUtilityCenter
Imports TelbebexUtilityCenter.Managers
Imports Database = Database.Database
Imports System.Data.SqlClient
Imports System.Text
Imports System.Reflection
Imports Telbebex.Data

Namespace WarehouseProAlcoholicDeclarations
    Public Class WarehouseProAlcoholicDeclarations
        Inherits DeviceServer

        ''' <summary>
        ''' ToString returns this name, so the GlobalTranslateManager entries in the constructor are
        ''' keyed by it. It is also the title of the database-type error box.
        ''' </summary>
        Public Const SERVER_TYPE_NAME = "Aлкогольные декларации"

        ''' <summary>
        ''' StartWorking replaces this with a fresh instance each time it runs, and StopWorking
        ''' disposes it and sets it to Nothing.
        ''' </summary>
        Private frmMain As New MainForm

        Private Shared defString As System.Text.Encoding
        ''' <summary>
        ''' Holds the result of the ObjectsAlko count query; ds1 does the same for HistoryAlko.
        ''' </summary>
        Public ds As New DataSet
        Public ds1 As New DataSet
        Public Rebuildtype As String = ""
        Public rrows As Integer = 0

        ''' <summary>
        ''' Sets the DeviceServer option flags for this module. BoolOption0 is one of the options
        ''' left on, and its value later reaches the form as IgnoreInactiveCodes.
        ''' </summary>
        Sub New()
            ServerTypeID = 209
            _AutoStart = True
            _Enabled = True 'Active-c/dezactive plugin
            _Interface = True 'Arat butonul de optiuni
            _Prefix = True
            _ServerId = True
            _ServerName = True
            _ServerType = True
            _Started = True
            'AND GetData Parameters (Import Data)
            _StartTypeSendData = False
            _StartTypeGetData = False
            _TimeToGetData = False
            _TimeToSendData = False
            _SendDataInterval = False
            _GetDataInterval = False
            _GlobalExchangeFolder = True
            _HTTPAddress = True
            _PartnersGroupsList = True
            _UserLogin = False
            _UserPassword = False
            _OnlyTimeToGetData = False
            'AND SendData Parameters (Export data)
            _OnlyTimeToSendData = False
            LicenseRequired = True 'Standart Server
            'AND Extra Parameters specific for module
            _MIPrice = False
            _ServerObject = False
            _UsePricesWithVAT = False
            _ImageFolder = False
            _StartDate = False
            _EndDate = False
            _FileType = False
            _AlternativeUnload = False
            _StringOption0 = False
            _BoolOption0 = True


            ' Only the Warehouse Pro interface is declared, matching the GlobalData.WHPro database
            ' that StartWorking relies on.
            SupportedInterfaces = New List(Of Interfaces) From {Interfaces.WHPro}

            SetCulture()
            GlobalData.WHProInit(True)
            AssemblyVersion = Assembly.GetExecutingAssembly.GetName.ToString 'Registrate Version 

            ' Export is limited to the xls file type.
            FileTypes = New List(Of FileTypes) From {TelbebexUtilityCenter.FileTypes.xls} 'Types of files for export data

            ' Each existing BoolOption0 caption is removed first, so the Add calls below do not
            ' meet an existing key.
            GlobalData.GlobalTranslateManager(ToString).ru.Remove("BoolOption0")
            GlobalData.GlobalTranslateManager(ToString).en.Remove("BoolOption0")
            GlobalData.GlobalTranslateManager(ToString).de.Remove("BoolOption0")
            GlobalData.GlobalTranslateManager(ToString).ro.Remove("BoolOption0")
            GlobalData.GlobalTranslateManager(ToString).bg.Remove("BoolOption0")

            ' All five languages get the same caption, describing the ignore-inactive-codes
            ' option.
            GlobalData.GlobalTranslateManager(ToString).ru.Add("BoolOption0", "Игнорировать неактивные коды алкопродукции")
            GlobalData.GlobalTranslateManager(ToString).en.Add("BoolOption0", "Игнорировать неактивные коды алкопродукции")
            GlobalData.GlobalTranslateManager(ToString).de.Add("BoolOption0", "Игнорировать неактивные коды алкопродукции")
            GlobalData.GlobalTranslateManager(ToString).ro.Add("BoolOption0", "Игнорировать неактивные коды алкопродукции")
            GlobalData.GlobalTranslateManager(ToString).bg.Add("BoolOption0", "Игнорировать неактивные коды алкопродукции")

        End Sub

        Private Sub CheckForDocuments()

        End Sub

        Public Overrides Sub StartWorking()
            MyBase.StartWorking()
            Try
                ' Guards against a second start while already running. Started is set before any
                ' setup work, so a re-entrant call does nothing.
                If Not Started Then
                    Started = True
                    GlobalData.WHProInit(True)

                    CheckForDocuments()
                    Logger.RegisterMessage(Me, "Started")
                    ServerActiveState = ServerActiveState.Working

                    Dim DatabaseType As Integer = GlobalData.WHPro.dbApp.DatabaseType
                    ' Only types 0 and 1 are handled below: 0 uses Access DDL (AUTOINCREMENT,
                    ' text(255)) and 1 uses SQL Server DDL ([dbo], IDENTITY). Any type above 1
                    ' shows an error and stops the server.
                    If DatabaseType > 1 Then
                        MsgBox("Для создания Алкогольной декларации обязательно использование базы данных MS SQL или Access", MsgBoxStyle.Critical, SERVER_TYPE_NAME)
                        StopWorking()
                        Exit Sub
                    End If

                    Dim f As String
                    ' The count query serves as an existence test. If it throws, f stays empty,
                    ' the table is created for the current type, and the query is retried. The
                    ' loop exits only once the count succeeds.
                    Do While True

                        f = ""
                        Try
                            ds = GlobalData.WHPro.dbApp.ExecuteDataset("select count(id) from ObjectsAlko")
                            f = ds.Tables(0).Rows(0).Item(0).ToString
                        Catch ex As Exception

                            f = ""
                        End Try

                        If f = "" Then

                            If (DatabaseType = 0) Then
                                GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE [ObjectsAlko]([ID] AUTOINCREMENT CONSTRAINT ID PRIMARY KEY,ObjectID short ,Address text(255),KPP text(255))")
                            End If

                            If (DatabaseType = 1) Then
                                GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE [dbo].[ObjectsAlko]([ID] [int] IDENTITY(1,1) NOT NULL,[ObjectID] [int] NOT NULL,[Address] [nvarchar](511) NOT NULL,[KPP] [nvarchar](255) NOT NULL) ON [PRIMARY]")
                            End If
                        Else
                            Exit Do
                        End If
                    Loop


                    ' HistoryAlko is checked once, without a retry loop. On SQL Server the CREATE
                    ' is also wrapped in IF OBJECT_ID, so it is skipped when the table already
                    ' exists.
                    Try
                        ds1 = GlobalData.WHPro.dbApp.ExecuteDataset("select count(number) from HistoryAlko")
                        f = ds1.Tables(0).Rows(0).Item(0).ToString
                    Catch ex As Exception

                        f = ""
                    End Try


                    If f = "" Then


                        If (DatabaseType = 1) Then
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("IF OBJECT_ID(N'HistoryAlko','U') IS NULL CREATE TABLE [dbo].[HistoryAlko]([Number] [int] NOT NULL, [Type] [int] NOT NULL, [DateHistory] [smalldatetime] NOT NULL, [ProducerID] [int] NOT NULL, [SupplierID] [int] NOT NULL, [ProductionCode] [int] NOT NULL, [PrevQtty] [float] NOT NULL, [BuyFromProducer] [float] NOT NULL, [Sales] [float] NOT NULL, [BrakIzpisvane] [float] NOT NULL, [Revision] [float] NOT NULL, [ReturnClient] [float] NOT NULL, [ReturnProducer] [float] NOT NULL, [ObjectID] [int] NOT NULL, [TransverDel] [float] NOT NULL, [TransferSale] [float] NOT NULL, [EndQtty] [float] NOT NULL, [DateTTN] [DateTime] NULL, [NumberTTN] [nvarchar](50) NULL, [QttyTTN] [float] NOT NULL) ON [PRIMARY]")

                        End If

                        If (DatabaseType = 0) Then
                            GlobalData.WHPro.dbApp.ExecuteNonQuery("CREATE TABLE [HistoryAlko]([Number] INTEGER NOT NULL, [Type] INTEGER NOT NULL, [DateHistory] DateTime NOT NULL, [ProducerID] INTEGER NOT NULL, [SupplierID] INTEGER NOT NULL, [ProductionCode] INTEGER NOT NULL, [PrevQtty] FLOAT NOT NULL, [BuyFromProducer] FLOAT NOT NULL, [Sales] FLOAT NOT NULL, [BrakIzpisvane] FLOAT NOT NULL, [Revision] FLOAT NOT NULL, [ReturnClient] FLOAT NOT NULL, [ReturnProducer] FLOAT NOT NULL, [ObjectID] INTEGER NOT NULL, [TransverDel] FLOAT NOT NULL, [TransferSale] FLOAT NOT NULL, [EndQtty] FLOAT NOT NULL, [DateTTN] DATE NULL, [NumberTTN] TEXT(50) NULL, [QttyTTN] FLOAT NOT NULL)")
                        End If

                    End If
                    ' Clears log entries left by earlier runs of the declaration module, so the
                    ' form starts with an empty log for this source.
                    GlobalData.WHPro.dbApp.ExecuteNonQuery("DELETE FROM ApplicationLog WHERE MessageSource='UC: Aлкогольная декларация'")

                    frmMain = New MainForm
                    frmMain.ExportFolder = GlobalExchangeFolder
                    ' Debug flags are on when the server name ends with "debug" in any case, for
                    ' example "Alko Debug".
                    frmMain.DebugModule = ServerName.ToLower.EndsWith("debug")
                    frmMain.DebugMessageSQL = ServerName.ToLower.EndsWith("debug")
                    frmMain.PartnersGroupIn = PartnersGroupsIDList
                    ' Drops the first and last character of the group list, so a value like
                    ' "(3,5)" becomes "3,5". A value shorter than two characters makes Substring
                    ' throw, which the outer Catch turns into a stop.
                    frmMain.PartnersGroupIn = frmMain.PartnersGroupIn.Substring(1, Len(frmMain.PartnersGroupIn) - 2)
                    frmMain.DatabaseType = DatabaseType
                    ' Passes the BoolOption0 setting, the option captioned in the constructor, to
                    ' the form.
                    frmMain.IgnoreInactiveCodes = BoolOption0

                    ' Closing the form by the user stops the server, keeping Started in step with
                    ' the window.
                    AddHandler frmMain.FormClosed, Sub() StopWorking()

                    frmMain.Show()
                End If
            Catch ex As Exception
                ' Started is already True at this point, so StopWorking disposes any form and runs
                ' the base stop before the flag is cleared again.
                Logger.RegisterMessage(Me, ex)
                StopWorking()
                Started = False
            End Try
            GC.Collect()
        End Sub

        Public Overrides Sub StopWorking()
            Try
                ' StopWorking can be reached from FormClosed and from failures in StartWorking.
                ' This check makes repeated calls do nothing after the first one.
                If Started Then


                    If Not frmMain Is Nothing Then
                        ' Disposing releases the window. The FormClosed handler may call back into
                        ' StopWorking, but Started is still True here.
                        frmMain.Dispose()
                    End If

                    frmMain = Nothing


                    Started = False
                    GC.Collect()


                    ' The base stop runs only after the form is gone and Started is False.
                    MyBase.StopWorking()

                    Logger.RegisterMessage(Me, "Stopped")
                    ServerActiveState = ServerActiveState.Stopped
                End If
            Catch ex As Exception
                Logger.RegisterMessage(Me, ex)
            End Try
            GC.Collect()

        End Sub

        ''' <summary>
        ''' Returns the type name, which is the key the constructor uses for its translation
        ''' entries.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return SERVER_TYPE_NAME
        End Function

    End Class

End Namespace
