Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

''' <summary>
''' Client starter of the 32-bit agent (043 ECT32Agent serves it): InitRemoting connects to the
''' agent's IPC server and hands back its interface, or Nothing when no agent answers.
''' </summary>
Public Class Remotable32AgentStartStopClass
    Implements IDisposable

    Private Const ServerUrl As String = "ipc://TELLARO32AgentIPCPort/TELLARO32AgentServer"
    Private Const ClientChannelName As String = "TELLARO32AgentStartStopClient"

    ' The client channel this object registered; EndRemoting unregisters it again.
    Private registeredChannel As IChannel

    Public Sub InitRemoting(ByRef agentInterface As Remotable32AgentInterface.IRemotable32AgentInterface)
        If ChannelServices.GetChannel(ClientChannelName) Is Nothing Then
            registeredChannel = New IpcClientChannel(ClientChannelName, New BinaryClientFormatterSinkProvider())
            ChannelServices.RegisterChannel(registeredChannel, False)
        End If
        Try
            agentInterface = DirectCast(Activator.GetObject(GetType(Remotable32AgentInterface.IRemotable32AgentInterface), ServerUrl), Remotable32AgentInterface.IRemotable32AgentInterface)
            ' GetObject only builds a proxy: the first remote call tells whether the agent answers.
            agentInterface.ToString()
        Catch ex As Exception
            agentInterface = Nothing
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
