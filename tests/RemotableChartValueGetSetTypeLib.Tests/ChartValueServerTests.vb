' Tests a value store served over IPC remoting. The first call to ConnectedClient registers an IPC
' channel and publishes the store type as a singleton. Every call then gets a proxy through the
' start/stop class and empties the store. Because all tests share that one singleton, the clear on
' connect keeps one test's values from reaching the next.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports RemotableChartValueGetSetInterface
Imports RemotableChartValueGetSetStartStop

Public Class ChartValueServerTests

    ''' <summary>
    ''' Set once the channel and service are registered, so a second registration of the same
    ''' channel name in this process never happens.
    ''' </summary>
    Private Shared serverUp As Boolean

    ' The main menu's (039) registration: the value store as a singleton on its IPC port.
    Private Shared Function ConnectedClient() As IRemotableChartValueGetSetInterface
        If Not serverUp Then
            Dim props As New Hashtable
            props("portName") = "TELLAROChartValueIPCPort"
            props("name") = "TELLAROChartValueServer"
            ChannelServices.RegisterChannel(New IpcChannel(props, New BinaryClientFormatterSinkProvider, New BinaryServerFormatterSinkProvider), False)
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemotableChartValueGetSetTypeLib.RemotableChartValueGetSetTypeLibClass), "TELLAROChartValueServer", WellKnownObjectMode.Singleton)
            serverUp = True
        End If
        Dim client As IRemotableChartValueGetSetInterface = Nothing
        Dim starter As New RemotableChartValueGetSetStartStopClass
        ' InitRemoting fills client by reference with a proxy to the registered service; the
        ' NotNull check proves the store answered.
        starter.InitRemoting(client)
        Assert.NotNull(client)
        ' The singleton keeps rows between tests, so each test starts from an empty store.
        client.ClearChartingToolChannelValues()
        Return client
    End Function

    <Fact>
    Public Sub ValuesAreSetReadAndClearedOverIpc()
        Dim client = ConnectedClient()
        Dim value As Double
        Assert.Equal(1L, client.Version())
        Assert.True(client.SetChartingToolChannelValue("ENG", "ID1", "RPM", 1200.5))
        ' The same device, symbol and channel replace the earlier row, so the read gives 1300, not
        ' 1200.5.
        Assert.True(client.SetChartingToolChannelValue("ENG", "ID1", "RPM", 1300))
        Assert.True(client.GetChartingToolChannelValue("ENG", "ID1", "RPM", value))
        Assert.Equal(1300.0, value)
        Assert.True(client.ClearChartingToolChannelValues())
        ' After the clear the lookup fails and the out value is reset, which is why 0.0 is
        ' expected.
        Assert.False(client.GetChartingToolChannelValue("ENG", "ID1", "RPM", value))
        Assert.Equal(0.0, value)
    End Sub

    <Fact>
    Public Sub BlankDeviceOrSymbolActsAsWildcardButChannelMustMatch()
        Dim client = ConnectedClient()
        Dim value As Double
        ' A blank device and an empty symbol are stored here; the lookup with "ANY" and "IDX"
        ' still finds this row.
        client.SetChartingToolChannelValue(" ", "", "TPS", 42)
        client.SetChartingToolChannelValue("O'Hara", "ID2", "TPS", 7)
        Assert.True(client.GetChartingToolChannelValue("ANY", "IDX", "TPS", value))
        Assert.Equal(42.0, value)
        Assert.True(client.GetChartingToolChannelValue("O'Hara", "ID2", "TPS", value))
        Assert.Equal(7.0, value)
        ' The wildcard row only matches channel TPS, so MAP finds nothing.
        Assert.False(client.GetChartingToolChannelValue("ANY", "IDX", "MAP", value))
        ' a name left Nothing adds no row
        Assert.False(client.SetChartingToolChannelValue(Nothing, "ID3", "MAP", 1))
    End Sub


    <Fact>
    Public Sub ANameWithLeadingBlanksIsUpdatedAndFound()
        Dim client = ConnectedClient()
        Dim value As Double
        client.SetChartingToolChannelValue(" ENG", "ID1", "RPM", 1)
        client.SetChartingToolChannelValue(" ENG", "ID1", "RPM", 2)
        Assert.True(client.GetChartingToolChannelValue(" ENG", "ID1", "RPM", value))
        Assert.Equal(2.0, value)
    End Sub

End Class
