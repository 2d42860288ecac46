' Closes and refreshes calibration editor windows held in the shared arrays
' ApplicationState.Calibrations and ApplicationState.CalibrationEditors, always addressed by the
' same slot index. SetSpin_Pronta first runs LoadObjectData, which may set the cancel flag. Only
' when the flag stays False does it close any linked reference calibration, reset the slot, remove
' the editor from the splitter or tab layout and save the editor path. It then resets
' communication, disposes the slot's objects and closes the communication server unless another
' loaded type-1 slot still has communication up. Apply_SettaggioBP and RebuildBpHeaders react to
' breakpoint changes on one slot's grid, and both finish through UpdateBpSelection and
' RefreshObjectDescriptor.
Option Strict On
Option Explicit On

Imports App.Data
Imports App.MenuLocalization
Imports App.Security
Imports App.State
Imports AppOptions
Imports Calibration.Conversion
Imports CalibrationEditor
Imports CalibrationGrid
Imports CalibrationGrid2
Imports CalibrationViewHelper
Imports Chart3dEditor
Imports DeviceHelpers
Imports GallaNor
Imports StatusBarUpdates


Namespace BpGridLayout
Partial Module CalibrationCommands

    '
    ' ************************************* MODULO SPIN *********************************
    '
    ' ***********************************************************************************
    ' ***********************************************************************************
    '     
    '            Procedura che azzera ed inizializza il modulo SPIN
    '
    '                  
    '
    ' ***********************************************************************************
    ' ***********************************************************************************
    '    
    Public Sub SetSpin_Pronta(ByVal i_idx As Integer, ByRef fCancellazioneUtente As Boolean, Optional ByVal fCancellazioneProibita As Boolean = False)

        ' LoadObjectData can set fCancellazioneUtente to True, for example while a download is
        ' running. The caller sees this through ByRef, and the whole teardown below is then
        ' skipped.
        Call LoadObjectData(i_idx, fCancellazioneUtente, fCancellazioneProibita)

        ' Teardown runs only when the flag is still False here, so a caller that passes True gets
        ' just the LoadObjectData pass and nothing else.
        If (fCancellazioneUtente = False) Then

            Dim TmpRetVal_Boolean As Boolean
            Dim fCancellazioneRiferimento As Boolean

            ' *******************************************************************************

            If (ApplicationState.Calibrations(i_idx).ReferenceCalibrationLoaded = True) Then     ' Se la calibrazione corrente è collegata ad un'altra calibrazione di riferimento

                ' Cancello la calibrazione di riferimento
                fCancellazioneRiferimento = False
                ' The reference slot is closed recursively with its own cancel flag, so cancelling
                ' it does not stop this slot's teardown. That call runs while this slot's link
                ' fields are still set, because they are only cleared afterwards.
                Call SetSpin_Pronta(ApplicationState.Calibrations(i_idx).ReferenceCalibrationIndex, fCancellazioneRiferimento, False)

            End If

            ' *******************************************************************************

            ApplicationState.CalibrationEditors(i_idx).Visible = False
            ' Clears the slot's loaded and reference-link state. ReferenceCalibrationIndex -1
            ' marks that no reference is linked.
            ApplicationState.Calibrations(i_idx).FormLoaded = False
            ApplicationState.Calibrations(i_idx).ReferenceCalibrationLoaded = False
            ApplicationState.Calibrations(i_idx).ReferenceCalibrationType = False
            ApplicationState.Calibrations(i_idx).ReferenceCalibrationIndex = -1
            ApplicationState.Calibrations(i_idx).AlberoDescrittoreCaricato = False

            ' *******************************************************************************

            Call ComparisonModule.RefreshCalibrationMenus(False)
            ' The menu and export-target refreshes run after FormLoaded has been cleared, so they
            ' already see this slot as unloaded.
            Call CalibrationGridModule.RefreshExportTargets()

            ' An editor without a Parent is not in any layout, so there is nothing to remove.
            If (ApplicationState.CalibrationEditors(i_idx).Parent IsNot Nothing) Then

                ' With LayoutMode 0 the editors live in the two panels of CalibSplitter; any other
                ' value uses the pages of CalibTab.
                If (CalibrationWindowManager.LayoutMode = 0) Then

                    If ApplicationState.CalibrationEditors(i_idx).Parent.Equals(My.Forms.MainForm.CalibSplitter.Panel1) Then

                        My.Forms.MainForm.CalibSplitter.Panel1.Controls.Clear()

                        ' If the closing editor was in Panel1 and Panel2 holds exactly one
                        ' control, that control moves into Panel1 and Panel2 collapses, so a lone
                        ' survivor ends up in Panel1. Otherwise Panel1 itself collapses.
                        If (My.Forms.MainForm.CalibSplitter.Panel2.Controls.Count = 1) Then

                            ' Adding a WinForms control to another collection takes it out of its
                            ' old parent. Clearing Panel2 afterwards therefore leaves it empty.
                            My.Forms.MainForm.CalibSplitter.Panel1.Controls.Add(My.Forms.MainForm.CalibSplitter.Panel2.Controls.Item(0))

                            My.Forms.MainForm.CalibSplitter.Panel2.Controls.Clear()
                            My.Forms.MainForm.CalibSplitter.Panel2Collapsed = True

                        Else

                            My.Forms.MainForm.CalibSplitter.Panel1Collapsed = True

                        End If

                    Else

                        ' The editor was not in Panel1, so Panel2 is emptied and collapsed.
                        My.Forms.MainForm.CalibSplitter.Panel2.Controls.Clear()
                        My.Forms.MainForm.CalibSplitter.Panel2Collapsed = True

                    End If

                Else

                    ' With two pages, the page hosting the editor is removed. With a single page,
                    ' the page is emptied and the tab control is hidden instead of removing the
                    ' last page.
                    If (My.Forms.MainForm.CalibTab.TabPages.Count = 2) Then

                        If ApplicationState.CalibrationEditors(i_idx).Parent.Equals(My.Forms.MainForm.CalibTab.TabPages.Item(0)) Then

                            My.Forms.MainForm.CalibTab.TabPages.RemoveAt(0)

                        Else

                            My.Forms.MainForm.CalibTab.TabPages.RemoveAt(1)

                        End If

                    Else

                        My.Forms.MainForm.CalibTab.TabPages.Item(0).Controls.Clear()
                        My.Forms.MainForm.CalibTab.Visible = False

                    End If

                End If

            End If

            ' Runs after the layout change, so it works on the panels and tabs as they now stand.
            Call AdjustMinimumWidth()

            ' Because And is used rather than AndAlso, CountNonReferenceWindows is always called.
            ' Passing fCancellazioneProibita True stops the panel layout from being reapplied even
            ' when no non-reference window remains.
            If (CalibrationWindowManager.CountNonReferenceWindows() = 0 And fCancellazioneProibita = False) Then Call StartupModule.ApplyPanelLayout()

            Dim fRetVal_Salvataggio As Boolean = False
            ' Stores this slot's editor directory under the Editor/Path setting.
            ' fRetVal_Salvataggio is not checked afterwards.
            Call StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, _
                                                             DeviceUtilities.TSK_EDITOR, "Editor", "Path", _
                                                             ApplicationState.Calibrations(i_idx).DIRTROVATA_EDITOR, _
                                                             fRetVal_Salvataggio, False)

            ' *******************************************************************************

            TmpRetVal_Boolean = My.Forms.MainForm.MainToolStripDev.Enabled
            ' The device toolbar is disabled during the communication reset and then restored to
            ' whatever state it had before, not forced back on.
            My.Forms.MainForm.MainToolStripDev.Enabled = False
            Call CalibrationHelpers.ResetFormCommunication(i_idx)
            My.Forms.MainForm.MainToolStripDev.Enabled = TmpRetVal_Boolean

            ' *******************************************************************************

            ' Liberazione Oggetti base

            ApplicationState.Calibrations(i_idx).ECTCommObj.Dispose()
            ' Both per-slot objects are disposed only after ResetFormCommunication has run for
            ' this slot.
            ApplicationState.Calibrations(i_idx).CalibJalvaNoObj.Dispose()

            ' ***************************************************************************************
            ' ***************************************************************************************

            Dim b_RetVal As Boolean = False

            ' Scans the other slots for one that is loaded, has TabelType 1 and has initialised
            ' communication, stopping at the first match. Example: with slots 0 to 3, closing slot
            ' 1 while slot 2 meets all three conditions sets b_RetVal True.
            For nIdx As Integer = 0 To CShort(UBound(ApplicationState.Calibrations))

                If (nIdx <> i_idx) Then

                    If ApplicationState.Calibrations(nIdx).FormLoaded Then
                        If (ApplicationState.Calibrations(nIdx).BasicCalibrationInfo.TabelType = 1) Then
                            If ApplicationState.Calibrations(nIdx).ComunicazioneInizializzata Then
                                b_RetVal = True
                                Exit For
                            End If
                        End If
                    End If

                End If

            Next

            ' Only when no such slot exists does the server get closed, by calling
            ' SCO_ChiudiServerComunicazione on every slot whose ECTCommObj is not Nothing.
            If (b_RetVal = False) Then

                For nIdx As Integer = 0 To CShort(UBound(ApplicationState.Calibrations))
                    If (ApplicationState.Calibrations(nIdx).ECTCommObj IsNot Nothing) Then ApplicationState.Calibrations(nIdx).ECTCommObj.SCO_ChiudiServerComunicazione()
                Next

            End If

            ' ***************************************************************************************
            ' ***************************************************************************************

        End If

    End Sub


    ''' <summary>
    ''' Refreshes the localized menus, the main menu state and the IP status. It then reapplies the
    ''' array view to each loaded slot, passing that slot's vector flag.
    ''' </summary>
    Public Sub RefreshLoadedForms()

        Call MenuLocalizer.UpdateCalibrationMenus()
        Call MenuLocalizer.UpdateMainMenuState()
        Call StatusBarIpUpdater.UpdateIpStatus()

        '----------------------------------------------------

        Dim nGridIdx As Integer = UBound(ApplicationState.Calibrations)

        ' Slots whose FormLoaded is False are skipped, so unused slots never reach
        ' SetArrayCalibrationView.
        For i As Integer = 0 To nGridIdx
            If (ApplicationState.Calibrations(i).FormLoaded = True) Then
                Call CalibrationGridModule.SetArrayCalibrationView(i, CalibrationGridModule.IsVectorFlagSet(i))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Prepares a slot for closing: confirms a pending array edit, then handles it by TabelType.
    ''' Type 0 asks to save and may cancel; type 1 shows the calibration page. After that it clears
    ''' the modified flag, saves map visibility, hides the grid filter and resets the view.
    ''' </summary>
    Public Sub LoadObjectData(ByVal i_idx As Integer, ByRef fCancellazioneUtente As Boolean, ByVal fCancellazioneProibita As Boolean)

        Try

            ' While a download is in progress, closing is refused by raising the cancel flag
            ' before anything is touched.
            If CalibrationGridModule.IsDownloadInProgress Then
                fCancellazioneUtente = True
                Exit Sub
            End If

            Dim indice_oggetto As Integer = ApplicationState.Calibrations(i_idx).indice_oggetto
            Call CalibrationGridModule.ConfirmArrayEdit(My.Forms.MainForm, i_idx, indice_oggetto)

            ' A TabelType other than 0 or 1 takes neither branch and goes straight to the common
            ' reset steps.
            Select Case ApplicationState.Calibrations(i_idx).BasicCalibrationInfo.TabelType
                Case 0
                    Call CalibrationGridModule.ConfirmSaveCalibration(i_idx, ApplicationState.Calibrations(i_idx).BasicCalibrationInfo.TabelType, fCancellazioneUtente, fCancellazioneProibita)
                    ' On cancel the method returns before StatoDatiModificati is cleared, so the
                    ' slot keeps its modified state.
                    If fCancellazioneUtente Then Exit Sub
                Case 1
                    Call CalibrationGridModule.ShowCalibrationPage(i_idx)
            End Select

            ' Cleared only after the save question has been answered without cancelling.
            ApplicationState.Calibrations(i_idx).StatoDatiModificati = False
            Call CalibrationWindowManager.SaveMapVisibilitySettings(i_idx)
            Call CalibrationGridModule.HideGridFilter(i_idx)
            CalibrationGridModule.IsLoaded = True
            CalibrationGridModule.IsLoaded = False
            Call CalibrationManager.ResetCalibrationView(i_idx)

        Catch ex As Exception

            ' Exceptions are only logged. fCancellazioneUtente keeps the value it had at that
            ' point, so a failure with the flag still False lets SetSpin_Pronta carry on with
            ' teardown.
            CommonModuleAC.SuperDebugPrint(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Records the current cell's breakpoint row and column and the selected cells in the editor's
    ''' SituazioneArrayCalibrazione. Apply_SettaggioBP later uses the same Currow, CurCol and
    ''' Selezionati fields to restore the highlight.
    ''' </summary>
    Public Sub SaveGridSelection(ByVal nIdx As Integer)

        ' Memorizzo dove sono sulla griglia dei dati

        ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetCurrentCellBPsIndexes(ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.Currow, _
                                                                                      ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.CurCol)
        ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetSelectedCells(ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.Selezionati)

    End Sub

    ''' <summary>
    ''' Applies a breakpoint change for object indice_oggetto_modificato and remembers that index in
    ''' the slot. The grid, charts, toolbar and highlight are rebuilt only when the vector flag is
    ''' set. The descriptor and comparison refreshes at the end always run.
    ''' </summary>
    Public Sub Apply_SettaggioBP(ByVal nIdx As Integer, ByVal indice_oggetto_modificato As Integer, ByVal fTastoFunzione As Boolean, Optional ByVal fForceUpdate As Boolean = False)

        ApplicationState.Calibrations(nIdx).MEMO_indice_oggetto_modificato = indice_oggetto_modificato

        Dim fSpin As Boolean = CalibrationGridModule.IsVectorFlagSet(nIdx)

        ' fForceUpdate bypasses the edit-phase check, so sorting and breakpoint visibility can be
        ' refreshed outside edit phase.
        If (CalibrationGridModule.AreBpsInEditPhase(nIdx) Or fForceUpdate) Then

            GridCalibration.ApplyMonotonicSort(nIdx, indice_oggetto_modificato, fSpin, False)
            GridCalibration.RefreshBreakpointVisibility(nIdx, indice_oggetto_modificato, fSpin, False)

        End If

        If (fSpin = True) Then

            Call CalibrationGridModule.RecalculateObjectGrid(nIdx, indice_oggetto_modificato)
            Call CalibrationGridModule.RefreshGridSelection(nIdx)

            ' *** Tolgo evidenza delle eventuali celle selezionate nella griglia principale
            Call ApplicationState.CalibrationEditors(nIdx).Grid_Filter.AzzeraColoreBpSelezionato(indice_oggetto_modificato)

            ' *******************************************************************************
            ' *** Svaluto il contenuto della prima colonna ed eseguo il refresh della griglia
            ' *******************************************************************************

            ApplicationState.Calibrations(nIdx).MandatoryGridRefresh = True

            ' Entries 1 and 2 of the cached X values are emptied together with
            ' MandatoryGridRefresh, invalidating them ahead of the refresh calls that follow.
            ApplicationState.Calibrations(nIdx).LastDatoX_Grid(1) = ""
            ApplicationState.Calibrations(nIdx).LastDatoX_Grid(2) = ""

            Call CalibrationGridModule.ResetSelectionForDevice(nIdx)
            Call StripChartHelper.BuildStripChart(nIdx)
            Call Surface3dEditor.RefreshChart(nIdx)

            ' ------------------------------------------------------------------------------------------------------------------

            Call CalibrationGridModule.UpdateToolbarState(nIdx, indice_oggetto_modificato)
            Call CalibrationGridModule.UpdateCorrectionDisplay(nIdx)

            ' *******************************************************************************

            ' *** Evidenzio in giallo il QP che è stato settato

            ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto_modificato, _
                                                       ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.Currow, _
                                                       ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.CurCol)

            ' The current cell is kept before ClearSelection and then reselected and reassigned.
            ' If there is no current cell, the grid is simply left with nothing selected before
            ' SetSelectedCells.
            Dim TMP_CurrentCell As System.Windows.Forms.DataGridViewCell = ApplicationState.CalibrationEditors(nIdx).Grid_Filter.CurrentCell

            ApplicationState.CalibrationEditors(nIdx).Grid_Filter.ClearSelection()

            If (IsNothing(TMP_CurrentCell) = False) Then

                TMP_CurrentCell.Selected = True
                ApplicationState.CalibrationEditors(nIdx).Grid_Filter.CurrentCell = TMP_CurrentCell

            End If

            ' *** Evidenzio in giallo il BP che è stato settato

            ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetSelectedCells(indice_oggetto_modificato, _
                                              ApplicationState.CalibrationEditors(nIdx).SituazioneArrayCalibrazione.Selezionati)


        End If

        ' UpdateBpSelection runs only on the function-key path, and the vector flag decides
        ' whether its grid selection and toolbar are refreshed too.
        If (fTastoFunzione = True) Then Call UpdateBpSelection(nIdx, fSpin)

        Call RefreshObjectDescriptor(nIdx)
        ' Uses the slot's current indice_oggetto, which can differ from the
        ' indice_oggetto_modificato passed in.
        Call ComparisonModule.RecalculateCalibrationPair(nIdx, ApplicationState.Calibrations(nIdx).indice_oggetto)

    End Sub

    ''' <summary>
    ''' Restarts the calibration session for the slot's current object. This happens only when that
    ''' object index is positive, ItemFlags for the slot's TabelType is False and the vector does
    ''' not match its default.
    ''' </summary>
    Public Sub UpdateBpSelection(ByVal nIdx As Integer, ByVal flag_aggiorna_quote As Boolean)

        Dim i_bp_idx As Integer = ApplicationState.Calibrations(nIdx).indice_oggetto

        ' Index 0 means no object is selected, so nothing is done.
        If (i_bp_idx = 0) Then Exit Sub

        If CalibrationGridModule.ItemFlags(ApplicationState.Calibrations(nIdx).BasicCalibrationInfo.TabelType) = False Then
            If CalibrationGridModule.IsVectorMatchingDefault(nIdx, i_bp_idx) = False Then
                ' *******************************************************************


                If (i_bp_idx > 0) Then

                    Call CalibrationGridModule.StartCalibrationSession(My.Forms.MainForm, nIdx, i_bp_idx, False)
                    ' flag_aggiorna_quote controls both follow-up refreshes: RebuildBpHeaders
                    ' passes True, while Apply_SettaggioBP passes its vector flag.
                    If flag_aggiorna_quote Then Call CalibrationGridModule.RefreshGridSelection(nIdx)
                    If flag_aggiorna_quote Then Call CalibrationGridModule.UpdateToolbarState(nIdx, i_bp_idx)

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the breakpoint headers of the current object. When the current cell is in row 0 it
    ''' handles Bp1, and in column 0 it handles Bp2. Headers are read from the side grids, the view
    ''' is refreshed with the cell parked at (1,1), and then the cursor and header texts are
    ''' restored.
    ''' </summary>
    Public Sub RebuildBpHeaders(ByVal nIdx As Integer)

        ' When rebuilding is suppressed, or no object is selected, the grid and headers are left
        ' untouched.
        If IsRebuildSuppressed Then Exit Sub

        Dim nCurRow As Integer, nCurCol As Integer
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(nIdx).indice_oggetto

        If (indice_oggetto = 0) Then Exit Sub

        ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetCurrentCellBPsIndexes(nCurRow, nCurCol)

        If (nCurRow = 0) Then

            ' ProtonicReversal swaps the sources: Bp1 comes from BPGrid_Column0 rows instead of
            ' BPGrid_Row0 cells. Example: Bp1Count 3 without reversal copies Row0 cells 0, 1 and 2
            ' into headers 1, 2 and 3.
            If ApplicationState.CalibrationEditors(nIdx).Grid_Filter.ProtonicReversal Then
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
                    ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetBp1HeaderText(nBp, CStr(CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Column0, DataGridView).Rows(nBp - 1).Cells(0).Value))
                Next
            Else
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
                    ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetBp1HeaderText(nBp, CStr(CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Row0, DataGridView).Rows(0).Cells(nBp - 1).Value))
                Next
            End If

        ElseIf (nCurCol = 0) Then

            If ApplicationState.CalibrationEditors(nIdx).Grid_Filter.ProtonicReversal Then
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetBp2HeaderText(nBp, CStr(CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Row0, DataGridView).Rows(0).Cells(nBp - 1).Value))
                Next
            Else
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetBp2HeaderText(nBp, CStr(CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Column0, DataGridView).Rows(nBp - 1).Cells(0).Value))
                Next
            End If

        End If

        ' The cursor is parked on cell (1,1) for clamping, visibility and layout. It is then put
        ' back to the saved row and column, and the chart layout is recomputed for that position.
        ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, 1, 1)
        Call CalibrationGridModule.ClampGridValues(nIdx)
        Call GridCalibration.RefreshBreakpointVisibility(nIdx, indice_oggetto, True, False)
        Call CalibrationGridModule.UpdateChartLayout(nIdx, indice_oggetto)
        Call CalibrationGridModule.RefreshGridSelection(nIdx)
        ApplicationState.CalibrationEditors(nIdx).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, nCurRow, nCurCol)
        Call CalibrationGridModule.UpdateChartLayout(nIdx, indice_oggetto)

        ' Re-allows selection-change handling for the slot once the cursor is back in place.
        ApplicationState.Calibrations(nIdx).selchange_proibito = False

        ' Charts and the toolbar are rebuilt only for slots whose vector flag is set, matching the
        ' branch in Apply_SettaggioBP.
        If CalibrationGridModule.IsVectorFlagSet(nIdx) Then
            Call CalibrationGridModule.ResetSelectionForDevice(nIdx)
            Call StripChartHelper.BuildStripChart(nIdx)
            Call Surface3dEditor.RefreshChart(nIdx)
            Call CalibrationGridModule.UpdateToolbarState(nIdx, indice_oggetto)
        End If

        ' Mirrors the first header block in reverse, writing the Grid_Filter header texts back
        ' into the side grids. This way the side grids show the headers as they stand after the
        ' refresh calls above.
        If (nCurRow = 0) Then

            If ApplicationState.CalibrationEditors(nIdx).Grid_Filter.ProtonicReversal Then
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
                    CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Column0, DataGridView).Rows(nBp - 1).Cells(0).Value = ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetBp1HeaderText(nBp)
                Next
            Else
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
                    CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Row0, DataGridView).Rows(0).Cells(nBp - 1).Value = ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetBp1HeaderText(nBp)
                Next
            End If

        ElseIf (nCurCol = 0) Then

            If ApplicationState.CalibrationEditors(nIdx).Grid_Filter.ProtonicReversal Then
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
                    CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Row0, DataGridView).Rows(0).Cells(nBp - 1).Value = ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetBp2HeaderText(nBp)
                Next
            Else
                For nBp As Integer = 1 To CType(ApplicationState.Calibrations(nIdx).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
                    CType(ApplicationState.CalibrationEditors(nIdx).BPGrid_Column0, DataGridView).Rows(nBp - 1).Cells(0).Value = ApplicationState.CalibrationEditors(nIdx).Grid_Filter.GetBp2HeaderText(nBp)
                Next
            End If

        End If

        ' Always asks for the grid selection and toolbar update, then refreshes the checksum
        ' label.
        Call UpdateBpSelection(nIdx, True)
        Call RefreshObjectDescriptor(nIdx)

    End Sub

    ''' <summary>
    ''' Fills a fresh descriptor and the breakpoint indexes through ReadChecksum. Of those indexes,
    ''' only bp2_idx is passed on to ShowChecksumLabel.
    ''' </summary>
    Public Sub RefreshObjectDescriptor(ByVal nIdx As Integer)

        Dim bp1_idx As Integer, bp2_idx As Integer
        Dim GuiObjDescriptor As New OggettoDescrittoreClassFromDatabase

        Call CalibrationGridModule.ReadChecksum(nIdx, GuiObjDescriptor, bp1_idx, bp2_idx, False)
        Call CalibrationGridModule.ShowChecksumLabel(nIdx, GuiObjDescriptor, bp2_idx)

    End Sub

End Module
End Namespace
