Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

''' <summary>
''' Client starter of the chart-value server (018, hosted by the main menu 039): InitRemoting
''' connects to its IPC server and hands back its interface, or Nothing when no server answers.
''' </summary>
Public Class RemotableChartValueGetSetStartStopClass
    Implements IDisposable

    Private Const ServerUrl As String = "ipc://TELLAROChartValueIPCPort/TELLAROChartValueServer"
    Private Const ClientChannelName As String = "TELLAROChartValueStartStopClient"

    ' The client channel this object registered; EndRemoting unregisters it again.
    Private registeredChannel As IChannel

    Public Sub InitRemoting(ByRef chartValueInterface As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface)
        If ChannelServices.GetChannel(ClientChannelName) Is Nothing Then
            registeredChannel = New IpcClientChannel(ClientChannelName, New BinaryClientFormatterSinkProvider())
            ChannelServices.RegisterChannel(registeredChannel, False)
        End If
        Try
            chartValueInterface = DirectCast(Activator.GetObject(GetType(RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface), ServerUrl), RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface)
            ' GetObject only builds a proxy: Version is the first real call to the server.
            chartValueInterface.Version()
        Catch ex As Exception
            chartValueInterface = Nothing
        End Try
    End Sub

    Public Sub EndRemoting()
        If registeredChannel IsNot Nothing Then
            ChannelServices.UnregisterChannel(registeredChannel)
            registeredChannel = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EndRemoting()
    End Sub

End Class
