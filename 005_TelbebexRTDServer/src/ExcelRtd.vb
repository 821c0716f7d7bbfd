Imports System.Runtime.InteropServices

' Excel's real-time data contract (the COM interfaces of its type library), declared here with
' the members RTDServer uses, since Excel's interop assembly is not at hand.
Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' The server side: Excel starts the server, connects and disconnects topics, and asks for the
    ''' changed values after the server has called UpdateNotify.
    ''' </summary>
    <ComImport(), Guid("EC0E6191-DB51-11D3-8F3E-00C04F3651B8"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IRtdServer
        <DispId(10)> Function ServerStart(ByVal CallbackObject As IRTDUpdateEvent) As Integer
        <DispId(11)> Function ConnectData(ByVal TopicID As Integer, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> ByRef Strings As Array, ByRef GetNewValues As Boolean) As Object
        <DispId(12)> Function RefreshData(ByRef TopicCount As Integer) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Array
        <DispId(13)> Sub DisconnectData(ByVal TopicID As Integer)
        <DispId(14)> Function Heartbeat() As Integer
        <DispId(15)> Sub ServerTerminate()
    End Interface

    ''' <summary>
    ''' Excel's callback: UpdateNotify tells Excel that topics changed, and Excel then calls
    ''' RefreshData.
    ''' </summary>
    <ComImport(), Guid("A43788C1-D91B-11D3-8F39-00C04F3651B8"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IRTDUpdateEvent
        <DispId(10)> Sub UpdateNotify()
    End Interface

End Namespace
