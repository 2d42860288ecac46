Imports AppState
Imports App.Devices

' The display controls besides the measure box: LED, gauge, memory address and dump, text,
' picture button and bit flags, each control's sampling.
<Collection("Displays")>
Public Class ControlKindTests

    ''' <summary>Confirms, in the channel dialog the program shows next, the device selected at its start.</summary>
    Private Shared Sub PickDevice()
        DialogDriver.WhenShown(Function(x) x.Name = "ListaDevice" AndAlso x.Visible AndAlso CType(x, DataGridView).SelectedRows.Count > 0,
                  Sub(x) DialogDriver.AllControls(x.FindForm()).OfType(Of Button).First(Function(b) b.Name = "SelectB").PerformClick())
    End Sub

    Private Shared Function Shown(w As Integer, c As VallaLin.CtrlWinClass) As Control
        Dim found As Boolean, ctl As New Control
        DisplayState.DisplayForms(w).TryGetControl(c.MyKeyInCollection, found, ctl)
        Return ctl
    End Function

    <Fact>
    Public Sub LedGaugeMemoryAndTextAddedInTheEditorShowTheEcuWhenTheDisplayOpensAgain()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("KINDS", 1234UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' the memory address needs the interface's mail right, the dump its export right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            ' from the context menu: a LED and a gauge of rpm, a memory address and a dump of ENGINE, a text
            DisplaySession.PickChannel("rpm")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_LED")
            DisplaySession.PickChannel("rpm")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_GAUGE")
            PickDevice()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEMORYADDRESS")
            PickDevice()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEMORYDUMP")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_TEXT")
            ' as set in their properties: the LED lights above 1000, the memory controls read 2 bytes at 0x20000
            For Each c In DisplayState.ControlCache(w).Values
                If c.tipo = MelriZa.CtrlTypeEnum._LED Then c.LedLimMinIng = 0 : c.LedLimMaxIng = 1000
                If c.tipo = MelriZa.CtrlTypeEnum._MEMRD OrElse c.tipo = MelriZa.CtrlTypeEnum._DUMPMEM Then
                    c.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).SetAddress(&H20000)
                    c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 2
                End If
            Next
            window.ExecuteMenuCommand("WINEDITOR_POPUP_SAVE")
            CType(window.ChildForm, Form).Close()
            DisplaySession.Pump(500)
            ' opened again from its file (the gauge's row holds every column its reader reads)
            Dim back = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(Path.Combine(DisplaySession.Data, "USER", "KINDS.WDBX"))
            Dim controls = DisplayState.ControlCache(back).Values
            Dim one = Function(kind As Short) controls.Single(Function(c) c.tipo = kind)
            Dim led = one(MelriZa.CtrlTypeEnum._LED), gauge = one(MelriZa.CtrlTypeEnum._GAUGE)
            Dim memory = one(MelriZa.CtrlTypeEnum._MEMRD), dump = one(MelriZa.CtrlTypeEnum._DUMPMEM)
            Assert.Equal("TEXT", one(MelriZa.CtrlTypeEnum._TEXT).CustomTitle)
            Assert.Equal("0x20000", memory.CustomTitle)
            ' the gauge's text and needle
            Dim gaugeText = Function() CType(Shown(back, gauge), ControlTypes.IGaugeControl).MyGauge_ValueText &
                                "/" & DialogDriver.AllControls(Shown(back, gauge)).OfType(Of DevComponents.Instrumentation.GaugeControl).Single().GetPointerValue("MyValuePointer")
            Dim dumpText = Function() CStr(CType(Shown(back, dump), MelriZa.Controllo_tipo_memorydump).MyDump.Rows(0).Cells(0).Value)
            Dim live = Function(text As String, lit As Boolean) led.LedCondition = lit AndAlso gaugeText() = text & "/" & text AndAlso DisplayState.DisplayForms(back).GetValueText(memory) = text
            ' the gauge's scale spans the channel's limits
            Dim scale = DialogDriver.AllControls(Shown(back, gauge)).OfType(Of DevComponents.Instrumentation.GaugeControl).Single().CircularScales(0)
            Assert.Equal({0.0, 65535.0}, {scale.MinValue, scale.MaxValue})
            Assert.True(DisplaySession.PumpUntil(Function() live("1234", True), 15000), $"{led.LedCondition} {gaugeText()} {DisplayState.DisplayForms(back).GetValueText(memory)}")
            ' the dump shows the bytes as the ECU holds them (LSB first)
            Assert.StartsWith("D204", dumpText().Replace(" ", ""))
            DisplaySession.WriteEcu(&H20000UL, 500UL, 2)
            Assert.True(DisplaySession.PumpUntil(Function() live("500", False), 15000), $"{led.LedCondition} {gaugeText()} {DisplayState.DisplayForms(back).GetValueText(memory)}")
            Assert.StartsWith("F401", dumpText().Replace(" ", ""))
            ' a value typed into the memory address's editor is written at its address
            DisplayState.DisplayForms(back).EditMeasureValue(memory)
            Dim editor = DisplayState.DisplayForms(back).ValueWriters(memory.MyKeyInCollection).EditFreedomTextBox
            editor.Text = "777"
            DisplayState.DisplayForms(back).KeyAction_FormulaEditor(CStr(editor.Tag), 13, False)
            Assert.Equal(777UL, DisplaySession.ReadEcu(&H20000UL, 2))
            ' without the interface's rights the memory address shows no value
            DisplaySession.SetInterfaceRights(0)
            Assert.True(DisplaySession.PumpUntil(Function() DisplayState.DisplayForms(back).GetValueText(memory) = "#", 15000), DisplayState.DisplayForms(back).GetValueText(memory))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub PictureButtonAndBitFlagsWriteTheEcuAndFollowIt()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("COMMANDS", 0UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' sending a command needs the interface's mail right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            ' in its properties (edit mode, the box clicked, "Properties"): a button writing 5 (on) and 0 (off)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            Dim properties = Application.OpenForms.OfType(Of MelriZa.FrmProperties)().Single()
            Dim grid = DialogDriver.AllControls(properties).OfType(Of DataGridView).First(Function(g) g.Name = "CommandGrid")
            Dim type = Sub(row As Integer, text As String)
                           grid.CurrentCell = grid.Rows(row).Cells(0)
                           grid.BeginEdit(True)
                           grid.EditingControl.Text = text
                           grid.EndEdit()
                       End Sub
            ' the check box ticked
            grid.CurrentCell = grid.Rows(0).Cells(0)
            grid.Rows(0).Cells(0).Value = True
            type(1, "5")
            type(2, "0")
            grid.CurrentCell = grid.Rows(3).Cells(0)
            DialogDriver.AllControls(properties).OfType(Of MenuStrip).Single().Items.Cast(Of ToolStripItem).Single(Function(i) i.Name = "apply_command").PerformClick()
            properties.Close()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.True(rpm.CommandEnabled)
            ' (the box is read again once its properties are applied)
            DisplaySession.Pump(1000)
            Dim state = Function() CType(rpm.LastAssignedSwitchStatus, MelriZa.BitOperation)
            Dim seen = Function() $"{state()} {window.GetValueText(rpm)} {rpm.DatoHex_Originale}"
            ' the box shows its picture, in the off state the ECU's value gives
            Assert.True(DisplaySession.PumpUntil(Function() Shown(w, rpm).Controls.OfType(Of MelriZa.Controllo_Command).Any() AndAlso rpm.RisultatoUltimaLettura AndAlso state() = MelriZa.BitOperation.VOCE_OFF, 15000), seen())
            ' its picture clicked in the middle
            Dim press = Sub()
                            Dim picture = Shown(w, rpm).Controls.OfType(Of MelriZa.Controllo_Command).Single()
                            window.OnCommandImageMouseDown(picture, New MouseEventArgs(MouseButtons.Left, 1, picture.Width \ 2, picture.Height \ 2, 0))
                        End Sub
            press()
            Assert.Equal(5UL, DisplaySession.ReadEcu(&H20000UL, 2))
            Assert.True(DisplaySession.PumpUntil(Function() state() = MelriZa.BitOperation.VOCE_ON, 15000), seen())
            press()
            Assert.Equal(0UL, DisplaySession.ReadEcu(&H20000UL, 2))
            ' bit flags 0 and 3 (the box's bit sequence in its properties): set together, cleared together, the other bits kept
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            properties = MdiController.PropertiesForm
            grid = DialogDriver.AllControls(properties).OfType(Of DataGridView).First(Function(g) g.Name = "ScalingGrid")
            type(0, "0,3")
            DialogDriver.AllControls(properties).OfType(Of MenuStrip).Single().Items.Cast(Of ToolStripItem).Single(Function(i) i.Name = "apply_command").PerformClick()
            properties.Close()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.Equal("0,3", rpm.BitSequence)
            DisplaySession.WriteEcu(&H20000UL, &H110UL, 2)
            Assert.True(DisplaySession.PumpUntil(Function() rpm.DatoHex_Originale = "0110" AndAlso state() = MelriZa.BitOperation.VOCE_OFF, 15000), seen())
            press()
            Assert.Equal(&H119UL, DisplaySession.ReadEcu(&H20000UL, 2))
            ' the box shows the two flags (bit 0 first)
            Assert.True(DisplaySession.PumpUntil(Function() state() = MelriZa.BitOperation.VOCE_ON AndAlso window.GetValueText(rpm) = "3", 15000), seen())
            press()
            Assert.Equal(&H110UL, DisplaySession.ReadEcu(&H20000UL, 2))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub SamplingSetToDisabledStopsTheControlsReadingUntilItIsSetAgain()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SAMPLED", 100UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "100", 15000), window.GetValueText(rpm))
        ' the selected box's sampling, chosen in the dialog of the context menu's sampling item
        Dim label As String = Nothing
        Dim choose = Sub(kind As String)
                         DialogDriver.WhenShown(Function(c) c.Name = kind AndAlso c.Visible,
                                                Sub(c)
                                                    label = c.Text
                                                    CType(c, RadioButton).Checked = True
                                                    DialogDriver.AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "OK_Button").PerformClick()
                                                End Sub)
                         window.ExecuteMenuCommand("WINEDITOR_POPUP_SAMPLINGHANDLING")
                     End Sub
        window.SelectControl(rpm, True)
        choose("disabled")
        Assert.Equal("Disabled", label)
        Assert.Equal(LandaVik.LorneNex.SamplingTypes.Disabled, rpm.SamplingType)
        DisplaySession.WriteEcu(&H20000UL, 200UL, 2)
        DisplaySession.Pump(3000)
        Assert.Equal("100", window.GetValueText(rpm))
        choose("maxspeed")
        Assert.Equal(LandaVik.LorneNex.SamplingTypes.MaxSpeed, rpm.SamplingType)
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "200", 15000), window.GetValueText(rpm))
    End Sub

    <Fact>
    Public Sub CalibrationValueShowsTheEcusValueAndWritesOneTypedIntoIt()
        ' ENGINE's addresses are known once a window shows one of its channels
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        DisplaySession.OpenRpmDisplay("CALRPM", 0UL, rpm)
        ' IDLE_SPEED: 2 bytes from the start of calibration T (4000)
        DisplaySession.WriteEcu(4000UL, 800UL, 2)
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("CALVALUE"))
        Dim window = DisplayState.DisplayForms(w)
        DisplaySession.PickChannel("IDLE_SPEED")
        window.ExecuteMenuCommand("WINEDITOR_POPUP_CALIBRATIONVALUE")
        Dim idle = DisplayState.ControlCache(w).Values.Single()
        Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(idle) = "800", 15000), window.GetValueText(idle))
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            window.EditMeasureValue(idle)
            Dim editor = window.ValueWriters(idle.MyKeyInCollection).EditFreedomTextBox
            editor.Text = "900"
            window.KeyAction_FormulaEditor(CStr(editor.Tag), 13, False)
            Assert.Equal(900UL, DisplaySession.ReadEcu(4000UL, 2))
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(idle) = "900", 15000), window.GetValueText(idle))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub SliderMovedOnScreenWhileF4IsOnWritesTheEcu()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SLIDER", 800UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        DisplaySession.PickChannel("rpm")
        window.ExecuteMenuCommand("WINEDITOR_POPUP_POT")
        Dim slider = DisplayState.ControlCache(w).Values.Single(Function(c) c.tipo = MelriZa.CtrlTypeEnum._POT)
        Dim pointer = CType(Shown(w, slider), MelriZa.Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(Access.PotentiometerCalibrationModule.DisplayMode)
        ' F4 off: the slider follows the ECU and can't be moved
        Assert.True(DisplaySession.PumpUntil(Function() pointer.Value = 800, 15000), pointer.Value.ToString())
        Assert.False(pointer.AllowUserChange)
        Try
            ' F4 on: moved to 2000, the value is written
            BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            Assert.True(DisplaySession.PumpUntil(Function() pointer.AllowUserChange, 5000))
            pointer.Value = 2000
            Assert.True(DisplaySession.PumpUntil(Function() DisplaySession.ReadEcu(&H20000UL, 2) = 2000UL, 15000))
            Assert.True(DisplaySession.PumpUntil(Function() rpm.Valore_ULONG_DaDevice = 2000UL, 15000))
        Finally
            If DeviceLink.DeviceLinkModule.LinkEnabled Then BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
        End Try
    End Sub

    <Fact>
    Public Sub SliderSideGridOfAMapWithTwoLoadRowsMarksTheCellOfTheLiveLoad()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("SIDEGRID", 800UL, rpm)
        DisplaySession.PickChannel("rpm")
        DisplayState.DisplayForms(w).ExecuteMenuCommand("WINEDITOR_POPUP_POT")
        Dim slider = DisplayState.ControlCache(w).Values.Single(Function(c) c.tipo = MelriZa.CtrlTypeEnum._POT)
        Dim pot = CType(Shown(w, slider), MelriZa.Controllo_tipo_potenziometro)
        ' its side grid as the slider's map lays it out (FUEL_MAP: rpm 10, 20, 30 by load 40, 50), shown
        slider.StoreMapVisibility = True
        Dim grid = pot.MySideGrid
        grid.Rows.Clear()
        grid.Columns.Clear()
        For Each r In {"10", "20", "30"}
            grid.Columns.Add(r, r)
        Next
        grid.Rows.Add(2)
        grid.Rows(0).HeaderCell.Value = "40"
        grid.Rows(1).HeaderCell.Value = "50"
        ' the axes' channels at rpm 20, load 50: the marked cell (the one a store corrects) is row load 50, column rpm 20
        Access.PotentiometerCalibrationModule.HighlightNearestCell(slider, pot, grid, CShort(w), 20.0, 50.0)
        Assert.Equal({1, 1}, {pot.UltimaRigaModificata, pot.UltimaColonnaModificata})
    End Sub

    <Fact>
    Public Sub PropertiesOfAMemoryAddressOpenWithItsAddressAndApplyIt()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("PROPS", 1234UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' editing needs the manager right, the memory address the mail right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            PickDevice()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_MEMORYADDRESS")
            Dim memory = DisplayState.ControlCache(w).Values.Single(Function(c) c.tipo = MelriZa.CtrlTypeEnum._MEMRD)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            window.HandleControlClick(memory)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            Dim properties = Application.OpenForms.OfType(Of MelriZa.FrmProperties)().Single()
            Dim grid = DialogDriver.AllControls(properties).OfType(Of DataGridView).First(Function(g) g.Name = "MainSettingsGrid")
            ' the address and the size typed into their rows
            Assert.Equal("0x0", CStr(grid.Rows(3).Cells(0).Value))
            Dim type = Sub(row As Integer, text As String)
                           grid.CurrentCell = grid.Rows(row).Cells(0)
                           grid.BeginEdit(True)
                           grid.EditingControl.Text = text
                           grid.EndEdit()
                       End Sub
            type(3, "0x20000")
            type(4, "2")
            grid.CurrentCell = grid.Rows(0).Cells(0)
            DialogDriver.AllControls(properties).OfType(Of MenuStrip).Single().Items.Cast(Of ToolStripItem).Single(Function(i) i.Name = "apply_command").PerformClick()
            Assert.Equal(&H20000UL, memory.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue)
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(memory) = "1234", 15000), window.GetValueText(memory))
            properties.Close()
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub LedLimitsSetInItsPropertiesLightItOutsideThem()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("LEDPROPS", 1234UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' editing needs the interface's manager right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            DisplaySession.PickChannel("rpm")
            window.ExecuteMenuCommand("WINEDITOR_POPUP_LED")
            Dim led = DisplayState.ControlCache(w).Values.Single(Function(c) c.tipo = MelriZa.CtrlTypeEnum._LED)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            led.LedLimMinIng = 100
            led.LedLimMaxIng = 900
            window.HandleControlClick(led)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            ' (the dialog the program opened: an applied one is hidden and may stay among the open forms)
            Dim properties = MdiController.PropertiesForm
            Dim grid = DialogDriver.AllControls(properties).OfType(Of DataGridView).First(Function(g) g.Name = "LedGrid")
            ' the dialog shows the limits the LED has
            Assert.Equal({"100", "900"}, {CStr(grid.Rows(3).Cells(0).Value), CStr(grid.Rows(5).Cells(0).Value)})
            Dim type = Sub(row As Integer, text As String)
                           grid.CurrentCell = grid.Rows(row).Cells(0)
                           grid.BeginEdit(True)
                           grid.EditingControl.Text = text
                           grid.EndEdit()
                       End Sub
            ' lit outside 0 .. 1000 (the rows read as the language file names them)
            Assert.Equal("Lit", CStr(grid.Rows(1).HeaderCell.Value))
            type(1, "outside minimum and maximum")
            type(3, "0")
            type(5, "1000")
            grid.CurrentCell = grid.Rows(2).Cells(0)
            DialogDriver.AllControls(properties).OfType(Of MenuStrip).Single().Items.Cast(Of ToolStripItem).Single(Function(i) i.Name = "apply_command").PerformClick()
            properties.Close()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            Assert.Equal({0.0, 1000.0}, {led.LedLimMinIng, led.LedLimMaxIng})
            Assert.True(DisplaySession.PumpUntil(Function() led.LedCondition, 15000))
            DisplaySession.WriteEcu(&H20000UL, 500UL, 2)
            Assert.True(DisplaySession.PumpUntil(Function() Not led.LedCondition, 15000))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub

    <Fact>
    Public Sub RepresentationChosenOnTheScalingTabIsAppliedByOk()
        Dim rpm As VallaLin.CtrlWinClass = Nothing
        Dim w = DisplaySession.OpenRpmDisplay("REPR", &HA5UL, rpm)
        Dim window = DisplayState.DisplayForms(w)
        ' editing needs the interface's manager right (granted by the test)
        DisplaySession.SetInterfaceRights(&HFF)
        Try
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            window.HandleControlClick(rpm)
            window.ExecuteMenuCommand("WINEDITOR_POPUP_PROPERTIES")
            Dim properties = MdiController.PropertiesForm
            ' the Scaling tab shown, Hexadecimal picked in the representation's list, ok pressed there
            DialogDriver.AllControls(properties).OfType(Of TabControl).Single().SelectedIndex = 1
            Dim grid = DialogDriver.AllControls(properties).OfType(Of DataGridView).First(Function(g) g.Name = "ScalingGrid")
            grid.Select()
            grid.CurrentCell = grid.Rows(10).Cells(0)
            grid.BeginEdit(True)
            CType(grid.EditingControl, ComboBox).SelectedIndex = 2
            DialogDriver.AllControls(properties).OfType(Of MenuStrip).Single().Items.Cast(Of ToolStripItem).Single(Function(i) i.Name = "apply_command").PerformClick()
            properties.Close()
            window.ExecuteMenuCommand("WINEDITOR_POPUP_ENABLE")
            ' (the 2-byte box shows its bytes as they lie)
            Assert.Equal(512, rpm.RepresentationAndControlType)
            Assert.True(DisplaySession.PumpUntil(Function() window.GetValueText(rpm) = "0xA500", 15000), window.GetValueText(rpm))
        Finally
            DisplaySession.SetInterfaceRights(0)
        End Try
    End Sub
End Class
