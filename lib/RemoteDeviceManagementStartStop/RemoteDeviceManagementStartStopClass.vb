Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

''' <summary>
''' Client starter of the database manager (022, served by the database service 038): InitRemoting
''' connects to its IPC server and hands back its interface, or Nothing when no server answers.
''' </summary>
Public Class RemoteDeviceManagementStartStopClass
    Implements IDisposable

    Private Const ServerUrl As String = "ipc://TELLARODbServiceIPCPort/TELLAROServiceBasedDatabaseServer"
    Private Const ClientChannelName As String = "TELLARODbServiceStartStopClient"

    ' The client channel this object registered; EndRemoting unregisters it again.
    Private registeredChannel As IChannel

    Public Sub InitRemoting(ByRef deviceManagementInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
        If ChannelServices.GetChannel(ClientChannelName) Is Nothing Then
            registeredChannel = New IpcClientChannel(ClientChannelName, New BinaryClientFormatterSinkProvider())
            ChannelServices.RegisterChannel(registeredChannel, False)
        End If
        Try
            deviceManagementInterface = DirectCast(Activator.GetObject(GetType(RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface), ServerUrl), RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
            ' GetObject only builds a proxy: Version is the first real call to the server.
            deviceManagementInterface.Version()
        Catch ex As Exception
            deviceManagementInterface = Nothing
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
