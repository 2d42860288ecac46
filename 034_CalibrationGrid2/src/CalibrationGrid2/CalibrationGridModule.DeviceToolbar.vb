' Builds the toolbar and editing state of a calibration editor tab, where each tab is an index
' into the shared ApplicationState.Calibrations and ApplicationState.CalibrationEditors
' collections. UpdateToolbarForDevice switches the current object between breakpoint editing and
' normal value editing. Before entering breakpoint editing it checks IsVectorMatchingDefault,
' which compares the displayed vector with the default one held in StartupModule.ContentArray.
' RefreshSelectedCell and ResetSelectionForDevice keep the grid selection and correction display
' in step with that mode. GetEditableCalibrationCount reads a first count from the device list
' table, and UpdateEditableCalibrationCount may replace it with a count derived from the device's
' memory map before storing it as the tab's online editor limit.
Imports GallaNor
Imports ECTTabOrder.TabOrderModule
Imports DevComponents.DotNetBar
Imports Nevron.GraphicsCore
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports Nevron.Data
Imports Nevron.ExpressionParser
Imports Nevron.GraphicsCore.SVG
Imports Nevron.GraphicsCore.NativeMetaFileUtilsModule
Imports ECTDbClassLibrary
Imports TalvaLor
Imports LandaVik
Imports LandaVik.FileModule
Imports RemotableChartValueGetSetInterface.RemotableChartValueGetSetInterfaceModule
Imports DevComponents.DotNetBar.Layout
Imports GallaNor.UserControlModule
Imports GallaNor.FrameWorkFormModule
Imports ECTDbClassLibrary.ZenbeDor
Imports ECTTabOrder
Imports ECTTabOrder.PrivateTabPage
Imports ECTDbClassLibrary.DataSetCalibrazioniModule
Imports ECTDbClassLibrary.DataSetOggettiModule
Imports ECTDbClassLibrary.DataSetBpModule
Imports ECTBaseClassLibrary.TextModule
Imports LandaVik.ECTDeviceFunctions
Imports ECTTabOrder.CalSelChangingEventModule
Imports ECTBaseClassLibrary.GenericModule
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports System.ComponentModel
Imports ZalreTra.CheckSumModule
Imports DevComponents.DotNetBar.Controls
Imports App.State
Imports App.Data
Imports App.Highlight
Imports CalibrationGrid
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Re-entry guard for RefreshSelectedCell: True only while that routine runs, so a nested call
    ''' made during it returns at once instead of repeating the work.
    ''' </summary>
    Public RefreshingSelectedCell As Boolean

    ''' <summary>
    ''' Shows or hides, as one group, the absolute correction, percentage correction and direct
    ''' input controls of editor i. Direct input has a separator and a value here but no label, so
    ''' the group is eight controls. UpdateToolbarForDevice hides them on entering breakpoint
    ''' editing and shows them again on leaving it.
    ''' </summary>
    Sub SetCorrectionFieldsVisible(ByVal i As Integer, ByVal stato As Boolean)


        ApplicationState.CalibrationEditors(i).correzione_assoluta_valore_separatore.Visible = stato
        ApplicationState.CalibrationEditors(i).correzione_assoluta_valore.Visible = stato
        ApplicationState.CalibrationEditors(i).correzione_assoluta_valore_etichetta.Visible = stato
        ApplicationState.CalibrationEditors(i).correzione_percentuale_valore_separatore.Visible = stato
        ApplicationState.CalibrationEditors(i).correzione_percentuale_valore.Visible = stato
        ApplicationState.CalibrationEditors(i).correzione_percentuale_valore_etichetta.Visible = stato
        ApplicationState.CalibrationEditors(i).Valore_input_diretto_separatore.Visible = stato
        ApplicationState.CalibrationEditors(i).Valore_input_diretto.Visible = stato
    End Sub
    ''' <summary>
    ''' Toggles breakpoint editing for the tab's current object. If not in edit phase, it enters it
    ''' only when the displayed vector still equals the default; otherwise it leaves it. Nothing
    ''' happens unless BPModificabileNelVettoreCorrente is set. Except on the early exit, it ends
    ''' with UpdateEditControlsVisibility.
    ''' </summary>
    Sub UpdateToolbarForDevice(ByVal tabCounter As Integer)
        Dim current_object As Integer


        ' The object index is read once, before any of the calls below run, and the same index is
        ' used for every lookup in OGGETTI_ARRAY and for the grid updates.
        current_object = ApplicationState.Calibrations(tabCounter).indice_oggetto

        With ApplicationState.Calibrations(tabCounter)
            If .BPModificabileNelVettoreCorrente Then


                If Not AreBpsInEditPhase(tabCounter) Then
                    ' When the displayed vector differs from the default, edit phase is refused:
                    ' BUTTON04 loses its highlight and Exit Sub also skips the closing
                    ' UpdateEditControlsVisibility call.
                    If IsVectorMatchingDefault(tabCounter, current_object) = False Then
                        Dim mitem As ToolStripItem

                        mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON04")
                        HighlightHelper.ClearHighlight(mitem)

                        Exit Sub
                    Else

                        ' Entering edit phase: the flag is set first and the correction fields are
                        ' hidden, then BUTTON04 is highlighted to mark the mode.
                        SetBpsInEditPhase(tabCounter, True)
                        SetCorrectionFieldsVisible(tabCounter, False)
                        Dim mitem As ToolStripItem

                        mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON04")
                        'quando il edit text è invisibile ci deve essere il femoritemo di invalidazione
                        HighlightHelper.SetHighlight(mitem)

                        ' Each highlighted view button is passed to HandleToolbarButton while it
                        ' is still visible, before the hiding steps further down. BUTTON11,
                        ' BUTTON13 and BUTTON12 are checked only when the 2D view is visible, and
                        ' BUTTON14 only in 3D visualization.
                        If Is2dVisible(tabCounter) Then
                            mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON11")
                            If HighlightHelper.IsHighlighted(mitem) Then
                                CalibrationCommands.HandleToolbarButton(tabCounter, "BUTTON11")
                            End If
                            mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON13")
                            If HighlightHelper.IsHighlighted(mitem) Then
                                CalibrationCommands.HandleToolbarButton(tabCounter, "BUTTON13")
                            End If
                            mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON12")
                            If HighlightHelper.IsHighlighted(mitem) Then
                                CalibrationCommands.HandleToolbarButton(tabCounter, "BUTTON12")
                            End If
                        End If


                        If Is3dVisualization(tabCounter) Then
                            mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON14")
                            If HighlightHelper.IsHighlighted(mitem) Then
                                CalibrationCommands.HandleToolbarButton(tabCounter, "BUTTON14")
                            End If
                        End If


                        ' In edit phase the view buttons and BUTTON01 to BUTTON03 are hidden,
                        ' whatever the object type.
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON11"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON13"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON12"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON14"), False)

                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON01"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON02"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON03"), False)

                        ' Collapses the first row and first column of Grid_layout to zero size;
                        ' the leaving branch below does the same.
                        ApplicationState.CalibrationEditors(tabCounter).Grid_layout.RowStyles.Item(0).Height = 0
                        ApplicationState.CalibrationEditors(tabCounter).Grid_layout.ColumnStyles.Item(0).Width = 0

                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON26"), False)
                        ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON40"), False)


                        ' A running animation is stopped and the object's cell highlighted again
                        ' through HighlightFoundCell; with no animation active this step is
                        ' skipped.
                        If ApplicationState.Calibrations(tabCounter).animation_is_active Then
                            SetAnimationActive(tabCounter, False)

                            HighlightFoundCell(tabCounter, current_object)


                        End If
                        ' Refreshes the toolbar for the current selection, clears the selected
                        ' breakpoint colour in the filter grid, then clears the grid selection, in
                        ' that order.
                        GridCalibration.UpdateToolbarForSelection(tabCounter, current_object)
                        ApplicationState.CalibrationEditors(tabCounter).Grid_Filter.AzzeraColoreBpSelezionato(current_object)
                        ClearGridSelection(tabCounter)

                    End If
                Else
                    ' Leaving edit phase reverses the entry steps: flag off, correction fields
                    ' visible again, BUTTON04 highlight removed.
                    SetBpsInEditPhase(tabCounter, False)
                    SetCorrectionFieldsVisible(tabCounter, True)
                    Dim mitem As ToolStripItem

                    mitem = ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON04")
                    HighlightHelper.ClearHighlight(mitem)

                    ' For a 3D object the 3D breakpoint label is set with empty texts and the
                    ' first row of LayOutVettore is collapsed; 0 * ScaleY is always 0 whatever the
                    ' scale.
                    If DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).ThreeD_type = True Then

                        SetBp3dLabel(tabCounter, True, "", "")

                        ApplicationState.CalibrationEditors(tabCounter).LayOutVettore.RowStyles.Item(0).Height = 0 * ApplicationState.ScaleY
                        ApplicationState.CalibrationEditors(tabCounter).LayOutVettore.Refresh()
                    End If

                    ' Animation is touched only when extern_animation_referenceOK is set: it is
                    ' switched on for 2D objects and off for 3D ones.
                    If DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).ThreeD_type = False Then


                        If ApplicationState.Calibrations(tabCounter).extern_animation_referenceOK Then
                            SetAnimationActive(tabCounter, True)
                        End If
                    Else
                        If ApplicationState.Calibrations(tabCounter).extern_animation_referenceOK Then
                            SetAnimationActive(tabCounter, False)
                        End If
                    End If

                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON05"), False)
                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON06"), False)
                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON07"), False)

                    ApplicationState.CalibrationEditors(tabCounter).Grid_layout.RowStyles.Item(0).Height = 0
                    ApplicationState.CalibrationEditors(tabCounter).Grid_layout.ColumnStyles.Item(0).Width = 0

                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON26"), False)
                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON40"), False)


                    ' tipoBP 2 leaves the view buttons as they are. Any other tipoBP shows
                    ' BUTTON11 when tipondim is 1, or BUTTON13, BUTTON12 and BUTTON14 when it is
                    ' 2; other tipondim values add nothing.
                    Select Case DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).tipoBP
                        Case 2

                        Case Else
                            Select Case DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).tipondim
                                Case 1
                                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON11"), True)

                                Case 2
                                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON13"), True)
                                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON12"), True)
                                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON14"), True)

                            End Select
                            ' Runs for every tipoBP except 2, after the tipondim choice.
                            ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON03"), False)


                    End Select


                    ' BUTTON01 and BUTTON02 come back only when the calibration is not read-only;
                    ' with ReadOnlyFlag True they stay hidden.
                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON01"), Not ApplicationState.Calibrations(tabCounter).BasicCalibrationInfo.ReadOnlyFlag)
                    ApplicationState.CalibrationEditors(tabCounter).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(tabCounter).ToolStripVettore.Items("BUTTON02"), Not ApplicationState.Calibrations(tabCounter).BasicCalibrationInfo.ReadOnlyFlag)


                    ApplicationState.CalibrationEditors(tabCounter).Grid_Filter.AzzeraColoreBpSelezionato(current_object)
                    ' Moves the filter grid's current cell to the object using the first visible
                    ' Bp2 and Bp1 indexes, so the selection starts on a visible cell.
                    ApplicationState.CalibrationEditors(tabCounter).Grid_Filter.SetCurrentCellCoordinates(current_object, GetFirstVisibleBp2Index(tabCounter, current_object), GetFirstVisibleBp1Index(tabCounter, current_object))


                End If


            End If
        End With
        ' Reached from both branches and also when the current vector does not allow breakpoint
        ' changes; the early exit above is the only path that skips it.
        UpdateEditControlsVisibility(tabCounter, current_object)


    End Sub

    ''' <summary>
    ''' Returns False as soon as any compared cell of the displayed vector differs from the default
    ''' for this tab and object; otherwise returns True.
    ''' </summary>
    Function IsVectorMatchingDefault(ByVal tabCounter As Integer, ByVal current_object As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim result As Boolean = True

        ' Object 0 is never compared and counts as matching.
        If current_object = 0 Then Return result
        ' The loops run only if entries 1, 2 and 3 of both UBound arrays are at least tabCounter,
        ' Bp2Count and Bp1Count. If any is smaller, a debug message is printed and True is
        ' returned, so the caller enters edit phase.
        If (StartupModule.ContentArray.UBound_vettore_default(1) >= tabCounter) And (StartupModule.ContentArray.UBound_vettore_visualizzato(1) >= tabCounter) And (StartupModule.ContentArray.UBound_vettore_default(2) >= DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp2Count) And (StartupModule.ContentArray.UBound_vettore_default(3) >= DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp1Count) And (StartupModule.ContentArray.UBound_vettore_visualizzato(2) >= DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp2Count) And (StartupModule.ContentArray.UBound_vettore_visualizzato(3) >= DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp1Count) Then
            For i = 0 To DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp2Count
                For j = 0 To DirectCast(ApplicationState.Calibrations(tabCounter).OGGETTI_ARRAY(current_object), OggettoDescrittoreClass).Bp1Count
                    ' Both ranges include 0 and the count, and only cell (0,0) is skipped. With
                    ' Bp2Count 2 and Bp1Count 3 the grid is 3 by 4, giving 11 compared cells.
                    If i <> 0 Or j <> 0 Then
                        If StartupModule.ContentArray.Vettore_default(tabCounter, i, j) <> StartupModule.ContentArray.Vettore_visualizzato(tabCounter, i, j) Then
                            result = False
                            Exit For
                        End If
                    End If
                Next
                ' The inner Exit For leaves only the j loop; this check then ends the i loop at
                ' the first mismatch.
                If result = False Then Exit For
            Next

        Else
            SuperDebugPrint("dimensionamento non ancora eseguito")
        End If
        Return result
    End Function

    ''' <summary>
    ''' In edit phase the grid selection is cleared first. If the current cell has a zero Bp index
    ''' on either axis and the tab's object index is above 0, the toolbar is refreshed for that
    ''' object.
    ''' </summary>
    Sub RefreshSelectedCell(ByVal tabCounter As Integer)
        ' Set before any other call and cleared at the end, so a call that reaches here again
        ' during the refresh returns immediately.
        If RefreshingSelectedCell Then Return
        RefreshingSelectedCell = True
        If AreBpsInEditPhase(tabCounter) Then ClearGridSelection(tabCounter)
        Dim firstIndex As Integer = 0
        Dim secondIndex As Integer = 0
        ApplicationState.CalibrationEditors(tabCounter).Grid_Filter.GetCurrentCellBPsIndexes(firstIndex, secondIndex)
        ' Or evaluates both sides, so a zero on either index takes this branch. For example,
        ' indexes (0,5) and (3,0) both qualify, while (3,5) does not.
        If firstIndex = 0 Or secondIndex = 0 Then
            Dim objectIndex As Integer = ApplicationState.Calibrations(tabCounter).indice_oggetto
            If objectIndex > 0 Then GridCalibration.UpdateToolbarForSelection(tabCounter, objectIndex)
        End If
        RefreshingSelectedCell = False
    End Sub

    ''' <summary>
    ''' GetOnlyOneSelected is queried, but both branches call UpdateCorrectionDisplay for the tab.
    ''' tabCounter is passed ByRef and is not changed here.
    ''' </summary>
    Sub ResetSelectionForDevice(ByRef tabCounter As Integer)
        If ApplicationState.CalibrationEditors(tabCounter).Grid_Filter.GetOnlyOneSelected() Then
            UpdateCorrectionDisplay(tabCounter)
        Else
            UpdateCorrectionDisplay(tabCounter)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for an invalid device index, for Firmware and for any other category. For Main,
    ''' Setup, Learn and Custom it passes the category's Editable and Downloadable counts, read from
    ''' the device's row of the Devices table, to MathModule.MinOfInt.
    ''' </summary>
    Function GetEditableCalibrationCount(ByVal tabCounter As Integer, ByVal category As LorneNex.SoftwareCategory, ByVal deviceIndex As Integer) As Integer
        If Not ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.ValidDeviceIndex(deviceIndex) Then
            Return 0
        Else
            Select Case category
                Case LorneNex.SoftwareCategory.Main
                    Dim editable As Integer = MathModule.MinOfInt(CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("EditableMainCalibrationCount")), CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("DownloadableMainCalibrationCount")))
                    Dim descriptors As Integer = CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("MainCalibrationDescriptorsCount"))
                    ' A category with zero descriptors yields 0, whatever the two counts were; the
                    ' same rule repeats for each category below.
                    If descriptors = 0 Then editable = 0
                    Return editable
                Case LorneNex.SoftwareCategory.Setup
                    Dim editable As Integer = MathModule.MinOfInt(CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("EditableSetupCalibrationCount")), CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("DownloadableSetupCalibrationCount")))
                    Dim descriptors As Integer = CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("SetupCalibrationDescriptorsCount"))
                    If descriptors = 0 Then editable = 0
                    Return editable
                Case LorneNex.SoftwareCategory.Learn
                    Dim editable As Integer = MathModule.MinOfInt(CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("EditableLearnCalibrationCount")), CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("DownloadableLearnCalibrationCount")))
                    Dim descriptors As Integer = CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("LearnCalibrationDescriptorsCount"))
                    If descriptors = 0 Then editable = 0
                    Return editable
                Case LorneNex.SoftwareCategory.Custom
                    Dim editable As Integer = MathModule.MinOfInt(CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("EditableCustomCalibrationCount")), CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("DownloadableCustomCalibrationCount")))
                    Dim descriptors As Integer = CInt(ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(deviceIndex)("CustomCalibrationDescriptorsCount"))
                    If descriptors = 0 Then editable = 0
                    Return editable
                Case LorneNex.SoftwareCategory.Firmware
                    Return 0
            End Select
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Computes the tab's online editor calibration limit and stores it with
    ''' SetMaxOnLineEditorEnabledCalibrationCount. rows is passed ByRef and is handed to the memory
    ''' map step only when that step runs.
    ''' </summary>
    Sub UpdateEditableCalibrationCount(ByVal tabCounter As Integer, ByVal category As LorneNex.SoftwareCategory, ByRef rows As DataRow())
        ' The limit is cleared first, so it is 0 for an empty device name and stays 0 until the
        ' final assignment.
        ApplicationState.Calibrations(tabCounter).SetMaxOnLineEditorEnabledCalibrationCount(0)
        If ApplicationState.Calibrations(tabCounter).Device_selezionato_fullPathDeviceName = "" Then
            ApplicationState.Calibrations(tabCounter).SetMaxOnLineEditorEnabledCalibrationCount(0)
        Else
            Dim deviceIndex As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(tabCounter).Device_selezionato_fullPathDeviceName)
            Dim editableCount As Integer = GetEditableCalibrationCount(tabCounter, category, deviceIndex)
            ' The device macro is read only when the table-based count is above 0; a zero count is
            ' stored as is.
            If editableCount > 0 Then
                Dim deviceDataSet As New DataSet()
                Dim flag1 As Boolean = False
                Dim flag2 As Boolean = False
                Dim flag3 As Boolean = False
                Dim text1 As String = ""
                Dim flag4 As Boolean = False
                Dim flag5 As Boolean = False
                ' The device name is passed through CleanMultiDeviceSuffix and the inverse of
                ' DeviceAlterFlag is passed on. If the read fails, the table-based count from
                ' GetEditableCalibrationCount is kept.
                If ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, CleanMultiDeviceSuffix(ApplicationState.Calibrations(tabCounter).Device_selezionato_fullPathDeviceName), flag1, flag2, flag3, text1, Not StartupModule.DeviceAlterFlag, flag4, flag5, False, True) Then
                    ' Trim removes dots at both ends, so ".abc" becomes "abc" before the
                    ' descriptor-based lookup. The result is stored back through
                    ' AddStartingDotToExtensionIfMissingAndConvertToUpperCase.
                    Dim extension As String = ApplicationState.Calibrations(tabCounter).descriptorCustomCalibrationExtensionWithStartingDot.Trim(New Char() {"."c})
                    GetDefaultCalibrationExtensionBasedOnDescriptorName(deviceDataSet, category, ApplicationState.Calibrations(tabCounter).descriptorName, extension)
                    ApplicationState.Calibrations(tabCounter).descriptorCustomCalibrationExtensionWithStartingDot = AddStartingDotToExtensionIfMissingAndConvertToUpperCase(extension)
                    Dim calibrationCount As New CalibrationTypeCount()
                    ' Uses the MemoryMap table, the tab's Requested_Calibration_Category rather
                    ' than the category argument, and the stored extension. Its
                    ' EditableCalibrationCount then replaces the table-based count.
                    ApplicationState.Calibrations(tabCounter).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(deviceDataSet.Tables("MemoryMap"), ApplicationState.Calibrations(tabCounter).Requested_Calibration_Category, ApplicationState.Calibrations(tabCounter).descriptorCustomCalibrationExtensionWithStartingDot, rows, calibrationCount)
                    editableCount = calibrationCount.EditableCalibrationCount
                End If
            End If
            ' Stores 0 when the device's table count was 0, the table count when the macro read
            ' failed, or the memory map count otherwise.
            ApplicationState.Calibrations(tabCounter).SetMaxOnLineEditorEnabledCalibrationCount(editableCount)
        End If
    End Sub


End Module
End Namespace
