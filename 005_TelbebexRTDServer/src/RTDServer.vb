' Serves live values to Excel cells through the COM real-time-data interface, evaluating each
' topic's string arguments either as a built-in command or through a Parser. ConnectData first
' tries InternalCommand. Command replies are returned once, while other topics are stored by topic
' ID together with their arguments. A timer, started only by the timeron command, calls
' UpdateNotify on the callback Excel passed to ServerStart, and Excel then calls RefreshData,
' which recomputes every stored topic. DisconnectData drops topics, and ServerTerminate stops the
' timer and releases the callback.
Imports System.Timers
Imports System.Text
Imports Telbebex.Common
Imports Telbebex.Resources

''' <summary>
''' Managed Telbebex Real Time Data Server
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("Telbebex")> _
<System.Runtime.InteropServices.Guid("8FC8BEA1-8DFA-3998-A6F4-EEEDF2793FDC")> _
Public Class RTDServer
    Implements Microsoft.Office.Interop.Excel.IRtdServer

    ''' <summary>
    ''' Returned as a Double by the rtdversion command.
    ''' </summary>
    Private Const RTDversion As Double = 3.1

    ''' <summary>
    ''' Keeps a topic's original argument array so RefreshData can hand the same arguments to the
    ''' parser again on every refresh.
    ''' </summary>
    Private Class CellData
        ''' <summary>
        ''' Stays -1 until ConnectData assigns the topic ID Excel supplied.
        ''' </summary>
        Private m_topicID As Integer = -1
        Public Property TopicID() As Integer
            Get
                Return m_topicID
            End Get
            Set(ByVal value As Integer)
                m_topicID = value
            End Set
        End Property
        Private m_parameters As Array
        Public Property Parameters() As Array
            Get
                Return m_parameters
            End Get
            Set(ByVal value As Array)
                m_parameters = value
            End Set
        End Property
    End Class

#Region "  Private variables  "
    ''' <summary>
    ''' Set by ServerStart. The timer handler depends on it, so the timer must not fire before
    ''' ServerStart has run.
    ''' </summary>
    Private m_xlRTDUpdate As Microsoft.Office.Interop.Excel.IRTDUpdateEvent
    Private WithEvents m_tmrTimer As System.Timers.Timer
    Private myParser As Parser
    ''' <summary>
    ''' Holds CellData keyed by the topic ID as a string. Adding a key that already exists raises,
    ''' and ConnectData then answers with its error text.
    ''' </summary>
    Private m_colCell As New Collection
#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.myParser = New Parser
        ' With the flag off, command failures report only a generic message.
        Me.myParser.DebugFlag = False
        ' Created here but not started, because only the timeron command calls SetTimer.
        Me.m_tmrTimer = New Timer
    End Sub

#Region " Dispose Resources "
    Public Sub Dispose()
        myParser = Nothing
        Me.m_tmrTimer.Dispose()
    End Sub

#End Region

#Region " Private supporting methods "
    Private Sub SetTimer(ByVal lPeriod As Long)
        ' The period arrives in seconds, and Interval is in milliseconds, so 5 becomes 5000.
        Me.m_tmrTimer.Interval = lPeriod * 1000
        ' A running timer only has its interval changed and is not started a second time.
        If Not Me.m_tmrTimer.Enabled Then
            Me.m_tmrTimer.Start()
        End If
    End Sub

    Private Sub StopTimer()
        If Me.m_tmrTimer.Enabled Then
            Me.m_tmrTimer.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Forced internal commnad
    ''' </summary>
    Private Function InternalCommand(ByVal Strings As Array) As Object
        Dim res As Object = Nothing
        Try
            ' The first argument, trimmed and lower-cased, selects the command, so "TEST " and
            ' "test" match the same case.
            Dim strCommand As String = Strings.GetValue(0).ToString.ToLowerInvariant.Trim
            'Resource file
            If strCommand.StartsWith("^") = True Then
                ' Drops the first and last character, using the length of the trimmed text but the
                ' untrimmed original. For "^abc^" the length is 5, so Substring(1, 3) gives "abc".
                Dim strKey As String = Strings.GetValue(0).ToString.Substring(1, strCommand.Length - 2)
                res = Dictionary.GetResource(strKey)
            Else
                Select Case strCommand
                    Case "test"
                        res = "Telbebex RTD Server is running!!!"
                    Case "debugon"
                        myParser.DebugFlag = True
                        res = "Debug mode is on"
                    Case "debugoff"
                        myParser.DebugFlag = False
                        res = "Debug mode is off"
                    Case "timeron"
                        ' Without a positive period the timer is left as it is, and the reply
                        ' reports whatever interval is currently set.
                        If Strings.Length > 1 Then
                            If CLng(Strings.GetValue(1).ToString.Trim) > 0 Then
                                SetTimer(CLng(Strings.GetValue(1).ToString.Trim))
                            End If
                        End If
                        res = "The timer is activated with refresh period " & CInt((Me.m_tmrTimer.Interval / 1000)).ToString & " s."
                    Case "timeroff"
                        StopTimer()
                        res = "Timer is not active"
                    Case "numbertotext"
                        ' If the number argument is absent, res stays Nothing, so ConnectData
                        ' treats the topic as an ordinary parser topic.
                        If (Strings.Length > 1) AndAlso (Strings.GetValue(1).ToString.Length > 0) Then
                            ' Val reads the leading numeric part. Negative numbers give an empty
                            ' string instead of text.
                            If Val(Strings.GetValue(1).ToString()) >= 0 Then
                                res = Common.NumberToText.Convert(CDbl(Strings.GetValue(1).ToString.Trim), myParser.Config.Language, myParser.Config.Country)
                            Else
                                res = ""
                            End If
                        End If
                    Case "numbertotexten"
                        If (Strings.Length > 1) AndAlso (Strings.GetValue(1).ToString.Length > 0) Then
                            If Val(Strings.GetValue(1).ToString()) >= 0 Then
                                res = Common.NumberToText.Convert(CDbl(Strings.GetValue(1).ToString.Trim), CommonModule.TLanguage.English, CommonModule.TCountry.UK)
                            Else
                                res = ""
                            End If
                        End If
                    Case "dbinfo"
                        Dim dbInfo As String = "Active database -> "
                        If Me.myParser.Config.DatabaseType = TDBAccessType.Access Then
                            res = dbInfo & "Access DB - " & Me.myParser.Config.DatabasePath
                        Else
                            ' A database type not listed below leaves the type name empty in the
                            ' reply.
                            Dim dbType As String = String.Empty
                            Select Case Me.myParser.Config.DatabaseType
                                Case TDBAccessType.SQLDE
                                    dbType = "MS Desktop Engine"
                                Case TDBAccessType.SQLServer
                                    dbType = "MS SQL Server"
                                Case TDBAccessType.MySQL
                                    dbType = "MySQL"
                            End Select
                            res = String.Concat(dbInfo, Me.myParser.Config.DatabaseName, " - ", dbType, " (", Me.myParser.Config.ServerName, ")")
                        End If
                    Case "activeuserid"
                        Try
                            ' The comparison is case-sensitive. Any other value reports user "0".
                            If myParser.Config.SignOnOff = "ON" Then
                                res = myParser.Config.ActiveUserID
                            Else
                                res = "0"
                            End If
                        Catch ex As Exception
                            res = "Can't find config file."
                        End Try
                    Case "getlanguage"
                        res = myParser.Config.Language.ToString
                    Case "vat"
                        res = myParser.Config.VATPrice
                    Case "vatpercent"
                        res = myParser.GetDefaultVATPercent.ToString & "%"
                    Case "lot"
                        res = myParser.Config.Lot
                    Case "discountmethod"
                        res = myParser.Config.DiscountCalculation
                    Case "version"
                        Try
                            Dim vers As System.Reflection.AssemblyName = System.Reflection.Assembly.GetEntryAssembly.GetName
                            ' Pads the parts, so version 2.5.17 is shown as "2.05.017". Any
                            ' failure reading the entry assembly returns the message below.
                            res = vers.Version.Major.ToString & "." & vers.Version.Minor.ToString("00") & "." & vers.Version.Build.ToString("000")
                        Catch ex As Exception
                            res = "Can't find Warehouse instalation!"
                        End Try
                    Case "rtdversion"
                        res = RTDversion
                    Case "sheetname"
                        ' When the second argument is missing, GetValue raises and the outer catch
                        ' supplies the error text.
                        If Strings.GetValue(1).ToString.Trim.Length > 0 Then
                            res = Dictionary.GetWorksheetName(Strings.GetValue(1).ToString.Trim)
                        Else
                            res = "empty"
                        End If
                    Case "cultureabbreviation"
                        res = myParser.Config.CultureAbbreviation(False)
                End Select
            End If
        Catch ex As Exception
            ' Any failure still returns text rather than Nothing, so a failing command is never
            ' registered as a parser topic.
            If myParser.DebugFlag Then
                res = "Internal command error!!! -> " & ex.Message
            Else
                res = "Command error"
            End If
        End Try
        Return res
    End Function

#End Region

#Region "  IRTDServer Implementation  "
    ''' <summary>
    ''' Called by Excel once per new topic. GetNewValues is set to True so Excel uses the value
    ''' returned here straight away.
    ''' </summary>
    Public Function ConnectData(ByVal TopicID As Integer, ByRef Strings As Array, ByRef GetNewValues As Boolean) As [Object] Implements Microsoft.Office.Interop.Excel.IRtdServer.ConnectData

        Dim cell As New CellData
        Try
            GetNewValues = True
            Dim commandResult As Object = Me.InternalCommand(Strings)
            ' Nothing means no command matched. Only these topics are stored, so only they are
            ' recomputed by RefreshData.
            If commandResult Is Nothing Then
                cell.TopicID = TopicID
                cell.Parameters = Strings
                Me.m_colCell.Add(cell, TopicID.ToString)
                Return Me.myParser.GetResult(Strings)
            Else
                Return commandResult
            End If
        Catch ex As Exception
            Return "Connect Data Error"
        End Try
    End Function

    Public Sub DisconnectData(ByVal TopicID As Integer) Implements Microsoft.Office.Interop.Excel.IRtdServer.DisconnectData
        ' Command topics were never stored, so the check avoids a removal error for them.
        If Me.m_colCell.Contains(TopicID.ToString) Then
            Me.m_colCell.Remove(TopicID.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Returning 1 tells Excel the server is still alive.
    ''' </summary>
    Public Function Heartbeat() As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.Heartbeat
        Return 1
    End Function

    Public Function RefreshData(ByRef TopicCount As Integer) As System.Array Implements Microsoft.Office.Interop.Excel.IRtdServer.RefreshData
        Dim i As Integer = 0, cell As CellData
        ' Builds two rows by Count columns: row 0 holds topic IDs and row 1 holds values. For
        ' topics 7 and 9, the columns are (7, value) and (9, value). With no topics, the second
        ' dimension is empty.
        Dim Strings(1, Me.m_colCell.Count - 1) As [Object]
        For Each cell In Me.m_colCell
            Strings(0, i) = cell.TopicID
            Strings(1, i) = Me.myParser.GetResult(cell.Parameters)
            i += 1
        Next
        TopicCount = Me.m_colCell.Count
        Return Strings
    End Function

    ''' <summary>
    ''' Returning 1 reports a successful start. The callback is kept for the timer handler.
    ''' </summary>
    Public Function ServerStart(ByVal CallbackObject As Microsoft.Office.Interop.Excel.IRTDUpdateEvent) As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerStart
        Me.m_xlRTDUpdate = CallbackObject
        Return 1
    End Function

    Public Sub ServerTerminate() Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerTerminate
        If Me.m_tmrTimer.Enabled Then
            Me.m_tmrTimer.Stop()
        End If
        Me.m_xlRTDUpdate = Nothing
        ' After this the timer is gone, so SetTimer, StopTimer and Dispose cannot be used again on
        ' this instance.
        Me.m_tmrTimer = Nothing
    End Sub
#End Region

#Region "  Event Handlers  "

#Region "  RTD - Excel events handling  "
    ''' <summary>
    ''' Runs on a timer thread. UpdateNotify only signals Excel, which later calls RefreshData to
    ''' fetch the values.
    ''' </summary>
    Private Sub m_tmrTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_tmrTimer.Elapsed
        Me.m_xlRTDUpdate.UpdateNotify()
    End Sub
#End Region

#End Region

End Class
