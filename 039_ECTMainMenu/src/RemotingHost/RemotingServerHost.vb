Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.Http
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Remoting.Messaging
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Security.Principal
Imports GallaNor

Namespace RemotingHost
Module RemotingServerHost

    ''' <summary>
    ''' Registers the IPC server channel and singleton service. Any failure is only logged, and
    ''' RemoteTest runs only after registration completes.
    ''' </summary>
    Public Sub StartRemotingServer()

        Dim i_started As Boolean = False

        Try

            Dim serverChannel As IChannel
            ' vado a caricare il channel del canale di comunicazione IPC per eseguire il remoting
            ' crea un server binary formatter sink object
            Dim servProv As New BinaryServerFormatterSinkProvider
            Dim clientProv As New BinaryClientFormatterSinkProvider
            'produrre il channel object che invia il binary messages via IPC
            Dim provider As New RemotingSinkProviders.ForwardingServerSinkProvider
            Dim props As IDictionary = New Hashtable
            ' Low restricts which types the formatter deserializes, so remote calls passing other
            ' types fail.
            servProv.TypeFilterLevel = TypeFilterLevel.Low
            props("portName") = "TELLAROChartValueIPCPort"
            props("name") = "TELLAROChartValueServer"
            ' Only the current Windows account is allowed to connect to the pipe.
            props("authorizedGroup") = WindowsIdentity.GetCurrent().Name

            ' The forwarding sink sits after the binary formatter in the server chain.
            servProv.Next = provider

            ' create a ipc channel for the remoting
            serverChannel = New IpcChannel(props, clientProv, servProv)
            ' register the channel with the ChannelServices
            ChannelServices.RegisterChannel(serverChannel, False)
            ' register a known service on the IPC Channel
            RemotingConfiguration.RegisterWellKnownServiceType( _
            GetType(RemotableChartValueGetSetTypeLib.RemotableChartValueGetSetTypeLibClass), _
            "TELLAROChartValueServer", _
            System.Runtime.Remoting.WellKnownObjectMode.Singleton)

            ' RegisterChannel throws if a channel with this name is already registered, so a
            ' second call logs an error and skips RemoteTest.
            i_started = True
            SendDebugMessage(51, "RemotableType Started as remoting")
            SendDebugMessage(51, "Registered channels:")
            ' list registered channels.
            For Each c As IChannel In ChannelServices.RegisteredChannels()
                SendDebugMessage(51, _
                                 String.Format("Channel name='{0}'; priority='{1}'", _
                                               c.ChannelName, c.ChannelPriority))
            Next

        Catch ex As Exception
            SendDebugMessage(51, String.Format("Error:{0}", ex.Message))
        End Try

        If i_started Then
            RemoteTest()
        End If

    End Sub


    ' parte che testa se il canale è atttivo partedo da questa applicazione
    Private Sub RemoteTest()
        Dim remotableObj As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface

        ' create the client channel
        Dim clientProv As New BinaryClientFormatterSinkProvider
        Dim servProv As New BinaryServerFormatterSinkProvider
        ' This registration is outside the Try, so a failure here propagates to the caller of
        ' StartRemotingServer.
        Dim channel As IpcChannel

        Dim props As IDictionary = New Hashtable
        ' The client channel needs a name different from the server channel, since registered
        ' channel names must be unique.
        props("name") = "TELLAROChartValueClient"

        ' create a ipc channel for the remoting
        channel = New IpcChannel(props, clientProv, servProv)

        ' register the client channel
        ChannelServices.RegisterChannel(channel, False)

        SendDebugMessage(51, String.Format("Registered channel:{0}", channel.ChannelName))

        Try
            ' use the Activator to obtain a instance of that object 
            ' from the IPC channel endpoint
            remotableObj = _
            DirectCast(Activator.GetObject(GetType(RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface), "ipc://TELLAROChartValueIPCPort/TELLAROChartValueServer"), RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface)

            ' GetObject builds a proxy without contacting the server. Reading Version is the first
            ' real call, so a server that is not listening surfaces in the Catch.
            If remotableObj Is Nothing Then
                SendDebugMessage(51, "Cannot find the just started server")
            Else
                ' ask the remote object to run and get the server Version
                Dim server_Version As Long = remotableObj.Version

                SendDebugMessage(51, "Found server version:" & server_Version)
            End If

        Catch ex As Exception
            SendDebugMessage(51, String.Format("Error:{0}", ex.Message))
        End Try
    End Sub


End Module
End Namespace
