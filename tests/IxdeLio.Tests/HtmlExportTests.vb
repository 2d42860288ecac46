' The HTML export of the device (toolbar HTML, export dialog, Export .html).
<Collection("Device editor")>
Public Class HtmlExportTests

    <Fact>
    Public Sub DeviceIsExportedAsHtmlThroughTheInstalledStylesheet()
        EditorSession.OpenEngine()
        Dim output = Path.Combine(Folders_Data(), "ENGINE.HTML")
        Using dialog As New Asap2ExportForms.ExportForm(DeviceEditorControlRegistry.ControlRegistry.DialogKind.HTML)
            IxdeLio.Generico.SharedVars.CurrentForm = dialog
            ' the stylesheet the dialog proposes when the profile names none
            dialog.LABEL_SETTINGSFILE_NAME.Text = EditorSession.Install() & "\TEMPLATES\device.XSLT"
            dialog.LABEL_OUTPPUTNAME.Text = output
            ' the closing message (73, the page is written) is answered with its OK button
            DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick())
            dialog.ExportHtml()
        End Using
        Dim html = File.ReadAllText(output)
        Assert.Contains("<h2>Channels</h2>", html)
        Assert.Contains("<td>Coolant temperature</td>", html)
        Assert.Contains("<td>degC</td>", html)
        ' only the tables the export keeps reach the page
        Assert.DoesNotContain("CAN_Id", html)
        Assert.DoesNotContain("MemoryMap", html)
    End Sub

    <Fact>
    Public Sub SaveInTheDialogWritesThePendingChanges()
        Using form = EditorForm.Open()
            ' the language names the start sets, which the dialog lists
            IxdeLio.Generico.SetLanguagesArray()
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("Descrizione") = "Engine ECU rev2"
            Using dialog As New Asap2ExportForms.ExportForm(DeviceEditorControlRegistry.ControlRegistry.DialogKind.Output_html)
                dialog.Show()
                ' the dialog is enabled by its timer once its names are checked
                Dim watch = Stopwatch.StartNew()
                While Not dialog.Enabled AndAlso watch.ElapsedMilliseconds < 10000
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
                ' Export waits for the changes to be saved
                Assert.True(dialog.COMMAND_save.Enabled)
                dialog.COMMAND_save.PerformClick()
                Assert.False(dialog.COMMAND_save.Enabled)
                dialog.Close()
            End Using
        End Using
        Dim saved As New DataSet
        saved.ReadXml(Path.Combine(Folders_Data(), "ENGINE.DEV", "ENGINE.XML"))
        Assert.Equal("Engine ECU rev2", saved.Tables("TabCan").Rows(0)("Descrizione"))
    End Sub

    Private Shared Function Folders_Data() As String
        Return LandaVik.Folders.GET_Directory_Data_ECT("DEVICE")
    End Function
End Class
