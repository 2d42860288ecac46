' Import A2L (Descriptors, Import A2L): the measurements of an A2L file become channels, its values
' calibration objects of the active descriptor.
<Collection("Device editor")>
Public Class A2lImportTests

    ''' <summary>
    ''' A minimal A2L: a RAT_FUNC with coefficients 0 1 0 0 0 1, the identity, one unsigned-word
    ''' record layout, the one-byte measurement oil_temp and the VALUE characteristic IDLE_SPEED at
    ''' 0x20000; doubled quotes are Visual Basic's escape, so """" is an empty A2L string.
    ''' </summary>
    Private Const A2l As String = "ASAP2_VERSION 1 61
/begin PROJECT P """"
 /begin MODULE M """"
  /begin COMPU_METHOD CM_SPEED """" RAT_FUNC ""%6.1"" ""rpm"" COEFFS 0 1 0 0 0 1 /end COMPU_METHOD
  /begin RECORD_LAYOUT RL_UWORD FNC_VALUES 1 UWORD COLUMN_DIR DIRECT /end RECORD_LAYOUT
  /begin MEASUREMENT oil_temp ""Oil temperature"" UBYTE CM_SPEED 0 0 0 255 ECU_ADDRESS 0x10004 /end MEASUREMENT
  /begin CHARACTERISTIC IDLE_SPEED ""Idle speed"" VALUE 0x20000 RL_UWORD 0 CM_SPEED 0 2000 /end CHARACTERISTIC
 /end MODULE
/end PROJECT
"

    ''' <summary>
    ''' Writes the text as ENGINE.A2L in the device data folder, imports it into the open device's
    ''' database and returns the counter the import filled; callers open the device, the editor and
    ''' a descriptor first.
    ''' </summary>
    Private Shared Function Import(Optional text As String = A2l) As DeviceCalibration.CalibrationImporter.ImportCounter
        Dim file = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.A2L")
        IO.File.WriteAllText(file, text)
        Dim counter As New DeviceCalibration.CalibrationImporter.ImportCounter()
        IxdeLio.ASAP2Import.ImportA2lToDatabase(New Text.StringBuilder, file, True, True, False, counter)
        Return counter
    End Function

    <Fact>
    Public Sub MeasurementsAndValuesBecomeChannelsAndCalibrationValues()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        Dim counter = Import()
        ' Single() also proves the import made exactly one channel of that name.
        Dim channel = device.DeviceDataSet.Tables("Channels").Select("FactoryName = 'oil_temp'").Single()
        ' the address comes from the ELF (validation), the A2L gives the size, unit and texts
        Assert.Equal(1, CInt(channel("NByte")))
        Assert.Equal("rpm", channel("Unit"))
        Assert.Equal("Oil temperature", channel("DescL0"))
        Dim value = device.DeviceDataSet.Tables("CalibrationValues").Select("FactoryName = 'IDLE_SPEED'").Single()
        ' The characteristic lands in the descriptor created last, with the 2 bytes of the UWORD
        ' record layout.
        Assert.Equal("MAIN", value("CalibrationTypeID"))
        Assert.Equal(2, CInt(value("NByte")))
        ' Only the measurement is counted as a channel.
        Assert.Equal(1, counter.ChannelCount)
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub AValueTheFileMarksAsAChannelKeepsItsByteCount()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        ' The IF_DATA block inserted inside IDLE_SPEED marks it as a measurement value, so it also
        ' becomes a channel.
        Import(A2l.Replace("0 CM_SPEED 0 2000 /end", "0 CM_SPEED 0 2000 /begin IF_DATA TELLARO 1 MEASUREMENT_VALUE IDLE_SPEED /end IF_DATA /end"))
        ' an unsigned word: 2 bytes, not a float of 0 bytes
        Dim channel = device.DeviceDataSet.Tables("Channels").Select("FactoryName = 'IDLE_SPEED'").Single()
        Assert.Equal(2, CInt(channel("NByte")))
        Assert.Equal(2, CInt(channel("NByteSingleValue")))
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub ValuesADescriptorHoldsAreRefusedOnlyForIt()
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        Import()
        ' again into the same descriptor: the value it holds is refused
        Import()
        ' Single() shows the second import added no copy.
        Assert.Single(device.DeviceDataSet.Tables("CalibrationValues").Select("FactoryName = 'IDLE_SPEED'"))
        ' into another descriptor: the channel is the device's, the value that descriptor's own
        FullDevice.NewDescriptor(device, "LEARN")
        ' oil_temp is already a channel, so this import counts none.
        Assert.Equal(0, Import().ChannelCount)
        ' IDLE_SPEED now has one row per descriptor, sorted before comparing.
        Assert.Equal({"LEARN", "MAIN"}, device.DeviceDataSet.Tables("CalibrationValues").Select("FactoryName = 'IDLE_SPEED'").Select(Function(r) CStr(r("CalibrationTypeID"))).OrderBy(Function(t) t).ToArray())
        FullDevice.CloseEditor(editor)
    End Sub

    <Fact>
    Public Sub ElfChosenElsewhereIsBoundFromTheDeviceAndTheDescriptorsImportTakesItsValues()
        Using form = EditorForm.Open()
            form.ExpertMode.PerformClick()
            ' the ELF chosen outside the device's folder is the one the device reads from then on
            ElfBindingTests.BindElf(form, Path.Combine(Path.GetTempPath(), "elf" & Guid.NewGuid().ToString("N")))
            Dim devices = LandaVik.Folders.GET_Directory_Data_ECT("DEVICE")
            ' The ELF now sits under ENGINE.DEV\ELF as ENGINE_FW.ELF.
            Assert.True(IO.File.Exists(Path.Combine(devices, "ENGINE.DEV", "ELF", "ENGINE_FW.ELF")))
            FullDevice.NewDescriptor(DeviceContext.ActiveDevice.CurrentDevice, "MAIN")
            Dim a2lFile = Path.Combine(devices, "ENGINE.A2L")
            ' The renamed objects take names the ELF holds, so their addresses can be found there.
            IO.File.WriteAllText(a2lFile, A2l.Replace("oil_temp", "engine.temp").Replace("IDLE_SPEED", "engine.rpm"))
            ' Import from A2L: the file chosen, then message 57 answered Yes (the names looked up in the ELF)
            DialogDriver.WhenShown(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "" AndAlso c.FindForm() IsNot form AndAlso c.FindForm().GetType().Name.Contains("Dialog"),
                                   Sub(c)
                                       ' The file dialog's empty combo box takes the path; the Yes
                                       ' handler is registered before Open is pressed, so it is
                                       ' waiting when the message box appears.
                                       c.Text = a2lFile
                                       DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.Text = "Yes" AndAlso b.FindForm().GetType().Name = "MessageBoxForm", Sub(b) CType(b, Button).PerformClick())
                                       AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                   End Sub)
            Assert.True(DeviceEditorControlRegistry.ControlRegistry.GetTypes().ImportaA2L.Available)
            ' Clicking runs the whole dialog chain set up above.
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().ImportaA2L.PerformClick()
            Dim value = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("FactoryName = 'engine.rpm'").Single()
            ' The imported value belongs to MAIN, the descriptor made active.
            Assert.Equal("MAIN", value("CalibrationTypeID"))
        End Using
    End Sub
End Class
