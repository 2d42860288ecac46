Imports DeviceContext
Imports DeviceEditorControlRegistry

' The Information tab's report: each v(n) is the live value of channel n (its static-table entry in
' the ECU) read through the agent from the simulated ECU; a channel the ECU's table does not fill is
' listed as not found.
<Collection("Device editor")>
Public Class LiveReadTests

    ' into the simulated ECU: static-table entry 0 (rpm; the table starts at 0x10000) points at
    ' 0x2000, 2 bytes, which hold 500 (least significant byte first, as the device reads)
    Private Shared Sub WriteRpmIntoTheEcu()
        Dim comm = VallaLin.ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("IxdeLio.Tests"))
        Dim key = ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId
        comm.DevIDVAR(key) = New GallaNor.DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H10000UL, {&H0, &H20, &H0, &H0, 2, 0}, 0, 6)
        comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H2000UL, {&HF4, &H1}, 0, 2)
        ' entry 1 (coolant) left empty, whatever an earlier test wrote there
        comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H10006UL, {0, 0, 0, 0, 0, 0}, 0, 6)
        comm.LiberaClientEChiudiServer()
    End Sub

    <Fact>
    Public Sub ReportShowsTheChannelValueTheEcuHolds()
        Using form = EditorForm.Open()
            WriteRpmIntoTheEcu()
            Dim info = ControlRegistry.GetInfo()
            info.Report.Text = "rpm=%.0f,v(0),v(1)"
            Assert.Equal("rpm=500", info.Preview.Text.Trim())
            Assert.Equal({"0: device channel", "1: channel not found"}, info.OperationsList.Items.Cast(Of String)().ToArray())
        End Using
    End Sub

    ' the Channels tab's Online group: its button reads the current channel from the ECU into the three rows
    ' above it, named after what they show (its address, byte count and value)
    <Fact>
    Public Sub OnlineGroupNamesWhatItReadsFromTheEcu()
        Using form = EditorForm.Open()
            WriteRpmIntoTheEcu()
            Dim bar = ControlRegistry.GetChannels().ChannelsBar
            Dim grid = AllControls(bar).OfType(Of DataGridView).First()
            Dim read = grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) TypeOf r.Cells(1) Is ValnoTix.DataGridViewDisableButtonCell)
            ' its click, as the grid's CellContentClick passes it on
            GetType(ValnoTix.PropertyControl).GetMethod("CallChangedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {read.Index, 1})
            Assert.Equal({"Address=0x00002000", "Bytes=2", "Value=500", "=Read"}, grid.Rows.Cast(Of DataGridViewRow).Skip(read.Index - 3).Take(4).Select(Function(r) $"{r.HeaderCell.Value}={r.Cells(1).Value}"))
        End Using
    End Sub
End Class
