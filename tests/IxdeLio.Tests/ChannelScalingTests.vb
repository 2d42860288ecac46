Imports System.Reflection
Imports DeviceContext

' A channel's scaling (Channels tab, its property bar's scaling row, Select): the scaling chosen from the device's list becomes the channel's.
<Collection("Device editor")>
Public Class ChannelScalingTests

    <Fact>
    Public Sub ScalingChosenFromTheListBecomesTheChannelsScaling()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Dim device = ActiveDevice.CurrentDevice
            For Each id In {"S_HALF", "S_TWICE"}
                Dim s = device.DeviceDataSet.Tables("CalibrationScalings").NewRow()
                s("ID") = id : s("Type") = 1 : s("G1") = 1 : s("O1") = 0 : s("G2") = If(id = "S_TWICE", 2, 0.5) : s("O2") = 0
                device.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(s)
            Next
            Dim channel = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
            ' the list of scalings: S_TWICE picked, OK
            DialogDriver.WhenShown(Function(g) TypeOf g Is DataGridView AndAlso g.FindForm().Name = "frmListaStringhePlain" AndAlso CType(g, DataGridView).Rows.Count = 2,
                                   Sub(g)
                                       Dim grid = CType(g, DataGridView)
                                       grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "S_TWICE").Cells(0)
                                       AllControls(g.FindForm()).OfType(Of Button).First(Function(b) b.Name = "ok").PerformClick()
                                   End Sub)
            Dim row = AllControls(DeviceEditorControlRegistry.ControlRegistry.GetChannels()).OfType(Of ValnoTix.EditSelectRowControl).Single(Function(c) c.Name = "Channel_ScalingID")
            ' its Select button clicked (a button of a window never shown takes no PerformClick)
            GetType(ValnoTix.EditSelectRowControl).GetMethod("SelectCommand_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(row, {row.SelectCommand, EventArgs.Empty})
            Assert.Equal("S_TWICE", CStr(channel("Channel_ScalingID")))
        End Using
    End Sub
End Class
