' Sets up IPC remoting for the agent. A named server channel uses binary formatting followed by
' the forwarding sink, and a singleton service is published on it. A second IPC channel is then
' registered, from which a proxy to that same service is obtained.
Imports ChannelSinkProviders
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports Remotable32AgentTypeLib
Imports Remotable32AgentInterface
Imports System.Runtime.Serialization.Formatters


Namespace RemotingSetup

Module RemotingBootstrap
Public Sub RegisterChannels()
  Dim registered As Boolean

  Try
    'AC ev remoting con IPC

    Dim ipcServerProvider As New BinaryServerFormatterSinkProvider
    Dim ipcClientProvider As New BinaryClientFormatterSinkProvider
    Dim ecomSinkProvider As New ForwardingServerSinkProvider()
    Dim properties As New Hashtable
    ' The Low filter level limits which types the binary formatter will deserialize from callers.
    ipcServerProvider.TypeFilterLevel = TypeFilterLevel.Low

    properties("portName") = "TELLARO32AgentIPCPort"
    properties("name") = "TELLARO32AgentServer"

    ' Chaining the provider places ForwardingServerSink after the binary formatter in the server
    ' sink chain.
    ipcServerProvider.Next = ecomSinkProvider

    ChannelServices.RegisterChannel(New IpcChannel(DirectCast(properties, IDictionary), ipcClientProvider, ipcServerProvider), False)
    ' Singleton mode makes all clients share one server object.
    RemotingConfiguration.RegisterWellKnownServiceType(GetType(Remotable32AgentTypeLib.Remotable32AgentTypeLibClass), "TELLARO32AgentServer", WellKnownObjectMode.Singleton)

    registered = True

    Dim channels As IChannel() = ChannelServices.RegisteredChannels

  Catch ex As Exception
    Throw
  End Try

  If registered Then
    ' This is reached only after successful registration, because any exception is rethrown above.
    ConnectClient()
  End If

End Sub

Private Sub ConnectClient()
  Dim ipcServerProvider As New BinaryServerFormatterSinkProvider
  Dim ipcClientProvider As New BinaryClientFormatterSinkProvider

  Dim ipcProperties As IDictionary = New Hashtable
  ipcProperties("name") = "TELLARO32AgentClient"
  ' The name differs from the server channel's name so that both channels can be registered at
  ' once.
  ChannelServices.RegisterChannel(New IpcChannel(ipcProperties, ipcClientProvider, ipcServerProvider), False)

  Try

    Dim agentInterface As IRemotable32AgentInterface
    ' GetObject builds a proxy without contacting the server, so an unreachable service shows up
    ' only on the first call.
    agentInterface = DirectCast(Activator.GetObject(GetType(IRemotable32AgentInterface), "ipc://TELLARO32AgentIPCPort/TELLARO32AgentServer"), IRemotable32AgentInterface)
  Catch ex As Exception
  End Try

End Sub

End Module

End Namespace
