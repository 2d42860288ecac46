Imports DeviceContext
Imports DeviceEditorControlRegistry

' The Channels tab (expert mode): channels added and deleted through the panel's navigator.
<Collection("Device editor")>
Public Class ChannelTests

    Private Shared Function Channels() As DataTable
        Return ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
    End Function

    <Fact>
    Public Sub ChannelsAreAddedAndOnlyTheLastIsDeleted()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            Dim panel = ControlRegistry.GetChannels()
            ' how many channels: 0 is asked again, then 2
            EditorForm.AnswerInputBoxes("0", "2")
            panel.ChannelsNavigator_AddNewItem.PerformClick()
            Assert.Equal(4, Channels().Rows.Count)
            Assert.Equal({0, 1, 2, 3}, Channels().Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TabAdr"))))
            Assert.True(form.salvaToolStripMenuItem.Enabled)
            ' a channel other than the last is kept (message 29)
            panel.ChannelsNavigator.BindingSource.Position = 0
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
            panel.ChannelsNavigator_DeleteItem.PerformClick()
            Assert.Equal(4, Channels().Rows.Count)
            ' the last one is deleted once confirmed (message 3)
            panel.ChannelsNavigator.BindingSource.Position = 3
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
            panel.ChannelsNavigator_DeleteItem.PerformClick()
            Assert.Equal(3, Channels().Rows.Count)
            form.salvaToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(3, EditorForm.Saved().Tables("Channels").Rows.Count)
    End Sub
End Class
