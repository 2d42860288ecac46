' Toggles an edit-point mode and shows it on a toolbar button, and rebuilds evenly spaced
' breakpoint header values for a calibration grid whose layout panel is collapsed.
' ToggleButtonVisibility flips the module-level EditPointEnabled flag, and RefreshButtonVisibility
' reapplies the highlight of the "BUTTON201" item from that flag. RecalculateHeaderSpacing reads
' the Bp1 or Bp2 header texts of editor e and object m and passes them to SpreadValuesEvenly. It
' then writes them back and runs a fixed refresh sequence over the grid, charts and selection.
Imports App.Highlight
Imports App.State
Imports CalibrationGrid
Imports CalibrationGrid2
Imports CalibrationViewHelper
Imports Chart3dEditor
Imports GallaNor
Imports LandaVik.StringModule

Namespace BpGridLayout
Partial Module CalibrationCommands

    ''' <summary>
    ''' EditPointEnabled is one flag that is not indexed by editor, so flipping it from editor e
    ''' changes the mode for every editor, but only editor e's button is repainted here.
    ''' </summary>
    Public Sub ToggleButtonVisibility(ByVal e As Integer)
        CalibrationGridModule.EditPointEnabled = Not CalibrationGridModule.EditPointEnabled
        Dim o As ToolStripItem
        If Not CalibrationGridModule.EditPointEnabled Then
            o = ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201")
            HighlightHelper.ClearHighlight(o)
        Else
            o = ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201")
            HighlightHelper.SetHighlight(o)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same highlight rule as ToggleButtonVisibility but leaves the flag unchanged, so
    ''' repeated calls give the same result.
    ''' </summary>
    Public Sub RefreshButtonVisibility(ByVal e As Integer)
        Dim o As ToolStripItem
        If Not CalibrationGridModule.EditPointEnabled Then
            o = ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201")
            HighlightHelper.ClearHighlight(o)
        Else
            o = ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON201")
            HighlightHelper.SetHighlight(o)
        End If
    End Sub

    Public Sub RecalculateHeaderSpacing(ByVal e As Integer, ByVal m As Integer)

        ' The work continues only when the first row height and the first column width are both
        ' zero. Any visible header row or column leaves the headers untouched.
        If (ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height > 0) Or (ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width > 0) Then
            Exit Sub
        End If


        Dim c1 As Integer, c2 As Integer

        ' c1 and c2 receive the current cell's breakpoint indexes and are saved so the selection
        ' can be restored after the temporary move to cell (1,1) below.
        ApplicationState.CalibrationEditors(e).Grid_Filter.GetCurrentCellBPsIndexes(c1, c2)


        'se ho aperto con schermata layout chiusa devo ricostruirla
        Dim valori(-1) As Double


        ' A zero c1 picks the Bp1 headers, and otherwise a zero c2 picks the Bp2 headers. If both
        ' are nonzero, the routine exits before any refresh. Both ProtonicReversal branches carry
        ' out the same steps.
        If (c1 = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0) Then
            'se ho aperto con schermata layout chiusa devo ricostruirla
            If (ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal) Then
                ' The header indexes start at 1 while valori starts at 0. Val turns header text
                ' without a leading number into 0, which then takes part in the spacing.
                ReDim Preserve valori(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count - 1)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count
                    valori(i - 1) = Val(ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1HeaderText(i))
                Next
                SpreadValuesEvenly(valori)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count
                    ' The spaced values are written back as text with "." as the decimal
                    ' separator.
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetBp1HeaderText(i, NUM_to_STRINGA_decimali_significativi(valori(i - 1), 10, "."))
                Next

            Else
                ReDim Preserve valori(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count - 1)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count
                    valori(i - 1) = Val(ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1HeaderText(i))
                Next
                SpreadValuesEvenly(valori)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp1Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetBp1HeaderText(i, NUM_to_STRINGA_decimali_significativi(valori(i - 1), 10, "."))
                Next

            End If
        ElseIf (c2 = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0) Then
            If (ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal) Then
                ReDim Preserve valori(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count - 1)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count
                    valori(i - 1) = Val(ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2HeaderText(i))
                Next

                SpreadValuesEvenly(valori)

                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetBp2HeaderText(i, NUM_to_STRINGA_decimali_significativi(valori(i - 1), 10, "."))
                Next
            Else
                ReDim Preserve valori(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count - 1)
                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count
                    valori(i - 1) = Val(ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2HeaderText(i))
                Next

                SpreadValuesEvenly(valori)

                For i As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetBp2HeaderText(i, NUM_to_STRINGA_decimali_significativi(valori(i - 1), 10, "."))
                Next

            End If
        Else
            Exit Sub
        End If
        ' The refresh sequence runs with the current cell set to (1,1). After it, the saved c1 and
        ' c2 are put back and the chart layout is updated again for that cell.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellCoordinates(m, 1, 1)
        CalibrationGridModule.ClampGridValues(e)
        GridCalibration.RefreshBreakpointVisibility(e, m, True, False)
        CalibrationGridModule.UpdateChartLayout(e, m)
        CalibrationGridModule.RefreshGridSelection(e)


        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellCoordinates(m, c1, c2)
        CalibrationGridModule.UpdateChartLayout(e, m)

        ApplicationState.Calibrations(e).selchange_proibito = False

        ' The device selection, strip chart, 3D surface and toolbar are rebuilt only when the
        ' vector flag is set for this editor.
        If (CalibrationGridModule.IsVectorFlagSet(e)) Then
            CalibrationGridModule.ResetSelectionForDevice(e)
            StripChartHelper.BuildStripChart(e)
            Surface3dEditor.RefreshChart(e)
            CalibrationGridModule.UpdateToolbarState(e, m)
        End If


        UpdateBpSelection(e, True)
        RefreshObjectDescriptor(e)

    End Sub

    ''' <summary>
    ''' Keeps the first and last elements and replaces each interior element by stepping evenly from
    ''' the first. For example, {0, 7, 3, 10} has a step of 10/3 and becomes {0, 3.333, 6.667, 10}.
    ''' When the last value is smaller than the first, the step is negative and the values descend.
    ''' </summary>
    Public Sub SpreadValuesEvenly(ByRef e() As Double)
        ' Arrays with fewer than three elements have no interior points, so they are returned
        ' unchanged.
        If e.Length < 3 Then Exit Sub
        Dim m As Double = (e(e.Length - 1) - e(0))
        Dim b As Double = m / (e.Length - 1)
        For c1 As Integer = 1 To e.Length - 2
            e(c1) = e(c1 - 1) + b
        Next
    End Sub

End Module
End Namespace
