' The channel links map (Channels tab, Links): every channel the device's tables refer to, where it
' is referred to, and a new channel chosen for it written back on OK.
<Collection("Device editor")>
Public Class ChannelLinksTests

    <Fact>
    Public Sub ReferencesAreListedWithTheirPlacesAndMovedToTheChosenChannel()
        ' OpenEngine supplies the device; the test adds two references to it, one in a new
        ' TabDatalogger table and one in a CalibrationCurves row, so the map has something to
        ' list.
        Dim device = EditorSession.OpenEngine()
        Dim ds = device.DeviceDataSet
        ' Only the value written as *1 is expected in the map; the plain address 0x100 in the same
        ' row is not listed as a channel.
        With ds.Tables.Add("TabDatalogger")
            .Columns.Add("XA_LoggerRunAddress") : .Columns.Add("XA_DataBeginAddress")
            .Rows.Add("*1", "0x100")
        End With
        ' Every string column of the new curve row gets an empty string, so the only text the row
        ' carries is what the test sets next.
        Dim curve = ds.Tables("CalibrationCurves").NewRow()
        For Each c As DataColumn In curve.Table.Columns
            If c.DataType Is GetType(String) Then curve(c) = ""
        Next
        ' The reference is stored as the bare number 7, yet the map lists it as *7; on OK it comes
        ' back in the same bare form, 0.
        curve("FactoryName") = "IDLE_CURVE" : curve("Var_ReferenceChannel") = "7"
        ds.Tables("CalibrationCurves").Rows.Add(curve)
        ' the editor's window, whose state the map takes and whose tabs OK refreshes
        Using editor As New CanIdEditor.DeviceEditorForm
            ' Both globals point at the editor before ChannelLinksForm is constructed, so the map
            ' is built from this editor.
            IxdeLio.Generico.SharedVars.CurrentForm = editor
            DeviceEditorHost.EditorStartup.CurrentDescriptor = editor
            Dim shown As Dictionary(Of String, DataGridViewCell) = Nothing
            Using form As New ChannelLinksUi.ChannelLinksForm
                ' The handler is registered before ShowDialog and clicks OK itself, so ShowDialog
                ' returns only after the edit has been made.
                DialogDriver.WhenShown(Function(c) TypeOf c Is DataGridView,
                                       Sub(c)
                                           Dim grid = CType(c, DataGridView)
                                           ' ToDictionary keys the column-0 cells by channel text;
                                           ' a channel listed twice would throw here, so each
                                           ' channel is expected once.
                                           shown = grid.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) r.Cells(0))
                                           ' Column 1 holds the chosen channel: *7 is sent to *0.
                                           grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "*7").Cells(1).Value = "*0"
                                           CType(DialogDriver.AllControls(grid.FindForm()).First(Function(b) b.Name = "ok"), Button).PerformClick()
                                       End Sub)
                form.ShowDialog()
            End Using
            ' Exactly the two channels referred to are listed, sorted for the comparison.
            Assert.Equal({"*1", "*7"}, shown.Keys.OrderBy(Function(k) k).ToArray())
            ' The tooltip names the place: the table alone for the data logger, and the table plus
            ' the row's FactoryName for a curve.
            Assert.Equal("Data logger", shown("*1").ToolTipText)
            Assert.Equal("Curves, IDLE_CURVE", shown("*7").ToolTipText)
            ' a channel the device does not define is marked
            Assert.Equal(Drawing.Color.Orange, shown("*7").Style.BackColor)
            Assert.Equal("0", curve("Var_ReferenceChannel"))
            ' numbers and expressions stay legal values, a channel written *n only when the device has it
            Assert.True(device.IndirizzoLegale("e(4)", False, False, True))
            Assert.True(device.IndirizzoLegale("0x100"))
            Assert.False(device.IndirizzoLegale("*7"))
            ' *1 had no new channel chosen, so the logger row is left as it was.
            Assert.Equal("*1", ds.Tables("TabDatalogger").Rows(0)("XA_LoggerRunAddress"))
            ' Writing back on OK also marks the device as changed.
            Assert.True(device.LogicallyDeclaredChangeFlag)
        End Using
    End Sub

    <Fact>
    Public Sub ReportStructureRenamesOnlyTheChosenChannel()
        Dim device = EditorSession.OpenEngine()
        ' *1 is also the start of *12, which keeps its place
        device.DeviceDataSet.Tables("DeviceInformation").Rows(0)("ReportStructure") = "Report,v(*1),v(*12)"
        Using editor As New CanIdEditor.DeviceEditorForm
            IxdeLio.Generico.SharedVars.CurrentForm = editor
            DeviceEditorHost.EditorStartup.CurrentDescriptor = editor
            Using form As New ChannelLinksUi.ChannelLinksForm
                DialogDriver.WhenShown(Function(c) TypeOf c Is DataGridView,
                                       Sub(c)
                                           Dim grid = CType(c, DataGridView)
                                           ' Only *1 gets a new channel.
                                           grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "*1").Cells(1).Value = "*0"
                                           CType(DialogDriver.AllControls(grid.FindForm()).First(Function(b) b.Name = "ok"), Button).PerformClick()
                                       End Sub)
                form.ShowDialog()
            End Using
            ' v(*1) becomes v(*0), while the prefix, the commas and v(*12) are kept character for
            ' character.
            Assert.Equal("Report,v(*0),v(*12)", device.DeviceDataSet.Tables("DeviceInformation").Rows(0)("ReportStructure"))
        End Using
    End Sub
End Class
