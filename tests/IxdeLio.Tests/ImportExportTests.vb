Imports System.Reflection
Imports DeviceCalibration

' Import of calibration data from another device (Values, Import), descriptors imported from
' .DES/.LDS/.CDS files and exported to CSV, the HTML export's stylesheet checks.
<Collection("Device editor")>
Public Class ImportExportTests

    ''' <summary>Answers the next message boxes in turn with the buttons named, noting their texts.</summary>
    Friend Shared Sub AnswerMessages(shown As List(Of String), ParamArray buttons() As String)
        If buttons.Length = 0 Then Return
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm" AndAlso Not "answered".Equals(c.FindForm().Tag),
                               Sub(c)
                                   Dim box = c.FindForm()
                                   box.Tag = "answered"
                                   shown.Add(DialogDriver.MessageText(box))
                                   AnswerMessages(shown, buttons.Skip(1).ToArray())
                                   AllControls(box).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = buttons(0)).PerformClick()
                               End Sub)
    End Sub

    ''' <summary>Types the file into the next file dialog and opens (or saves) it; then does next.</summary>
    Friend Shared Sub PickFile(file As String, Optional [next] As Action = Nothing)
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

    ''' <summary>The editor on the device, its Load taken as run at the start: the import hides the window and
    ''' shows it again, and a window never shown would run its Load (the whole start) there.</summary>
    Friend Shared Function LoadEditor(device As ECTDbClassLibrary.ECTDevice) As CanIdEditor.DeviceEditorForm
        Dim editor = FullDevice.LoadEditor(device)
        TakeOffLoad(editor)
        Return editor
    End Function

    Private Shared Sub TakeOffLoad(editor As Form)
        Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(editor), System.ComponentModel.EventHandlerList)
        Dim load = GetType(Form).GetField("LoadEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        events.RemoveHandler(load, events(load))
    End Sub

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
        ' message 65 answered No: only the values are imported (the button shows on ELF devices; the import itself
        ' asks about the ELF only there)
        Dim shown As New List(Of String)
        PickFile(file, Sub() AnswerMessages(shown, "No"))
        DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_CompleteWithDevice.PerformClick()
        FullDevice.CloseEditor(editor)
        Assert.Equal({"Import all the calibration lists of the file (values, curves, maps, cuboids and shared axes) (Yes) or only the chosen one (No)?"}, shown)
        Dim values = device.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'")
        Assert.Equal({"IDLE_SPEED", "MAX_SPEED"}, values.Select(Function(r) CStr(r("FactoryName"))).OrderBy(Function(n) n).ToArray())
        Assert.Equal(4, CInt(values.Single(Function(r) CStr(r("FactoryName")) = "MAX_SPEED")("NByte")))
    End Sub

    ' imported into an ELF-bound device, shown on its Values tab, then saved (the ELF's question answered No: it is
    ' not loaded again); the grid paints the new rows while their table turns case-sensitive (the render's check)
    <Fact>
    Public Sub ValuesImportedIntoAnElfDeviceAreSaved()
        Dim faults As New List(Of Exception)
        Dim onFault As Threading.ThreadExceptionEventHandler = Sub(o, e) faults.Add(e.Exception)
        AddHandler Application.ThreadException, onFault
        Try
            Using form = EditorForm.Open()
                form.ExpertMode.PerformClick()
                ElfBindingTests.BindElf(form)
                Dim device = DeviceContext.ActiveDevice.CurrentDevice
                FullDevice.NewDescriptor(device, "MAIN")
                device.CategoriaDesAttivo = LandaVik.LorneNex.SoftwareCategory.DES
                ' the descriptor at the ELF's table, as the symbol picked for it in the Descriptors tab
                Dim main = device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'MAIN'").Single()
                main("Address") = "0x0040401C" : main("FactoryName") = "table[0]"
                CalibrationImporter.InitializeDeviceEditor()
                TakeOffLoad(form)
                form.MainTabs.SelectedTab = form.TabPageCalibrations
                form.TabCalibrationsObjects.SelectedTab = form.TabPageCalibrationValues
                PickFile(OtherDevice(device), Sub() AnswerMessages(New List(Of String), "No", "No"))
                DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Pulsante_CompleteWithDevice.PerformClick()
                Application.DoEvents()
                form.salvaToolStripMenuItem.PerformClick()
            End Using
        Finally
            RemoveHandler Application.ThreadException, onFault
        End Try
        Assert.Empty(faults)
        Dim saved As New DataSet
        saved.ReadXml(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.ENGINE_FW.XML"))
        Assert.Equal({"IDLE_SPEED", "MAX_SPEED"}, saved.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'").Select(Function(r) CStr(r("FactoryName"))).OrderBy(Function(n) n).ToArray())
    End Sub

    ''' <summary>Cancels the next file dialog.</summary>
    Friend Shared Sub CancelFileDialog()
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text = "Cancel" AndAlso c.FindForm().GetType().Name.Contains("Dialog") AndAlso Not "answered".Equals(c.FindForm().Tag),
                               Sub(c) CType(c, Button).PerformClick())
    End Sub

    ' a file the import refuses gets its message, then the file is asked again (here cancelled)
    <Theory>
    <InlineData("no table", "The table does not exist in the file.")>
    <InlineData("no ELF", "The file names no ELF file.")>
    <InlineData("limits", "The file holds calibration limits and cannot be imported.")>
    <InlineData("other category", "The file holds no descriptor of the active descriptor's category.")>
    <InlineData("no ELF row", "The file names no ELF file.")>
    <InlineData("no descriptors", "The file holds no descriptor of the active descriptor's category.")>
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
                                               Case "no ELF row" : other.Tables("ELFData").Rows.Clear()
                                               Case "no descriptors" : other.Tables.Remove("CalibrationTypes")
                                           End Select
                                       End Sub)
        Dim before = device.DeviceDataSet.Tables("CalibrationValues").Rows.Count
        Dim shown As New List(Of String)
        PickFile(file, Sub()
                           AnswerMessages(shown, "OK")
                           If fault <> "other category" AndAlso fault <> "no descriptors" Then CancelFileDialog()
                       End Sub)
        Assert.False(CalibrationImporter.ImportCalibrationFile("CalibrationValues"))
        FullDevice.CloseEditor(editor)
        Assert.Equal({message}, shown)
        Assert.Equal(before, device.DeviceDataSet.Tables("CalibrationValues").Rows.Count)
    End Sub

    ''' <summary>A descriptor file: the group Engine, the value IDLE_SPEED (two bytes, rpm, 500..1500; its
    ''' description in both languages), written into the device's folder as name.ext.</summary>
    Private Shared Function DescriptorFile(name As String, Optional firstLine As String = "[GROUP] ""Engine""") As String
        Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), name)
        IO.File.WriteAllLines(file, {firstLine,
                                     " 1 Regime minimo [rpm]",
                                     " 1 Idle speed [rpm]",
                                     "@ IDLE                0 0 0 0 0",
                                     "@ IDLE_SPEED          2 1 0 0 1",
                                     "@ IDLE_LIMITS         0 500 1500 0 0",
                                     "@ NONE                0 0 0 0 0"})
        Return file
    End Function

    ''' <summary>Imports the descriptor file (Descriptors, Import), the names without prefix.</summary>
    Private Shared Sub ImportDescriptor(file As String)
        PickFile(file, Sub() EditorForm.AnswerInputBoxes(""))
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().ImportDescriptor.PerformClick()
    End Sub

    <Fact>
    Public Sub DescriptorIsImportedFromItsFile()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        Dim file = DescriptorFile("LEARN.LDS")
        ImportDescriptor(file)
        FullDevice.CloseEditor(editor)
        Dim ds = device.DeviceDataSet
        Dim type = ds.Tables("CalibrationTypes").Select("ID = 'LEARN'").Single()
        Assert.Equal(LandaVik.LorneNex.SoftwareCategory.LDS, CType(CInt(type("Category")), LandaVik.LorneNex.SoftwareCategory))
        Dim value = ds.Tables("CalibrationValues").Select("CalibrationTypeID = 'LEARN'").Single()
        Assert.Equal("IDLE_SPEED", value("FactoryName"))
        Assert.Equal("Regime minimo", value("DescL0"))
        Assert.Equal("Idle speed", value("DescL1"))
        Assert.Equal(2, CInt(value("NByte")))
        Assert.Equal("rpm", value("Var_Unit"))
        Assert.Equal("ENGINE", value("GroupID"))
        Assert.Single(ds.Tables("Groups").Select("ID = 'ENGINE'"))
    End Sub

    ' a device made by hand holds no curves, maps or cuboids: the editor's first opening makes their tables, which a
    ' descriptor imported then fills and the Curves, Maps and Cuboids tabs show
    <Fact>
    Public Sub CurvesMapsAndCuboidsAreImportedOnTheDevicesFirstOpening()
        Using form = EditorForm.Open(Sub(ds)
                                         For Each t In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
                                             ds.Tables.Remove(t)
                                         Next
                                     End Sub)
            Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "CALIB.DES")
            ' a curve of 4 breakpoints, a map of 3 x 3, a cuboid (a map with a third axis) of 2 x 2
            IO.File.WriteAllLines(file, {"[GROUP] ""Engine""",
                                         " 2 Curva minimo [rpm]", " 2 Idle curve [rpm]",
                                         "@ IDLE_CURVE          0 0 0 0 0", "@ IDLE_VAL            0 1 0 0 1", "@ IDLE_BP             4 1 0 0 1", "@ NONE                0 0 0 0 0",
                                         " 3 Mappa anticipo [deg]", " 3 Spark map [deg]",
                                         "@ SPARK_MAP           0 0 0 0 0", "@ SPARK_VAL           0 1 0 0 1", "@ SPARK_X             3 1 0 0 1", "@ SPARK_Y             3 1 0 0 1",
                                         " 3 Cuboide iniezione [ms]", " 3 Injection cuboid [ms]",
                                         "@ INJ_CUBE            1 1 0 0 1", "@ INJ_VAL             0 1 0 0 1", "@ INJ_X               2 1 0 0 1", "@ INJ_Y               2 1 0 0 1"})
            ImportDescriptor(file)
            Dim device = DeviceContext.ActiveDevice.CurrentDevice
            For Each t In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
                Assert.Single(device.DeviceDataSet.Tables(t).Select("CalibrationTypeID = 'CALIB'"))
            Next
            ' each tab on its object (a cuboid imported has no name)
            Dim shown = {DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain(), DeviceEditorControlRegistry.ControlRegistry.GetMapsMain(), DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain()}.Select(Function(c) CStr(CType(c.MyNavigator.BindingSource.Current, DataRowView)("FactoryName")))
            Assert.Equal({"IDLE_CURVE", "SPARK_MAP", ""}, shown.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub DescriptorIsExportedToCsv()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        Dim file = DescriptorFile("LEARN.LDS")
        ImportDescriptor(file)
        device.NomeDesAttivo = "LEARN"
        ' the CSV file, then the descriptor file its descriptions are read from
        Dim csv = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "LEARN.CSV")
        Dim shown As New List(Of String)
        PickFile(csv, Sub() PickFile(file, Sub() AnswerMessages(shown, "OK")))
        CalibrationImporter.ExportDescriptorToCsv()
        FullDevice.CloseEditor(editor)
        Assert.Equal({"Descriptor exported successfully."}, shown)
        ' offset, size, name, the descriptions (with the unit) in both languages, the names in both
        Assert.Equal({"0.0;2.0;IDLE_SPEED;Regime minimo [rpm];Idle speed [rpm];IDLE_SPEED;IDLE_SPEED"}, IO.File.ReadAllLines(csv))
    End Sub

    <Fact>
    Public Sub DescriptorNameInUseIsNotImportedAgain()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        Dim file = DescriptorFile("LEARN.LDS")
        ImportDescriptor(file)
        Dim shown As New List(Of String)
        PickFile(file, Sub() AnswerMessages(shown, "OK"))
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().ImportDescriptor.PerformClick()
        FullDevice.CloseEditor(editor)
        Assert.Equal({"The descriptor " & vbCrLf & "LEARN -> LEARN already exists."}, shown)
        Assert.Single(device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'LEARN'"))
        Assert.Single(device.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = 'LEARN'"))
    End Sub

    ' the CSV export refuses a file of several descriptors, and variables without a group (the file is not written)
    <Theory>
    <InlineData("[DESCRIPTOR] LEARN", "Descriptor is too complex.")>
    <InlineData("", "Variables without a description or a group:" & vbCrLf & "IDLE_SPEED" & vbCrLf, "Error during export.")>
    Public Sub RefusedCsvExportGetsItsMessage(firstLine As String, ParamArray messages() As String)
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = LoadEditor(device)
        ImportDescriptor(DescriptorFile("LEARN.LDS", If(firstLine.StartsWith("["), "[GROUP] ""Engine""", firstLine)))
        device.NomeDesAttivo = "LEARN"
        Dim csv = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "LEARN.CSV")
        Dim shown As New List(Of String)
        PickFile(csv, Sub() PickFile(DescriptorFile("OTHER.LDS", firstLine), Sub() AnswerMessages(shown, messages.Select(Function(m) "OK").ToArray())))
        CalibrationImporter.ExportDescriptorToCsv()
        FullDevice.CloseEditor(editor)
        Assert.Equal(messages, shown)
        Assert.False(IO.File.Exists(csv))
    End Sub

    ' the HTML export: a stylesheet that is not there leaves Export disabled, one that cannot be read gets message 76
    <Fact>
    Public Sub StylesheetMissingOrUnreadableIsNotUsed()
        EditorSession.OpenEngine()
        Dim folder = LandaVik.Folders.GET_Directory_Data_ECT("DEVICE")
        Dim output = Path.Combine(folder, "ENGINE.HTML")
        Using dialog As New Asap2ExportForms.ExportForm(DeviceEditorControlRegistry.ControlRegistry.DialogKind.HTML)
            IxdeLio.Generico.SharedVars.CurrentForm = dialog
            dialog.LABEL_OUTPPUTNAME.Text = output
            dialog.LABEL_SETTINGSFILE_NAME.Text = Path.Combine(folder, "missing.XSLT")
            Assert.False(dialog.COMMAND_Export.Enabled)
            Dim stylesheet = Path.Combine(folder, "device.XSLT")
            IO.File.WriteAllText(stylesheet, "<html/>")
            dialog.LABEL_SETTINGSFILE_NAME.Text = stylesheet
            Dim shown As New List(Of String)
            AnswerMessages(shown, "OK")
            dialog.ExportHtml()
            Assert.StartsWith("Error: ", Assert.Single(shown))
        End Using
        Assert.False(IO.File.Exists(output))
    End Sub
End Class
