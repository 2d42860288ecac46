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

    Private Shared Function Folders_Data() As String
        Return LandaVik.Folders.GET_Directory_Data_ECT("DEVICE")
    End Function
End Class
