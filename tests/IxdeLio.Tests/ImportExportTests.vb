Imports System.Reflection
Imports DeviceCalibration

' Import of calibration data from another device (Values, Import), descriptors imported from
' .DES/.LDS/.CDS files and exported to CSV.
<Collection("Device editor")>
Public Class ImportExportTests

    ''' <summary>Answers the next message boxes in turn with the buttons named, noting their texts.</summary>
    Private Shared Sub AnswerMessages(shown As List(Of String), ParamArray buttons() As String)
        If buttons.Length = 0 Then Return
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm" AndAlso Not "answered".Equals(c.FindForm().Tag),
                               Sub(c)
                                   Dim box = c.FindForm()
                                   box.Tag = "answered"
                                   shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                   AnswerMessages(shown, buttons.Skip(1).ToArray())
                                   AllControls(box).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = buttons(0)).PerformClick()
                               End Sub)
    End Sub

    ''' <summary>Types the file into the next file dialog and opens (or saves) it; then does next.</summary>
    Private Shared Sub PickFile(file As String, Optional [next] As Action = Nothing)
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso (c.Text = "Open" OrElse c.Text = "Save") AndAlso c.FindForm().GetType().Name.Contains("Dialog") AndAlso Not "answered".Equals(c.FindForm().Tag),
                               Sub(button)
                                   Dim dialog = button.FindForm()
                                   dialog.Tag = "answered"
                                   ' the file name box (the other combo box holds the file types)
                                   AllControls(dialog).Last(Function(k) k.GetType() Is GetType(ComboBox)).Text = file
                                   [next]?.Invoke()
                                   CType(button, Button).PerformClick()
                               End Sub)
    End Sub

    ''' <summary>The editor on the device, its window as on screen after its Load ran at the start (the
    ''' import hides and shows it again: shown here, Mono would run the Load, that is the start, once more).</summary>
    Private Shared Function LoadEditor(device As ECTDbClassLibrary.ECTDevice) As CanIdEditor.DeviceEditorForm
        Dim editor = FullDevice.LoadEditor(device)
        Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(editor), System.ComponentModel.EventHandlerList)
        Dim load = GetType(Form).GetField("LoadEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        events.RemoveHandler(load, events(load))
        Return editor
    End Function

    ''' <summary>The device ENGINE's layout written as another device's file (its ELF named), holding
    ''' values of the descriptor MAIN; the open device holds MAIN too.</summary>
    Private Shared Function OtherDevice(device As ECTDbClassLibrary.ECTDevice, Optional change As Action(Of DataSet) = Nothing) As String
        Dim other = device.DeviceDataSet.Copy()
        other.Tables("ELFData").Rows(0)("ELFName") = "engine.elf"
        For Each name In {"IDLE_SPEED", "MAX_SPEED"}
            Dim value = other.Tables("CalibrationValues").NewRow()
            For Each c As DataColumn In value.Table.Columns
                If c.DataType Is GetType(String) Then value(c) = ""
            Next
            value("FactoryName") = name : value("CalibrationTypeID") = "MAIN" : value("NByte") = 2
            other.Tables("CalibrationValues").Rows.Add(value)
        Next
        change?.Invoke(other)
        Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "OTHER.XML")
        other.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    <Fact>
    Public Sub ValuesOfTheDescriptorAreImportedFromAnotherDevice()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        device.CategoriaDesAttivo = LandaVik.LorneNex.SoftwareCategory.DES
        Dim file = OtherDevice(device)
        ' MAX_SPEED is there already
        Dim own = device.DeviceDataSet.Tables("CalibrationValues").NewRow()
        own("FactoryName") = "MAX_SPEED" : own("CalibrationTypeID") = "MAIN" : own("NByte") = 4
        device.DeviceDataSet.Tables("CalibrationValues").Rows.Add(own)
        ' message 65 answered No: only the values are imported
        Dim shown As New List(Of String)
        PickFile(file, Sub() AnswerMessages(shown, "No"))
        DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_CompleteWithDevice.PerformClick()
        FullDevice.CloseEditor(editor)
        Assert.Equal({"Import the linked items too (Yes) or only the chosen table (No)?"}, shown)
        Dim values = device.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'")
        Assert.Equal({"IDLE_SPEED", "MAX_SPEED"}, values.Select(Function(r) CStr(r("FactoryName"))).OrderBy(Function(n) n).ToArray())
        Assert.Equal(4, CInt(values.Single(Function(r) CStr(r("FactoryName")) = "MAX_SPEED")("NByte")))
    End Sub

    ''' <summary>Cancels the next file dialog.</summary>
    Private Shared Sub CancelFileDialog()
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "Cancel" AndAlso c.FindForm().GetType().Name.Contains("Dialog") AndAlso Not "answered".Equals(c.FindForm().Tag),
                               Sub(c) CType(c, Button).PerformClick())
    End Sub

    ' a file the import refuses gets its message, then the file is asked again (here cancelled)
    <Theory>
    <InlineData("no table", "The table does not exist in the file.")>
    <InlineData("no ELF", "The file names no ELF file.")>
    <InlineData("limits", "The file holds calibration limits and cannot be imported.")>
    <InlineData("other category", "The file holds no descriptor of the active descriptor's category.")>
    Public Sub RefusedFileGetsItsMessage(fault As String, message As String)
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        device.CategoriaDesAttivo = LandaVik.LorneNex.SoftwareCategory.DES
        Dim file = OtherDevice(device, Sub(other)
                                           Select Case fault
                                               Case "no table" : other.Tables.Remove("CalibrationValues")
                                               Case "no ELF" : other.Tables("ELFData").Rows(0)("ELFName") = ""
                                               Case "limits" : other.Tables("CalibrationLimits").Rows.Add(other.Tables("CalibrationLimits").NewRow())
                                               Case "other category" : other.Tables("CalibrationTypes").Rows(0)("Category") = LandaVik.LorneNex.SoftwareCategory.LDS
                                           End Select
                                       End Sub)
        Dim before = device.DeviceDataSet.Tables("CalibrationValues").Rows.Count
        Dim shown As New List(Of String)
        PickFile(file, Sub()
                           AnswerMessages(shown, "OK")
                           If fault <> "other category" Then CancelFileDialog()
                       End Sub)
        Assert.False(CalibrationImporter.ImportCalibrationFile("CalibrationValues"))
        FullDevice.CloseEditor(editor)
        Assert.Equal({message}, shown)
        Assert.Equal(before, device.DeviceDataSet.Tables("CalibrationValues").Rows.Count)
    End Sub
End Class
