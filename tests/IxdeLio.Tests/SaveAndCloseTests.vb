' Each test opens the editor, changes the first channel's unit from rpm to 1/min, and reads back
' what was written through EditorForm.Saved.
Imports DeviceContext

' Save (toolbar Save) and close (Device list): the device is written through the database manager.
<Collection("Device editor")>
Public Class SaveAndCloseTests

    <Fact>
    Public Sub SaveWritesTheEditedDevice()
        Using form = EditorForm.Open()
            Assert.False(form.salvaToolStripMenuItem.Enabled)
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(0)("Unit") = "1/min"
            ' Save turns enabled only after the change flag is updated here; the asserts around it
            ' check both states.
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            Assert.True(form.salvaToolStripMenuItem.Enabled)
            form.salvaToolStripMenuItem.PerformClick()
            Assert.Equal("1/min", EditorForm.Saved().Tables("Channels").Rows(0)("Unit"))
            ' A save that succeeds disables Save again until the next change.
            Assert.False(form.salvaToolStripMenuItem.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Yes saves and closes, No closes without saving so rpm stays, and Cancel neither closes nor
    ''' saves.
    ''' </summary>
    <Theory>
    <InlineData("Yes", True, "1/min")>
    <InlineData("No", True, "rpm")>
    <InlineData("Cancel", False, "rpm")>
    Public Sub CloseAsksToSaveChanges(answer As String, closes As Boolean, savedUnit As String)
        Using form = EditorForm.Open()
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(0)("Unit") = "1/min"
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = answer AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
            ' The result tells whether closing may go on.
            Assert.Equal(closes, form.ConfirmSaveAndPrepareClose())
            Assert.Equal(savedUnit, EditorForm.Saved().Tables("Channels").Rows(0)("Unit"))
        End Using
    End Sub
End Class
