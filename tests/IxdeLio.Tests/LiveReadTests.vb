Imports DeviceContext
Imports DeviceEditorControlRegistry

' The Information tab's report: each v(n) is the live value of channel n (its static-table entry in
' the ECU) read through the agent from the simulated ECU; a channel the ECU's table does not fill is
' listed as not found.
<Collection("Device editor")>
Public Class LiveReadTests

    <Fact>
    Public Sub ReportShowsTheChannelValueTheEcuHolds()
        Using form = EditorForm.Open()
            ' into the simulated ECU: static-table entry 0 (rpm; the table starts at 0x10000) points at
            ' 0x2000, 2 bytes, which hold 500 (least significant byte first, as the device reads)
            Dim comm = VallaLin.ECTCommunicationModule.GetIps(False)(0).ECTCommObj
            Assert.True(comm.SCO_InitComunicazione("IxdeLio.Tests"))
            Dim key = ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId
            comm.DevIDVAR(key) = New GallaNor.DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
            comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H10000UL, {&H0, &H20, &H0, &H0, 2, 0}, 0, 6)
            comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H2000UL, {&HF4, &H1}, 0, 2)
            ' entry 1 (coolant) left empty, whatever an earlier test wrote there
            comm.SCO_WriteCAN_ArrayBytes_Versioni(key, &H10006UL, {0, 0, 0, 0, 0, 0}, 0, 6)
            comm.LiberaClientEChiudiServer()
            Dim info = ControlRegistry.GetInfo()
            info.Report.Text = "rpm=%.0f,v(0),v(1)"
            Assert.Equal("rpm=500", info.Preview.Text.Trim())
            Assert.Equal({"0: device channel", "1: channel not found"}, info.OperationsList.Items.Cast(Of String)().ToArray())
        End Using
    End Sub
End Class
