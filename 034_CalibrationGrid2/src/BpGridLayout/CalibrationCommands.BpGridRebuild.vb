' Shows or hides the breakpoint label strip beside a calibration editor's grid, and switches live
' tracking for that editor on and off. RebuildBpGrid reads the current cell's breakpoint indexes
' and the editor's layout sizes. When both header panels are collapsed and one index is zero, it
' fills either the one-column BPGrid_Column0 or the one-row BPGrid_Row0 with that axis's labels
' and opens the matching layout slot; otherwise it collapses both. ProtonicReversal decides which
' grid carries which axis. ToggleAnimation flips animation_is_active and, on stopping, clears the
' strip chart's label and constant line only while SymbolClearingStatus is False.
Imports App.State
Imports Nevron.Chart

Namespace BpGridLayout
Partial Module CalibrationCommands

    ''' <summary>
    ''' Acts as a toggle: a call that opens a panel leaves its layout slot non-zero, so the next
    ''' call fails the size tests and falls to the final Else, which collapses both panels. e
    ''' selects the editor and calibration, and m selects the descriptor whose Bp1Count or Bp2Count
    ''' sets how many labels are built.
    ''' </summary>
    Public Sub RebuildBpGrid(ByVal e As Integer, ByVal m As Integer)

        Dim CCell_BP1 As Integer
        Dim CCell_BP2 As Integer
        ' Both indexes are filled by reference; BP1 is tested first, so it gets the strip when
        ' both are zero.
        ApplicationState.CalibrationEditors(e).Grid_Filter.GetCurrentCellBPsIndexes(CCell_BP1, CCell_BP2)
        ' Row 0 height and column 0 width both zero means no header panel is open yet.
        If CCell_BP1 = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0 Then
            ' ProtonicReversal swaps orientation: here BP1 labels go in the vertical Column0 grid,
            ' while in the BP2 branch it selects the horizontal Row0 grid.
            If ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal Then
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns.Clear()

                Dim jj As Integer = 0
                ' A single unsortable column named and headed "0" through implicit
                ' Integer-to-String conversion; Rows.Add then creates Bp1Count rows at once.
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns.Add(jj, jj)
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns(jj).SortMode = DataGridViewColumnSortMode.NotSortable
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows.Add(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp1Count)

                For jj = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp1Count
                    ' Rows are indexed from 0 but numbered from 1, so row jj - 1 shows header jj,
                    ' and GetBp1HeaderText receives the 1-based number.
                    ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows(jj - 1).HeaderCell.Value = CStr(jj)
                    ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows(jj - 1).Cells(0).Value = ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1HeaderText(jj)
                Next

                CalibrationGrid2.CalibrationGridModule.ResetBpColumn0HeaderHeight(e)
                ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0
                ' Width scales with font against an 8-point baseline, e.g. a 10-point font gives
                ' 140 * 10 / 8 = 175; the row slot was set to 0 so only the column panel shows.
                ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 140 * (ApplicationState.CalibrationEditors(e).BPGrid_Column0.Font.Size / 8)
                ' BUTTON40 is hidden whenever a panel opens; only the collapse branch restores it.
                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)
            Else

                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' Builds Bp1Count columns indexed from 0; with a count of 3 the columns are 0, 1,
                ' 2 and are later headed 1, 2, 3.
                For jj As Integer = 0 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp1Count - 1

                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns.Add(jj, jj)
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns(jj).SortMode = DataGridViewColumnSortMode.NotSortable
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                Next
                ' One data row holds the labels, one per column.
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows.Add(1)
                For jj As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp1Count
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns(jj - 1).HeaderText = jj
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows(0).Cells(jj - 1).Value = ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1HeaderText(jj)
                Next
                CalibrationGrid2.CalibrationGridModule.ResetBpRow0HeaderHeight(e)
                ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles.Item(0).Width = 0
                ' Read after ResetBpRow0HeaderHeight, so the header height is the one that call
                ' leaves; e.g. a 23-pixel header and a 22-pixel row give 23 + 22 + 40 = 85.
                ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = ApplicationState.CalibrationEditors(e).BPGrid_Row0.ColumnHeadersHeight + ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows(0).Height + 40
                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

            End If

        ElseIf CCell_BP2 = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0 And ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0 Then

            ' Mirrors the BP1 branch with Bp2Count and GetBp2HeaderText, but with reversed
            ' orientation: ProtonicReversal here selects the horizontal Row0 grid.
            If ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal Then

                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                For jj As Integer = 0 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp2Count - 1
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns.Add(jj, jj)
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns(jj).SortMode = DataGridViewColumnSortMode.NotSortable
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows.Add(1)
                For jj As Integer = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Columns(jj - 1).HeaderText = jj
                    ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows(0).Cells(jj - 1).Value = ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2HeaderText(jj)
                Next
                CalibrationGrid2.CalibrationGridModule.ResetBpRow0HeaderHeight(e)
                ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles.Item(0).Width = 0
                ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = ApplicationState.CalibrationEditors(e).BPGrid_Row0.ColumnHeadersHeight + ApplicationState.CalibrationEditors(e).BPGrid_Row0.Rows(0).Height + 40
                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

            Else
                ' Non-reversed BP2 labels go in the vertical Column0 grid, one row per breakpoint.
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows.Clear()
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns.Clear()

                Dim jj As Integer = 0
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns.Add(jj, jj)
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Columns(jj).SortMode = DataGridViewColumnSortMode.NotSortable
                ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows.Add(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp2Count)
                For jj = 1 To CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows(jj - 1).HeaderCell.Value = CStr(jj)
                    ApplicationState.CalibrationEditors(e).BPGrid_Column0.Rows(jj - 1).Cells(0).Value = ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2HeaderText(jj)
                Next

                CalibrationGrid2.CalibrationGridModule.ResetBpColumn0HeaderHeight(e)
                ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0
                ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 140 * (ApplicationState.CalibrationEditors(e).BPGrid_Column0.Font.Size / 8)
                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False)

            End If
        Else

            ' Reached when a panel is already open or when neither index is zero; both layout
            ' slots are collapsed.
            ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles.Item(0).Height = 0
            ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0
            ' Only this branch sets BUTTON40 visible, and only when ApplicationState.IsBusy is
            ' True.
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), ApplicationState.IsBusy)

        End If

    End Sub


    ''' <summary>
    ''' Flips tracking for editor e, taking the object index from the calibration's indice_oggetto
    ''' rather than from the caller. Starting resets the last-seen values and highlights BUTTON20;
    ''' stopping clears that highlight and calls HighlightFoundCell.
    ''' </summary>
    Public Sub ToggleAnimation(ByVal e As Integer)


        Dim m As Integer = ApplicationState.Calibrations(e).indice_oggetto
        ' Stopping runs whenever tracking is active. The object-specific cleanup below runs
        ' only when m > 0.
        If ApplicationState.Calibrations(e).animation_is_active Then

            ApplicationState.Calibrations(e).animation_is_active = False
            UpdateToolbarValueVisibility(e, m)
            ' AndAlso keeps OGGETTI_ARRAY(m) from being read when m is 0; the cleanup also needs a
            ' positive StripRC.
            If m > 0 AndAlso CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClass).StripRC > 0 Then
                If ApplicationState.Calibrations(e).SymbolClearingStatus = False Then

                    ' Setting the status True first means later stops skip this block until
                    ' something sets it back to False.
                    ApplicationState.Calibrations(e).SymbolClearingStatus = True
                    ' The graph slot at this object's strip channel index is marked "no".
                    ApplicationState.Calibrations(e).LastDatoX_Graph(ChartAnimation.ChartAnimator.GetStripChannelIndex(e, m)) = "no"

                    ApplicationState.CalibrationEditors(e).StripGrafico.Labels(0).Text = ""
                    CType(ApplicationState.CalibrationEditors(e).StripGrafico.Labels(0), NContentPanel).Visible = False
                    ' The constant line is moved 1000 below AssexGraficoMin; if the chart, axis or
                    ' constant line is absent, the exception is logged through SuperDebugPrint and
                    ' swallowed so Refresh still runs.
                    Try
                        Dim cosline As NAxisConstLine = ApplicationState.CalibrationEditors(e).StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
                        cosline.Value = ApplicationState.Calibrations(e).AssexGraficoMin - 1000
                    Catch ex As Exception
                        GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                    ApplicationState.CalibrationEditors(e).StripGrafico.Refresh()

                End If
            End If

            ' These run on every stop, including when m is 0 or the strip cleanup was skipped.
            CalibrationGrid2.CalibrationGridModule.HighlightFoundCell(e, m)
            App.Highlight.HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON20"))

        Else
            ApplicationState.Calibrations(e).animation_is_active = True
            UpdateToolbarValueVisibility(e, m)
            ' Starting empties grid slots 1 and 2 and zeroes both found breakpoint indexes, so the
            ' new run does not begin with values left from the previous one.
            ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
            ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""
            ApplicationState.Calibrations(e).LastBp2_trovato = 0
            ApplicationState.Calibrations(e).LastBp1_trovato = 0
            App.Highlight.HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(e).ToolStripOnLine.Items("BUTTON20"))
        End If

    End Sub

End Module
End Namespace
