' Turns toolbar button keys into actions on a calibration-array display: editing grid values
' through the shared calibration editor, switching chart views, driving the animated working-point
' marker, and writing or undoing array changes. HandleToolbarCommand is the single entry point; it
' locates the control's window object and then dispatches on the key, calling ResetAnimationGraph
' or ToggleAnimation for the animation buttons. The four edit keys all run the same chain:
' pre-edit hook, readiness check, byte-table build, editor initialisation, the editor's key filter
' with a mode number, copying the modified data back, table rebuild and post-edit hook. Per-form
' state lives in AppState.DisplayState.FormStates(ArrayIndex), and the IsHandlingCommand flag must
' be cleared on every exit or later commands are ignored.
#Region " IMPORT "

Imports VallaLin
Imports GallaNor
Imports GallaNor.EvneZa
Imports TalvaLor
Imports ECTDbClassLibrary
Imports IxneLor
Imports LandaVik
Imports LorneDor.DBTextFields

#End Region

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements MelriZa.IDisplayControl

#Region " VARIABLES "

#End Region

#Region " PROPERTIES "

#End Region

#Region " METHODS"

    ''' <summary>
    ''' Changes the chart only when animation is both available and active and the window has a 2D
    ''' chart type above zero. SymbolClearingStatus acts as a latch, so a second reset with the
    ''' latch already set leaves the chart alone. The stability block at the end runs whatever the
    ''' animation flags are.
    ''' </summary>
    Private Sub ResetAnimationGraph(ctrlwin As VallaLin.CtrlWinClass)
        Dim constLine As Nevron.Chart.NAxisConstLine

        If animation_is_available And animation_is_active Then
            If ctrlwin.TwoDChartType > 0 Then
                ' Once the latch is set, later calls skip the label, const-line and refresh work
                ' until other code clears it.
                If Not AppState.DisplayState.FormStates(ArrayIndex).SymbolClearingStatus Then
                    AppState.DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = True
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato_Graph = "no"
                    StripGrafico.Labels(0).Text = ""
                    StripGrafico.Labels(0).Visible = False
                    Try
                        ' Only the first const line on the primary X axis is moved, and a chart
                        ' without one is left untouched. Its new value sits 1000 below the stored
                        ' AssexGraficoMin, for example a minimum of 0 gives -1000.
                        If StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Count > 0 Then
                            constLine = StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
                            constLine.Value = AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin - 1000
                        End If
                    Catch ex As Exception
                        ' Chart access errors are only printed, so the Refresh below still runs.
                        SuperDebugPrint(ex.Message)
                    End Try
                    StripGrafico.Refresh()
                End If
            End If
            ' Restores the grid colour whenever animation is available and active, even when the
            ' chart type is 0 or the latch was already set.
            Ripristina_colore_ex_breakpoint_attivo_in_Grid()
        End If

        ' An unstable array is forced back to Stable and the SplitGridE2D panel is hidden, whether
        ' or not animation is on.
        If Stability = LorneNex.ArrayStabilitylevels.Unstable Then
            Stability = LorneNex.ArrayStabilitylevels.Stable
            SplitGridE2D.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Flips animation_is_active and shows the new state through the highlight on the BUTTON20
    ''' toolbar item. Switching off can clear the chart marker; switching on only resets the grid
    ''' tracking fields and leaves the chart and the latch untouched.
    ''' </summary>
    Private Sub ToggleAnimation(ctrlwin As VallaLin.CtrlWinClass)
        Dim constLine As Nevron.Chart.NAxisConstLine
        Dim item As ToolStripItem

        If animation_is_active Then
            animation_is_active = False
            ' Both branches change the flag before this visibility update.
            SetVisibilityOfAnimationRelatedCommandAndValues()
            If ctrlwin.TwoDChartType > 0 Then
                ' The same latch as in ResetAnimationGraph applies here. If it is already set when
                ' animation is turned off, the last-grid values and the found row and column are
                ' not cleared either. This branch clears Labels(1), whereas ResetAnimationGraph
                ' clears Labels(0).
                If Not AppState.DisplayState.FormStates(ArrayIndex).SymbolClearingStatus Then
                    AppState.DisplayState.FormStates(ArrayIndex).SymbolClearingStatus = True
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato_Graph = "no"
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato1_Grid = ""
                    AppState.DisplayState.FormStates(ArrayIndex).LastDato2_Grid = ""
                    AppState.DisplayState.FormStates(ArrayIndex).Lastr_trovato = 0
                    AppState.DisplayState.FormStates(ArrayIndex).Lastc_trovato = 0
                    StripGrafico.Labels(1).Text = ""
                    StripGrafico.Labels(1).Visible = False
                    Try
                        If StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Count > 0 Then
                            constLine = StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
                            ' The marker is moved 1000 below AssexGraficoMin, as in
                            ' ResetAnimationGraph.
                            constLine.Value = AppState.DisplayState.FormStates(ArrayIndex).AssexGraficoMin - 1000
                        End If
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                    StripGrafico.Refresh()
                End If
            End If
            ' Runs on every switch-off, even when the chart type is 0 or the latch was set.
            Ripristina_colore_ex_breakpoint_attivo_in_Grid()
            ' The item is looked up by key in ToolStripOnLine, so that strip must contain a
            ' "BUTTON20" item for the highlight calls to work.
            item = ToolStripOnLine.Items("BUTTON20")
            ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(item)
        Else
            animation_is_active = True
            SetVisibilityOfAnimationRelatedCommandAndValues()
            ' Turning animation on starts from empty last-grid values and zero row and column
            ' indexes.
            AppState.DisplayState.FormStates(ArrayIndex).LastDato1_Grid = ""
            AppState.DisplayState.FormStates(ArrayIndex).LastDato2_Grid = ""
            AppState.DisplayState.FormStates(ArrayIndex).Lastr_trovato = 0
            AppState.DisplayState.FormStates(ArrayIndex).Lastc_trovato = 0
            item = ToolStripOnLine.Items("BUTTON20")
            ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(item)
        End If
    End Sub

#End Region

#Region " EVENTS "

#End Region

#Region " FUNCTION "

    ''' <summary>
    ''' sender is the toolbar item key, not an object. Keys that match no Case do nothing except go
    ''' through the re-entry guard.
    ''' </summary>
    Private Sub HandleToolbarCommand(sender As String)

        Dim row_c As Integer, col_c As Integer
        Dim r_trovato As Integer, c_trovato As Integer
        Dim byte_array() As Byte

        Dim vbGridObj As GallaNor.ScaleConverter, num_stringa As String
        Dim num_stringa_decimal_part As String, str1 As String
        Dim CellRange As List(Of GallaNor.EvneZa.GridBPsIndexes), CurrentCellValue As Double, CurrentCellMinValue As Double, new_current_value As Double, new_current_min_value As Double
        Dim new_CurrentVMIndex As String, new_CurrentVMIndex_decimal_part As String, new_CurrentVMGIndex As String, new_VMArray As Double()
        Dim new_CurrentVMIndex2 As String, new_CurrentVMIndex2_decimal_part As String, new_CurrentVMGIndex2 As String, new_VMArray2() As Double

        Dim ctrlwin_local As VallaLin.CtrlWinClass
        Dim m_key_c As GallaNor.EvneZa.ModifiedByteInfo()
        Dim Propagated As Boolean


        ' A command that arrives while another is being handled is dropped, not queued.
        If IsHandlingCommand Then
            Exit Sub
        Else
            IsHandlingCommand = True

        End If

        ' The current cell is read before dispatch. In the BUTTON03/BUTTON303 branch col_c is
        ' overwritten and reused as the editor mode argument.
        Call GetCurrentCellPosition(row_c, col_c)

        Try
            ' If the lookup throws, the guard is cleared and the command is abandoned before any
            ' branch runs.
            ctrlwin_local = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            IsHandlingCommand = False
            Exit Sub
        End Try

        Select Case sender
            ' Every working value is given a defined start before the readiness check and the
            ' editor receive it.
            Case "BUTTON01" 'VALORE INPUT DIRETTO
                vbGridObj = New GallaNor.ScaleConverter
                num_stringa = "" : num_stringa_decimal_part = "" : str1 = "" : CellRange = New List(Of GallaNor.EvneZa.GridBPsIndexes) : CurrentCellValue = 0 : CurrentCellMinValue = 0 : new_current_value = 0 : new_current_min_value = 0
                new_CurrentVMIndex = "" : new_CurrentVMIndex_decimal_part = "" : new_CurrentVMGIndex = "" : new_VMArray = New Double() {}
                new_CurrentVMIndex2 = "" : new_CurrentVMIndex2_decimal_part = "" : new_CurrentVMGIndex2 = "" : new_VMArray2 = New Double() {}
                ' The pre-edit hook runs before the readiness check, so it runs even when the edit
                ' is then refused.
                PrimaDiModificaSu_Grid_New()
                ' If the readiness check returns False, the rest of the branch is skipped and
                ' selchange_proibito is never set.
                If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2) Then
                    ' selchange_proibito stays True across the whole editor round trip and is set
                    ' back to False whether or not the edit is accepted.
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
                    byte_array = New Byte() {}
                    ' The byte table starts empty and is filled by CreaTabella0Based, sized by the
                    ' form's num_bytes_tabella.
                    CreaTabella0Based(byte_array, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)

                    m_key_c = New GallaNor.EvneZa.ModifiedByteInfo() {}
                    ' Propagated starts from the current DataModified. It is copied back only
                    ' after an accepted edit, so a refused edit leaves DataModified as it was.
                    Propagated = DataModified
                    ' Loads the shared editor with this control's base state, descriptor, content,
                    ' byte table and limits, the breakpoint counts and the read-only flag. The
                    ' byte order comes from the device entry of the first server node, and only
                    ' ServerNodes(0) is used.
                    App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, m_key_c, App.Devices.MdiController.ServerNodes(0).ECTCommObj,
                                        App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex,
                                        ArrayContent, byte_array, Propagated, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex,
                                        ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count,
                       IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)



                    ' BUTTON01 passes mode 5. The editor works on the active child form and
                    ' returns True only when an edit was applied.
                    If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, _allowEditing, 5,
                                             r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2,
                                             correzione_assoluta_valore, correzione_percentuale_valore,
                                             Valore_input_diretto) Then


                        ' Order matters. The editor's results go back into ArrayContent,
                        ' byte_array, Propagated and m_key_c first, then the value table is
                        ' rebuilt from the updated bytes, and only then is DataModified updated
                        ' and the post-edit hook run.
                        Call App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, byte_array, Propagated, m_key_c)
                        Call RiCreaTabellaValori(byte_array)

                        DataModified = Propagated
                        DopoModificaSu_Grid_New()

                    End If
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
                End If

            ' Identical to BUTTON01 except that the editor gets mode 6.
            Case "BUTTON02"
                vbGridObj = New GallaNor.ScaleConverter
                num_stringa = "" : num_stringa_decimal_part = "" : str1 = "" : CellRange = New List(Of GallaNor.EvneZa.GridBPsIndexes) : CurrentCellValue = 0 : CurrentCellMinValue = 0 : new_current_value = 0 : new_current_min_value = 0
                new_CurrentVMIndex = "" : new_CurrentVMIndex_decimal_part = "" : new_CurrentVMGIndex = "" : new_VMArray = New Double() {}
                new_CurrentVMIndex2 = "" : new_CurrentVMIndex2_decimal_part = "" : new_CurrentVMGIndex2 = "" : new_VMArray2 = New Double() {}
                PrimaDiModificaSu_Grid_New()
                If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2) Then
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True

                    byte_array = New Byte() {}
                    CreaTabella0Based(byte_array, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)

                    m_key_c = New GallaNor.EvneZa.ModifiedByteInfo() {}
                    Propagated = DataModified
                    App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, m_key_c, App.Devices.MdiController.ServerNodes(0).ECTCommObj,
                                        App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex,
                                        ArrayContent, byte_array, Propagated, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex,
                                        ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count,
                       IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)

                    If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, _allowEditing, 6,
                                             r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2,
                                             correzione_assoluta_valore, correzione_percentuale_valore,
                                             Valore_input_diretto) Then


                        Call App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, byte_array, Propagated, m_key_c)
                        Call RiCreaTabellaValori(byte_array)
                        DataModified = Propagated
                        DopoModificaSu_Grid_New()

                    End If
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
                End If


            ' Both keys share one branch and differ only in the mode given to the editor: 8 for
            ' BUTTON303 and 1 for BUTTON03.
            Case "BUTTON03", "BUTTON303"
                vbGridObj = New GallaNor.ScaleConverter
                num_stringa = "" : num_stringa_decimal_part = "" : str1 = "" : CellRange = New List(Of GallaNor.EvneZa.GridBPsIndexes) : CurrentCellValue = 0 : CurrentCellMinValue = 0 : new_current_value = 0 : new_current_min_value = 0
                new_CurrentVMIndex = "" : new_CurrentVMIndex_decimal_part = "" : new_CurrentVMGIndex = "" : new_VMArray = New Double() {}
                new_CurrentVMIndex2 = "" : new_CurrentVMIndex2_decimal_part = "" : new_CurrentVMGIndex2 = "" : new_VMArray2 = New Double() {}
                PrimaDiModificaSu_Grid_New()
                If Grid_Key_Filter_Edit_Data_ready(ArrayIndex, -1, -1, r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2) Then
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = True
                    byte_array = New Byte() {}
                    CreaTabella0Based(byte_array, AppState.DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)

                    m_key_c = New GallaNor.EvneZa.ModifiedByteInfo() {}
                    Propagated = DataModified
                    App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(ArrayIndex).Base, m_key_c, App.Devices.MdiController.ServerNodes(0).ECTCommObj,
                                        App.Devices.MdiController.DeviceXmlStore, Me, Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex,
                                        ArrayContent, byte_array, Propagated, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(ArrayIndex).Base.Devicename).LSBMSB, FirstOffset, EndIndex,
                                        ColumnLimit(), RowLimit(), Descriptor.Bp2Count, Descriptor.Bp1Count,
                       IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)

                    If sender = "BUTTON303" Then
                        ' The cell column read at the start is lost from here on; col_c now
                        ' carries the mode.
                        col_c = 8
                    Else
                        col_c = 1
                    End If

                    If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, _allowEditing, col_c,
                                             r_trovato, c_trovato, vbGridObj, CurrentCellValue, CurrentCellMinValue, num_stringa, num_stringa_decimal_part, str1, CellRange, new_current_value, new_current_min_value, new_CurrentVMIndex, new_CurrentVMIndex_decimal_part, new_CurrentVMGIndex, new_VMArray, new_CurrentVMIndex2, new_CurrentVMIndex2_decimal_part, new_CurrentVMGIndex2, new_VMArray2,
                                             correzione_assoluta_valore, correzione_percentuale_valore,
                                             Valore_input_diretto) Then

                        Call App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, byte_array, Propagated, m_key_c)
                        Call RiCreaTabellaValori(byte_array)
                        DataModified = Propagated
                        DopoModificaSu_Grid_New()

                    End If
                    AppState.DisplayState.FormStates(ArrayIndex).selchange_proibito = False
                End If

            ' Uses the window object found above, so it only runs when the lookup succeeded.
            Case "BUTTON23"
                ResetAnimationGraph(ctrlwin_local)
            ' Each view button calls its view change and then calls Visibile_ExitStyle(True) on
            ' the display form at ArrayIndex.
            Case "BUTTON11"
                SwitchTo2DSingleCurve()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)
            Case "BUTTON12"
                SwitchTo2DGridChart()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)

            Case "BUTTON13"
                SwitchToAlternateChart()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)
            Case "BUTTON14"
                Show3DView()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)
            Case "BUTTON10"
                ToggleGridVisibility()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)

            ' Toggles animation and then calls Visibile_ExitStyle(True), like the view buttons.
            Case "BUTTON20"
                ToggleAnimation(ctrlwin_local)
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)
            Case "BUTTON201"
                AlternaFollowsWorkingPoint()
                AppState.DisplayState.DisplayForms(ArrayIndex).Visibile_ExitStyle(True)

            ' Writing is checked against the item in ToolStripVettore, not ToolStripOnLine, and
            ' also requires DataModified, so a write with no pending change does nothing.
            Case "BUTTON08"
                If GetToolbarItemEnable(ToolStripVettore.Items(sender)) Then
                    If DataModified = True Then
                        Scrivi_ARRAY_MACRO()
                    End If
                End If
            ' Undo checks only that the item is enabled, not DataModified.
            Case "BUTTON09"
                If GetToolbarItemEnable(ToolStripVettore.Items(sender)) Then

                    Annulla_modifiche_ARRAY_MACRO()
                End If

            ' Restoring the pre-confirmation state is also gated only by the item's enabled state.
            Case "BUTTON24" ' Riprendo situazione prima della conferma.
                If GetToolbarItemEnable(ToolStripVettore.Items(sender)) Then

                    RiprendoSituazionePrimaDellaConferma()
                End If

            Case Else

        End Select
        ' Releases the re-entry guard for every handled key, including ones that matched no Case.
        IsHandlingCommand = False

    End Sub

#End Region

End Class
End Namespace
