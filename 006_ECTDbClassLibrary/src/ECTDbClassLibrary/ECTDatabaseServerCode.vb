' Finds the database server over .NET Remoting and, if none answers and the caller allows it,
' hosts one in this process on an IPC channel. SearchForDatabaseServerAndSetALocalOneIfMissing
' lets a new start/stop object fill the interface reference through InitRemoting. If that
' reference stays Nothing and hosting is permitted, StartServerRemoting registers the channel and
' a singleton service, and the lookup is repeated once. Class2Check makes a first call to the
' freshly hosted server and logs its version. CheckIfServiceIsRunning only decides which error
' message is shown.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Serialization.Formatters
Imports GallaNor.MessageModule

Namespace ECTDbClassLibrary
Public Module ECTDatabaseServerCode
    ''' <summary>
    ''' Returns True only when the service reports Running. A missing service raises
    ''' InvalidOperationException and gives False.
    ''' </summary>
    Function CheckIfServiceIsRunning(ByVal serviceName As String) As Boolean
        ' create the ServiceController component
        Dim c As New System.ServiceProcess.ServiceController(serviceName)

        ' is this service running?
        Dim b As Boolean
        Try
            b = c.Status = System.ServiceProcess.ServiceControllerStatus.Running
        Catch ex As InvalidOperationException
            ' the service is not installed
            b = False
        Catch ex As NotImplementedException
            ' no service manager to ask (Mono, whose controller has nothing to close either)
            Return False
        End Try
        c.Close()
        c.Dispose()

        Return b
    End Function


    ''' <summary>
    ''' Both ByRef arguments are outputs and are overwritten. The result is True exactly when the
    ''' interface reference is non-Nothing after at most two InitRemoting attempts.
    ''' </summary>
    Public Function SearchForDatabaseServerAndSetALocalOneIfMissing(ByVal UIenabled As Boolean, ByVal canHostServer As Boolean, ByRef MyRemoteDatabaseManagementStartStopObj As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass, ByRef MyRemoteDeviceManagementInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface) As Boolean
        MyRemoteDatabaseManagementStartStopObj = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
        MyRemoteDatabaseManagementStartStopObj.InitRemoting(MyRemoteDeviceManagementInterface)

        ' VB's And evaluates both operands; the outcome matches AndAlso here because neither side
        ' has side effects.
        If (MyRemoteDeviceManagementInterface Is Nothing) And canHostServer Then 'try to install server
            StartServerRemoting()
            ' A fresh start/stop object replaces the first one before the second attempt, so the
            ' caller ends up holding the object from the last attempt.
            MyRemoteDatabaseManagementStartStopObj = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
            MyRemoteDatabaseManagementStartStopObj.InitRemoting(MyRemoteDeviceManagementInterface)
        End If

        If (MyRemoteDeviceManagementInterface Is Nothing) Then
            If (UIenabled) Then
                ' Tells apart a service that is not running from one that runs but cannot be
                ' reached. Either way the function returns False, and the message appears only
                ' when UIenabled is True.
                If Not CheckIfServiceIsRunning("ECT Database Service") Then
                    MsgBox("The ECT Database Management Service (ECTDbService) is not loaded.", MsgBoxStyle.Critical)
                Else
                    MsgBox("The ECT Database Management Service (ECTDbService) is running, but the application cannot connect to the ECT Database Server hosted on the ECT Database Service.", MsgBoxStyle.Critical)
                End If
            End If

            SearchForDatabaseServerAndSetALocalOneIfMissing = False
        Else
            SearchForDatabaseServerAndSetALocalOneIfMissing = True
        End If
    End Function

    ''' <summary>
    ''' Any failure while building or registering the channel is logged on debug channel 41 and
    ''' swallowed. The caller finds out only through the repeated InitRemoting lookup.
    ''' </summary>
    Private Sub StartServerRemoting()
        Dim TriggerCheck As Boolean = False

        Try
            Dim ServerProv As New BinaryServerFormatterSinkProvider()
            Dim ClientProv As New BinaryClientFormatterSinkProvider()
            Dim ForwardingProvider As New ServerSinkProviders.ForwardingServerSinkProvider()


            Dim Properties As New Hashtable
            ServerProv.TypeFilterLevel = TypeFilterLevel.Low
            ' The port name and the service URI registered below must match the URL used in
            ' Class2Check, or that probe cannot reach this server.
            CType(Properties, IDictionary).Item("portName") = "TELLARODbServiceIPCPort"
            CType(Properties, IDictionary).Item("name") = "TELLAROServiceBasedDatabaseServer"

            ' Chains the forwarding provider after the binary formatter, so each incoming request
            ' passes through ForwardingServerChannelSink once it has been deserialized.
            ServerProv.Next = ForwardingProvider ' set the provider with which this channel is associated

            Dim MyIcpChannel As New IpcChannel(Properties, ClientProv, ServerProv)
            ChannelServices.RegisterChannel(MyIcpChannel, False)

            ' Expose the remoting object
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass), "TELLAROServiceBasedDatabaseServer", WellKnownObjectMode.Singleton)

            ' Set only after both registrations succeed, so Class2Check runs only when hosting
            ' actually started.
            TriggerCheck = True

            SendDebugMessage(41, "RemotableType Started as remoting")
            SendDebugMessage(41, "Registered channels:")
            For Each c As IChannel In ChannelServices.RegisteredChannels
                SendDebugMessage(41, String.Format("Channel name='{0}'; priority='{1}'", c.ChannelName, c.ChannelPriority))
            Next

        Catch ex As Exception


            SendDebugMessage(41, "Error:" & ex.Message)

        End Try

        If TriggerCheck Then
            Class2Check()
        End If
    End Sub

    ''' <summary>
    ''' Activator.GetObject only builds a proxy, so the Version call is the first real round trip. A
    ''' failure there ends up in the catch block and is logged.
    ''' </summary>
    Private Sub Class2Check()

        Try
            Dim Obj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = DirectCast(Activator.GetObject(GetType(RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface), "ipc://TELLARODbServiceIPCPort/TELLAROServiceBasedDatabaseServer"), RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
            If Obj Is Nothing Then
                SendDebugMessage(41, "unable to find the just started server")
            Else
                Dim ver As Long = Obj.Version()
                SendDebugMessage(41, "server version:" & ver)
            End If
        Catch ex As Exception
            SendDebugMessage(41, "error:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The OneWay attribute means a remote caller gets no reply and no exception back. The body
    ''' does nothing.
    ''' </summary>
    <OneWay()> _
    Public Sub ReceiveLibCall(ByVal message As String)
        ' One way calls have no return value and 
        ' execute in the same thread they started in.
        ' There is NO guarantee all will be called.
    End Sub


End Module
End Namespace
