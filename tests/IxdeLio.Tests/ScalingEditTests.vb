' Each test builds a scaling row that is never added to the table, with G1 1, O1 0, G2 0 and O2 1.
' It marks the device open and the scalings bound, and hands the row over through CurrentMode.Row
' before Inizializza. ShowDialog blocks, so the edits happen in a DialogDriver handler that fires
' when the OK button (_cmd_0) is shown. The assertions run after the dialog returns, on the same
' row the form edited.
Imports DeviceCalibration
Imports LightningChartLib.WinForms.Charting

' The scaling editor (Scalings tab, Edit): FrmScalingEdit works on the scaling handed over through
' CalibrationImporter.CurrentMode and draws the engineering value of every raw code.
<Collection("Device editor")>
Public Class ScalingEditTests

    <Fact>
    Public Sub EditedGainIsHandedBackAndDrawnOverEveryRawCode()
        Dim device = EditorSession.OpenEngine()
        Dim scaling = device.DeviceDataSet.Tables("CalibrationScalings").NewRow
        scaling("ID") = "S1" : scaling("Type") = 1 : scaling("G1") = 1.0 : scaling("O1") = 0.0 : scaling("G2") = 0.0 : scaling("O2") = 1.0
        ' as the Edit button hands it over, the device open and checked and the scalings bound
        device.TheDeviceDatabaseFileIsOpenAndChecked = True
        ' Both flags are set before the form is initialised, as the Edit button would leave them.
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound = True
        CalibrationImporter.CurrentMode.Row = scaling
        Using form As New IxdeLio.FrmScalingEdit
            form.Inizializza()
            DialogDriver.WhenShown(Function(c) c.Name = "_cmd_0",
                                   Sub(ok)
                                       ' G1 set to 2 in its box is what the OK click writes back
                                       ' to the row.
                                       CType(AllControls(ok.FindForm()).First(Function(c) c.Name = "SCALING_G1_DI"), NumericUpDown).Value = 2
                                       CType(ok, Button).PerformClick()
                                   End Sub)
            ' Blocks until the handler above clicks OK.
            form.ShowDialog()
            Assert.True(CalibrationImporter.CurrentMode.Confirmed)
            Assert.Equal(2.0, CDbl(CalibrationImporter.CurrentMode.Row("G1")))
            Dim points = AllControls(form).OfType(Of LightningChart)().Single().ViewXY.FreeformPointLineSeries(0).Points
            ' There is one point per one-byte raw code, 0 to 255. The last is 255 x gain 2 +
            ' offset 0 = 510.
            Assert.Equal(256, points.Length)
            Assert.Equal(510.0, points(255).Y)
        End Using
    End Sub

    <Fact>
    Public Sub SignedPreviewLimitsGiveTheGainAndEqualLimitsKeepTheFactors()
        Dim device = EditorSession.OpenEngine()
        Dim scaling = device.DeviceDataSet.Tables("CalibrationScalings").NewRow
        scaling("ID") = "S1" : scaling("Type") = 1 : scaling("G1") = 1.0 : scaling("O1") = 0.0 : scaling("G2") = 0.0 : scaling("O2") = 1.0
        device.TheDeviceDatabaseFileIsOpenAndChecked = True
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound = True
        CalibrationImporter.CurrentMode.Row = scaling
        Using form As New IxdeLio.FrmScalingEdit
            form.Inizializza()
            Dim gains As New List(Of Double)
            DialogDriver.WhenShown(Function(c) c.Name = "_cmd_0",
                                   Sub(ok)
                                       Dim f = ok.FindForm()
                                       Dim box = Function(name As String) AllControls(f).First(Function(c) c.Name = name)
                                       Dim enter = Sub(text As String, other As String)
                                                       box("ScalingPreviewMin").Text = text
                                                       box("ScalingPreviewMax").Text = other
                                                       ' Enter in the max box recomputes the gain from both
                                                       ' limits. Reading G1 right after records what each
                                                       ' pair gave.
                                                       GetType(IxdeLio.FrmScalingEdit).GetMethod("ScalingPreviewMax_KeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {box("ScalingPreviewMax"), New KeyEventArgs(Keys.Enter)})
                                                       gains.Add(CDbl(CalibrationImporter.CurrentMode.Row("G1")))
                                                   End Sub
                                       ' 1 byte signed: raw -128..127 shown as -256..254 is a gain of 2
                                       CType(box("ScalingPreviewBytesCombo"), ComboBox).SelectedIndex = 0
                                       CType(box("ScalingPreviewSigned"), CheckBox).Checked = True
                                       ' (254 - (-256)) / (127 - (-128)) = 510 / 255 = 2.
                                       enter("-256", "254")
                                       ' equal limits give no scale: the factors stay
                                       enter("5", "5")
                                       CType(ok, Button).PerformClick()
                                   End Sub)
            form.ShowDialog()
            ' The second gain is still 2: the equal limits left G1 as the first pair set it.
            Assert.Equal({2.0, 2.0}, gains)
            ' O2 keeps its starting 1 through both entries.
            Assert.Equal(1.0, CDbl(CalibrationImporter.CurrentMode.Row("O2")))
        End Using
    End Sub
End Class
