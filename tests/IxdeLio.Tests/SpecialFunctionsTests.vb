' Special functions (toolbar, expert mode): the data logger and oscilloscope tables are added from
' the templates installed under <install>\templates, picked from the list of templates.
<Collection("Device editor")>
Public Class SpecialFunctionsTests

    <Fact>
    Public Sub LoggerAndOscilloscopeTablesComeFromTheInstalledTemplates()
        Dim device = EditorSession.OpenEngine()
        ' open and checked: the oscilloscope tab writes its grid back to the table while it fills it
        device.TheDeviceDatabaseFileIsOpenAndChecked = True
        Dim click = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' the editor whose tabs the functions add
        Using editor As New CanIdEditor.DeviceEditorForm
            DeviceEditorHost.EditorStartup.CurrentDescriptor = editor
            Using form As New IxdeLio.FrmSpecialFunctions
                IxdeLio.Generico.SharedVars.CurrentForm = form
                DialogDriver.WhenShown(Function(c) c.Name = "DataloggerPictureBox",
                                       Sub(box)
                                           ' each click lists the templates; the one listed is taken
                                           DialogDriver.Press("ok")
                                           click.Invoke(box, {EventArgs.Empty})
                                           DialogDriver.Press("ok")
                                           click.Invoke(DialogDriver.AllControls(form).First(Function(c) c.Name = "OscilloscopePictureBox"), {EventArgs.Empty})
                                           form.Close()
                                       End Sub)
                form.ShowDialog()
            End Using
            Dim logger = device.DeviceDataSet.Tables("TabDatalogger")
            Assert.Equal("8388608", logger.Rows(0)("AvailableBytes"))
            Assert.Equal("0x0", logger.Rows(0)("XA_LoggerRunAddress"))
            Dim scope = device.DeviceDataSet.Tables("TabOscilloscope")
            Assert.Equal("4", scope.Select("Name = 'MaximumChannelCount'").Single()("Value"))
            Dim grid = DialogDriver.AllControls(editor.ScriptTab).OfType(Of DataGridView)().Single()
            Assert.Equal(scope.Rows.Count, grid.Rows.Count)
            Assert.Equal("XA_StartStopAddress", grid.Rows(0).Cells("ValueName").Value)
            Assert.True(device.LogicallyDeclaredChangeFlag)
        End Using
    End Sub
End Class
