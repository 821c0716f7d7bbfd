Imports System.Threading
Imports Microsoft.Office.Interop.Excel
Imports Telbebex.RTDServer

''' <summary>
''' Does Excel's part for the Telbebex RTD server: starts it with a callback, connects the topics
''' of a few =RTD("Telbebex",,...) formulas, waits for the server's UpdateNotify and then takes the
''' new values with RefreshData. The server reads Warehouse Pro's settings in
''' $TELBEBEX_DATA/App.config and the warehouse database they name.
''' </summary>
Module Program

    ''' <summary>Excel's side of the callback.</summary>
    Private Class Callback
        Implements IRTDUpdateEvent
        Public ReadOnly Notified As New AutoResetEvent(False)
        Public Sub UpdateNotify() Implements IRTDUpdateEvent.UpdateNotify
            Notified.Set()
        End Sub
    End Class

    Sub Main()
        Dim topics()() As String = {New String() {"test"}, New String() {"version"}, New String() {"dbinfo"},
                                    New String() {"vatpercent"}, New String() {"numbertotexten", "1234.5"},
                                    New String() {"goods", "Name", "Code", "001"}, New String() {"timeron", "5"}}
        Dim server As New RTDServer, excel As New Callback
        Console.WriteLine("ServerStart -> " & server.ServerStart(excel))
        For i As Integer = 0 To topics.Length - 1
            Dim strings As Array = topics(i), getNewValues As Boolean
            Console.WriteLine("ConnectData {0} ({1}) -> {2}", i, String.Join(", ", topics(i)), server.ConnectData(i, strings, getNewValues))
        Next
        excel.Notified.WaitOne()
        Console.WriteLine("UpdateNotify")
        Dim count As Integer
        Dim values As Array = server.RefreshData(count)
        For i As Integer = 0 To count - 1
            Console.WriteLine("RefreshData topic {0} -> {1}", values.GetValue(0, i), values.GetValue(1, i))
        Next
        server.ServerTerminate()
    End Sub

End Module
