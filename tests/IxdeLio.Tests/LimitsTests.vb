Imports DeviceEditorControlRegistry

' The Limits tab's "Delete all limits" (006's EliminaLimitiDescrittore): the limits of the active
' descriptor are worked out from a calibration file, listed (message 30), turned into plain values and deleted.
<Collection("Device editor")>
Public Class LimitsTests

    ''' <summary>The device with the descriptor MAIN of a .DES file holding the limit pair 13/23
    ''' (two-byte words in one 4-byte block), MAIN the active descriptor; and its table file.</summary>
    Private Shared Function DeviceWithLimits(ByRef tab As String) As CanIdEditor.DeviceEditorForm
        Dim device = FullDevice.OpenFullEngine()
        Dim editor = ImportExportTests.LoadEditor(device)
        Dim des = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "MAIN.DES")
        File.WriteAllLines(des, {"[GROUP] ""Engine""",
                                 " 13 Massimo [rpm]", " 13 Maximum [rpm]",
                                 "@ SPEED_MAX           0 0 0 0 0", "@ SPEED_MAX           2 0 0 0 0", "@ SPEED_MAX           0 0 0 0 0", "@ NONE                0 0 0 0 0",
                                 " 23 Minimo [rpm]", " 23 Minimum [rpm]",
                                 "@ SPEED_MIN           0 0 0 0 0", "@ SPEED_MIN           2 0 0 0 0", "@ SPEED_MIN           0 0 0 0 0", "@ NONE                0 0 0 0 0"})
        ImportExportTests.PickFile(des, Sub() EditorForm.AnswerInputBoxes(""))
        ControlRegistry.GetTypes().ImportDescriptor.PerformClick()
        device.NomeDesAttivo = "MAIN"
        ' the words 2 and 10, low byte first (MC_LSBMSB)
        tab = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "MAIN.TAB")
        File.WriteAllText(tab, "2 0" & vbCrLf & "10 0" & vbCrLf)
        Return editor
    End Function

    <Fact>
    Public Sub LimitsBecomeValuesOfTheDescriptor()
        Dim tab As String = Nothing
        Dim editor = DeviceWithLimits(tab)
        Dim device = DeviceContext.ActiveDevice.CurrentDevice
        Assert.Equal(2, device.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID = 'MAIN'").Length)
        Dim shown As New List(Of String)
        ImportExportTests.PickFile(tab, Sub() ImportExportTests.AnswerMessages(shown, "Yes"))
        ControlRegistry.GetLimits().DeleteLimitsButton_Code()
        FullDevice.CloseEditor(editor)
        ' maximum 2 x 256 + 10, minimum 10
        Assert.Equal({"Limit values:" & vbCrLf & "SPEED_MAX =  522" & vbCrLf & "SPEED_MIN =  10" & vbLf & "Continue?"}, shown)
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        Dim saved = EditorForm.Saved()
        Assert.Empty(saved.Tables("CalibrationLimits").Select("CalibrationTypeID = 'MAIN'"))
        Dim values = saved.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'")
        Assert.Equal({"SPEED_MAX", "SPEED_MIN"}, values.Select(Function(r) CStr(r("FactoryName"))).OrderBy(Function(n) n).ToArray())
        Assert.Equal({"0", "2"}, values.Select(Function(r) CStr(r("OffsetByte"))).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub LimitsStayWhenTheListedValuesAreRefused()
        Dim tab As String = Nothing
        Dim editor = DeviceWithLimits(tab)
        Dim device = DeviceContext.ActiveDevice.CurrentDevice
        Dim shown As New List(Of String)
        ImportExportTests.PickFile(tab, Sub() ImportExportTests.AnswerMessages(shown, "No"))
        ControlRegistry.GetLimits().DeleteLimitsButton_Code()
        FullDevice.CloseEditor(editor)
        Assert.Single(shown)
        Assert.Equal(2, device.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID = 'MAIN'").Length)
        Assert.Empty(device.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = 'MAIN'"))
    End Sub

    <Fact>
    Public Sub TheLimitsListShowsTheLimitsText()
        Dim tab As String = Nothing
        Dim editor = DeviceWithLimits(tab)
        DeviceCalibration.CalibrationImporter.BindCalibrationLimits(True)
        ' the tab shown: a bound grid makes its rows again when first shown
        editor.Show()
        editor.MainTabs.SelectedTab = editor.MainTabs.TabPages("TabPageCalibrations")
        Dim page = CType(editor.Controls.Find("TabPageCalibrationLimits", True)(0), TabPage)
        CType(page.Parent, TabControl).SelectedTab = page
        Dim limits = ControlRegistry.GetLimits()
        Dim grid = limits.LIMITS_ALL
        Dim names = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("FactoryName").FormattedValue)).ToArray()
        Dim groups = {CStr(limits.Limits_Groups.Rows(0).Cells("ID").Value), CStr(limits.Limits_AvailableGroups.Rows(0).Cells("ID").Value)}
        ' a row lower than its text is drawn empty under Mono; the limit's group and the groups to pick from too
        editor.MainTabs.SelectedTab = editor.MainTabs.TabPages("TabPageChannels")
        Dim tooLow = {grid, limits.Limits_Groups, limits.Limits_AvailableGroups, ControlRegistry.GetChannels().CHANNELS_AvailableGroups}.Select(Function(g) g.Name & " " & g.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Height < r.GetPreferredHeight(r.Index, DataGridViewAutoSizeRowMode.AllCells, True)).Count()).ToArray()
        FullDevice.CloseEditor(editor)
        Assert.Equal({"SPEED_MAX", "SPEED_MIN"}, names)
        Assert.Equal({"ENGINE", "ENGINE"}, groups)
        Assert.Equal({"LIMITS_ALL 0", "Limits_Groups 0", "Limits_AvailableGroups 0", "CHANNELS_AvailableGroups 0"}, tooLow)
    End Sub
End Class
