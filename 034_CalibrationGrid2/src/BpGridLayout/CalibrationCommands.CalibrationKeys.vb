' Handles the calibration editor's keyboard shortcuts, an external notes editor, and two commands
' that apply table edits or switch the strip chart on and off. Every routine takes a strip index
' and uses it to reach the same slot in ApplicationState.Calibrations (the data) and
' ApplicationState.CalibrationEditors (the editor UI). Key handling turns keys into toolbar-button
' commands or into changes of the grid's breakpoint selection. The plus and minus keys keep tick
' counters in module-level fields between calls, so the step size grows while a key is held down.
' UpdateToolbarState reads the current chart visibility and flips it, keeping toolbar highlights
' and the descriptor's TwoDChartIsVisible flag matching.
Imports System.IO
Imports App.State
Imports LandaVik
Imports GallaNor

Namespace BpGridLayout
Partial Module CalibrationCommands

    ''' <summary>
    ''' Round-trips the calibration notes through a temporary .RTF file opened in ECTRTFEditor.exe
    ''' under the installation Bin folder. The notes are changed, and the table flagged as modified,
    ''' only when the edited text differs from the original. If the editor executable is missing,
    ''' nothing happens at all.
    ''' </summary>
    Public Sub EditNotesExternally(ByVal IndiceCampioneCorrente As Integer)
        Dim idx1 As Int32 = IndiceCampioneCorrente
        ' An unloaded calibration has no notes to edit, so the method leaves before touching the
        ' form or the file system.
        If ApplicationState.Calibrations(idx1).CalibrazioneCaricata = False Then Exit Sub
        'copia della nota al contesto corrente (da fare prima)
        Dim NotaIniziale As String = ApplicationState.Calibrations(idx1).Notes
        If File.Exists(Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe") = True Then
            ' The main form stays disabled for the whole editor session. It is turned back on
            ' further down, after both Try blocks, so a caught exception cannot leave it disabled.
            My.Forms.MainForm.Enabled = False
            Dim nomefile As String = ""
            Try
                ' GetTempFileName creates an empty file. Moving it to the same base name with an
                ' .RTF extension keeps the name unique, and nomefile is then pointed at the
                ' renamed path.
                nomefile = Path.GetTempFileName
                System.IO.File.Move(nomefile, System.IO.Path.GetDirectoryName(nomefile) & "\" & System.IO.Path.GetFileNameWithoutExtension(nomefile) & ".RTF")
                nomefile = Path.GetDirectoryName(nomefile) & "\" & System.IO.Path.GetFileNameWithoutExtension(nomefile) & ".RTF"
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ' If GetTempFileName threw, nomefile is still empty and the editor is not started.
            If nomefile <> "" Then
                Try
                    System.IO.File.WriteAllText(nomefile, NotaIniziale)
                    ' The file is read back right after this call. The third argument True matters
                    ' here, because the read depends on the editor having finished writing the
                    ' file by then.
                    LandaVik.ProcessAndWindowModule.ExecProcess(Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe", " /SLAVEMODE /HIDDENNAME " & StringModule.Virgolette & nomefile & StringModule.Virgolette, True)
                    Dim NotaFinale As String = System.IO.File.ReadAllText(nomefile)
                    System.IO.File.Delete(nomefile)
                    ' An unchanged text leaves both the notes and the modified flag untouched.
                    ' Closing the editor without edits therefore does not mark the table dirty.
                    If NotaFinale <> NotaIniziale Then
                        ApplicationState.Calibrations(idx1).Notes = NotaFinale
                        'forza una eventuale modifica
                        ApplicationState.SetTableModified(idx1, True)
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            My.Forms.MainForm.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Maps one key press on strip StripIndex to editor actions. `result` is the index passed to
    ''' the grid filter and used to pick the descriptor in OGGETTI_ARRAY. Escape returns at once.
    ''' Plus/minus and the arrow keys work only when the first grid row and first grid column both
    ''' have zero size, and no value text box has focus for plus/minus. Arrow keys also need BP
    ''' editing to be on. The function-key block at the end runs whatever the grid layout is.
    ''' </summary>
    Public Sub HandleCalibrationKey(ByVal StripIndex As Integer, ByVal result As Integer, ByVal Key As System.Windows.Forms.Keys, ByVal isControl As Integer)
        Dim idx1 As Int32 = StripIndex
        Dim MyCalibC As DalmeTra.CalibC = ApplicationState.CalibrationEditors(idx1)
        Dim CanFndShortCut As Boolean

        ' Escape only refreshes the chart view and skips all other handling.
        Select Case Key
            Case System.Windows.Forms.Keys.Escape
                RefreshChartView(idx1)

                Exit Sub
        End Select

        CanFndShortCut = False
        ' A positive height in the first row style, or a positive width in the first column style,
        ' sets CanFndShortCut. Both the plus/minus and the arrow-key blocks below are then
        ' skipped.
        If ApplicationState.CalibrationEditors(idx1).Grid_layout.RowStyles(0).Height > 0.0! Or ApplicationState.CalibrationEditors(idx1).Grid_layout.ColumnStyles(0).Width > 0.0! Then
            CanFndShortCut = True
        End If

        If CanFndShortCut = False Then
            ' Plus/minus are ignored while typing in the direct-input, absolute-correction or
            ' percent-correction boxes, so those keys still reach the text boxes.
            If MyCalibC.Valore_input_diretto.Focused = False And MyCalibC.correzione_assoluta_valore.Focused = False And MyCalibC.correzione_percentuale_valore.Focused = False Then
                ' The step grows with how long the key has been held. The hold start
                ' (LastRefreshTicks or LastScrollTicks) is reset whenever more than 100 ms have
                ' passed since the previous press. The elapsed hold time is then compared against
                ' multiples of 500 ms. Example: a press 1200 ms into a hold is above 1000 but not
                ' 1500, so dtCorr = 4. Anything beyond 3500 ms gives 128.
                Dim key_act_Time As Long = My.Computer.Clock.TickCount
                Dim MaxDelta As Integer = 500
                Select Case Key
                    Case System.Windows.Forms.Keys.OemMinus, System.Windows.Forms.Keys.Subtract
                        If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripVettore.Items("BUTTON02")) = True Then
                            If isControl = False Then
                                ' A gap over 100 ms since the last minus press counts as a new
                                ' press, so the hold timer restarts and the step drops back to 1.
                                If key_act_Time - RefreshStartTicks > 100 Then LastRefreshTicks = key_act_Time
                                Dim dtCorr As Integer = 1
                                If key_act_Time - LastRefreshTicks > MaxDelta * 7 Then
                                    dtCorr = 128
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 6 Then
                                    dtCorr = 64
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 5 Then
                                    dtCorr = 32
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 4 Then
                                    dtCorr = 16
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 3 Then
                                    dtCorr = 8
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 2 Then
                                    dtCorr = 4
                                ElseIf key_act_Time - LastRefreshTicks > MaxDelta * 1 Then
                                    dtCorr = 2
                                Else
                                    dtCorr = 1
                                End If
                                ' Both shared module values are set before HandleToolbarButton is
                                ' called, so they are in place when the button command runs.
                                CalibrationGrid2.CalibrationGridModule.CalibrationMinValue = 0
                                CalibrationGrid2.CalibrationGridModule.CalibrationMaxValue = dtCorr
                                ' Storing the time of this press lets the next auto-repeat press,
                                ' usually well under 100 ms later, keep the same hold start.
                                RefreshStartTicks = key_act_Time
                            Else
                                ' With the control flag set, only CalibrationMinValue is changed,
                                ' to 12. CalibrationMaxValue keeps whatever value it last had.
                                CalibrationGrid2.CalibrationGridModule.CalibrationMinValue = 12
                            End If
                            HandleToolbarButton(idx1, "BUTTON02")
                        End If
                    ' Mirrors the minus branch for BUTTON01. It keeps its own pair of tick fields
                    ' (ScrollStartTicks and LastScrollTicks), so holding plus and holding minus
                    ' are timed separately.
                    Case System.Windows.Forms.Keys.Oemplus, System.Windows.Forms.Keys.Add
                        If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripVettore.Items("BUTTON01")) = True Then
                            If isControl = False Then
                                If key_act_Time - ScrollStartTicks > 100 Then LastScrollTicks = key_act_Time
                                Dim dtCorr As Integer = 1
                                If key_act_Time - LastScrollTicks > MaxDelta * 7 Then
                                    dtCorr = 128
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 6 Then
                                    dtCorr = 64
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 5 Then
                                    dtCorr = 32
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 4 Then
                                    dtCorr = 16
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 3 Then
                                    dtCorr = 8
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 2 Then
                                    dtCorr = 4
                                ElseIf key_act_Time - LastScrollTicks > MaxDelta * 1 Then
                                    dtCorr = 2
                                Else
                                    dtCorr = 1
                                End If
                                CalibrationGrid2.CalibrationGridModule.CalibrationMinValue = 0
                                CalibrationGrid2.CalibrationGridModule.CalibrationMaxValue = dtCorr
                                ScrollStartTicks = key_act_Time
                            Else
                                CalibrationGrid2.CalibrationGridModule.CalibrationMinValue = 12
                            End If
                            HandleToolbarButton(idx1, "BUTTON01")
                        End If

                End Select

            End If
        End If

        If CanFndShortCut = False Then


            Select Case Key

                Case System.Windows.Forms.Keys.Left
                    ' Arrow navigation needs BP editing to be on. It also needs the other axis's
                    ' selection to be 0, meaning a whole Bp1 column (Left/Right) or Bp2 row
                    ' (Up/Down) is selected rather than a single cell.
                    If ApplicationState.Calibrations(idx1).BPsInFaseEditazione = True Then
                        If ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 = 0 Then
                            ' Indices are 1-based. Moving left is allowed only while the selection
                            ' is after the first visible Bp1 index.
                            If ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 > CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(idx1, result) Then
                                Dim newBP As Integer = ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1
                                ' Scans backwards for the nearest visible breakpoint. If none is
                                ' found, newBP keeps the current index and the same selection is
                                ' set again.
                                For bp As Int32 = ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 - 1 To CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp1Index(idx1, result) Step -1
                                    If ApplicationState.CalibrationEditors(idx1).Grid_Filter.GetBp1IsVisible(bp) = True Then
                                        newBP = bp
                                        Exit For
                                    End If
                                Next
                                ' The selection is replaced by a single entry. Its Bp2 index is 0,
                                ' so the whole Bp1 column stays selected.
                                Dim GBPI As New List(Of EvneZa.GridBPsIndexes)
                                Dim tmpGBPi As EvneZa.GridBPsIndexes
                                tmpGBPi.Bp2Index_Base1 = 0
                                tmpGBPi.Bp1Index_Base1 = newBP
                                GBPI.Add(tmpGBPi)
                                ApplicationState.CalibrationEditors(idx1).Grid_Filter.SetSelectedCells(result, GBPI)
                            End If
                        End If
                    End If
                Case System.Windows.Forms.Keys.Right
                    If ApplicationState.Calibrations(idx1).BPsInFaseEditazione = True Then
                        If ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 = 0 Then
                            ' The upper bound is Bp1Count of the descriptor at index `result`.
                            ' With 1-based indices, a selection equal to Bp1Count is already the
                            ' last breakpoint.
                            If ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 < DirectCast(ApplicationState.Calibrations(idx1).OGGETTI_ARRAY(result), OggettoDescrittoreClass).Bp1Count Then
                                Dim newBP As Integer = ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1
                                For bp As Int32 = ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 + 1 To DirectCast(ApplicationState.Calibrations(idx1).OGGETTI_ARRAY(result), OggettoDescrittoreClass).Bp1Count Step 1
                                    If ApplicationState.CalibrationEditors(idx1).Grid_Filter.GetBp1IsVisible(bp) = True Then
                                        newBP = bp
                                        Exit For
                                    End If
                                Next
                                Dim GBPI As New List(Of EvneZa.GridBPsIndexes)
                                Dim tmpGBPi As EvneZa.GridBPsIndexes
                                tmpGBPi.Bp2Index_Base1 = 0
                                tmpGBPi.Bp1Index_Base1 = newBP
                                GBPI.Add(tmpGBPi)
                                ApplicationState.CalibrationEditors(idx1).Grid_Filter.SetSelectedCells(result, GBPI)
                            End If
                        End If
                    End If
                ' Up and Down repeat the Left/Right logic on the Bp2 axis, with the Bp1 index held
                ' at 0. Up scans back to the first visible Bp2 index; Down scans forward to
                ' Bp2Count.
                Case System.Windows.Forms.Keys.Up
                    If ApplicationState.Calibrations(idx1).BPsInFaseEditazione = True Then
                        If ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 = 0 Then
                            If ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 > CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp2Index(idx1, result) Then
                                Dim newBP As Integer = ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1
                                For bp As Int32 = ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 - 1 To CalibrationGrid2.CalibrationGridModule.GetFirstVisibleBp2Index(idx1, result) Step -1
                                    If ApplicationState.CalibrationEditors(idx1).Grid_Filter.GetBp2IsVisible(bp) = True Then
                                        newBP = bp
                                        Exit For
                                    End If
                                Next
                                Dim GBPI As New List(Of EvneZa.GridBPsIndexes)
                                Dim tmpGBPi As EvneZa.GridBPsIndexes
                                tmpGBPi.Bp2Index_Base1 = newBP
                                tmpGBPi.Bp1Index_Base1 = 0
                                GBPI.Add(tmpGBPi)
                                ApplicationState.CalibrationEditors(idx1).Grid_Filter.SetSelectedCells(result, GBPI)
                            End If
                        End If
                    End If
                Case System.Windows.Forms.Keys.Down
                    If ApplicationState.Calibrations(idx1).BPsInFaseEditazione = True Then
                        If ApplicationState.CalibrationEditors(idx1).Bp1_Selezionato_Base1 = 0 Then
                            ' With a Bp2Count of 5 and Bp2 3 selected, the loop checks 4 and then
                            ' 5. It selects the first one the grid filter reports as visible.
                            If ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 < DirectCast(ApplicationState.Calibrations(idx1).OGGETTI_ARRAY(result), OggettoDescrittoreClass).Bp2Count Then
                                Dim newBP As Integer = ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1
                                For bp As Int32 = ApplicationState.CalibrationEditors(idx1).Bp2_Selezionato_Base1 + 1 To DirectCast(ApplicationState.Calibrations(idx1).OGGETTI_ARRAY(result), OggettoDescrittoreClass).Bp2Count Step 1
                                    If ApplicationState.CalibrationEditors(idx1).Grid_Filter.GetBp2IsVisible(bp) = True Then
                                        newBP = bp
                                        Exit For
                                    End If
                                Next
                                Dim GBPI As New List(Of EvneZa.GridBPsIndexes)
                                Dim tmpGBPi As EvneZa.GridBPsIndexes
                                tmpGBPi.Bp2Index_Base1 = newBP
                                tmpGBPi.Bp1Index_Base1 = 0
                                GBPI.Add(tmpGBPi)
                                ApplicationState.CalibrationEditors(idx1).Grid_Filter.SetSelectedCells(result, GBPI)
                            End If
                        End If
                    End If
            End Select


        End If   'CanFndShortCut = False

        ' L triggers BUTTON303 only outside BP editing, so the letter is not taken over while
        ' breakpoints are being edited.
        If ApplicationState.Calibrations(idx1).BPsInFaseEditazione = False Then
            Select Case Key
                Case System.Windows.Forms.Keys.L
                    HandleToolbarButton(idx1, "BUTTON303")
            End Select
        End If

        ' This block runs regardless of CanFndShortCut. Each key fires its button only if that
        ' button is visible in its strip, so hidden commands cannot be reached by keyboard.
        Select Case Key
            Case System.Windows.Forms.Keys.F6
                ' F6 and F7 check and dispatch through MenuStrip2d and HandleToolbarButton2. The
                ' other function keys use ToolStripVettore (or ToolStripOnLine for F12) and
                ' HandleToolbarButton.
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.MenuStrip2d.Items("BUTTON16")) = True Then
                    HandleToolbarButton2(idx1, "BUTTON16")
                End If

            Case System.Windows.Forms.Keys.F7
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.MenuStrip2d.Items("BUTTON17")) = True Then
                    HandleToolbarButton2(idx1, "BUTTON17")
                End If

            Case System.Windows.Forms.Keys.F9
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripVettore.Items("BUTTON04")) = True Then
                    HandleToolbarButton(idx1, "BUTTON04")
                End If
            Case System.Windows.Forms.Keys.F8
                ' F8 and F11 test the button's enabled state instead of its visibility, unlike the
                ' other keys here.
                If MyCalibC.GetToolbarItemEnable(MyCalibC.ToolStripVettore.Items("BUTTON08")) = True Then
                    HandleToolbarButton(idx1, "BUTTON08")
                End If
            Case System.Windows.Forms.Keys.F11
                If MyCalibC.GetToolbarItemEnable(MyCalibC.ToolStripVettore.Items("BUTTON09")) = True Then
                    HandleToolbarButton(idx1, "BUTTON09")
                End If

            Case System.Windows.Forms.Keys.F12
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripOnLine.Items("BUTTON20")) = True Then
                    HandleToolbarButton(idx1, "BUTTON20")
                End If
            Case System.Windows.Forms.Keys.Delete
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripVettore.Items("BUTTON07")) = True Then
                    HandleToolbarButton(idx1, "BUTTON07")
                End If
            Case System.Windows.Forms.Keys.Insert
                If MyCalibC.GetToolbarItemVisibility(MyCalibC.ToolStripVettore.Items("BUTTON05")) = True Then
                    HandleToolbarButton(idx1, "BUTTON05")
                End If
            ' Backslash works only when the 2D view is visible. The control flag chooses between
            ' BUTTON18 and BUTTON19.
            Case System.Windows.Forms.Keys.OemBackslash
                If isControl = False Then
                    If CalibrationGrid2.CalibrationGridModule.Is2dVisible(idx1) = True Then HandleToolbarButton2(idx1, "BUTTON18")
                Else
                    If CalibrationGrid2.CalibrationGridModule.Is2dVisible(idx1) = True Then HandleToolbarButton2(idx1, "BUTTON19")
                End If
        End Select

        MyCalibC = Nothing
    End Sub

    ''' <summary>
    ''' Confirms the pending array edit of the current object, then acts by table type. A basic data
    ''' table goes to the save confirmation, which also receives CheckAllEnabled and ToAll. A raw
    ''' data table just redraws the calibration page. For any other table type, the confirmation is
    ''' all that happens.
    ''' </summary>
    Public Sub UpdateTableValues(ByVal StripIndex As Integer, ByRef CheckAllEnabled As Boolean, ByVal ToAll As Boolean)
        ' Cleared first, so a caller always gets False back when the calibration is not loaded.
        CheckAllEnabled = False
        If ApplicationState.Calibrations(StripIndex).CalibrazioneCaricata = False Then
            Exit Sub
        Else
            Dim IdO As Int32 = ApplicationState.Calibrations(StripIndex).indice_oggetto
            ' The array edit is confirmed before the save or page refresh, so both work on the
            ' committed values.
            CalibrationGrid2.CalibrationGridModule.ConfirmArrayEdit(My.Forms.MainForm, StripIndex, IdO)
            Select Case ApplicationState.Calibrations(StripIndex).BasicCalibrationInfo.TabelType
                Case GallaNor.GlobalRawDataTabelType.BASICDATATABEL
                    CalibrationGrid2.CalibrationGridModule.ConfirmSaveCalibration(StripIndex, ApplicationState.Calibrations(StripIndex).BasicCalibrationInfo.TabelType, CheckAllEnabled, ToAll)
                Case GallaNor.GlobalRawDataTabelType.RAWDATATABEL
                    CalibrationGrid2.CalibrationGridModule.ShowCalibrationPage(StripIndex)
            End Select
        End If

    End Sub


    ''' <summary>
    ''' Switches the strip between the 2D chart and the other view. The visibility at entry decides
    ''' the direction. Two early exits only adjust the BUTTON11 highlight: 2D is shown but the grid
    ''' is not, or 2D is hidden and no values changed. idO below 0 means no current object, so every
    ''' descriptor update is skipped and the grid filter is hidden.
    ''' </summary>
    Public Sub UpdateToolbarState(ByVal StripIndex As Integer)
        Dim idO As Int32 = ApplicationState.Calibrations(StripIndex).indice_oggetto
        Dim im As ToolStripItem
        ' With the 2D chart shown and the grid hidden, there is nothing to switch. BUTTON11 just
        ' stays highlighted.
        If CalibrationGrid2.CalibrationGridModule.Is2dVisible(StripIndex) = True Then
            If CalibrationGrid2.CalibrationGridModule.IsGridVisible(StripIndex) = False Then
                im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON11")
                App.Highlight.HighlightHelper.SetHighlight(im)
                Exit Sub
            End If
        Else
            ' Unchanged strip values while the 2D chart is hidden leave the view as it is; only
            ' the highlight is cleared.
            If CalibrationViewHelper.StripChartHelper.HasValuesChanged(StripIndex) = False Then
                im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON11")
                App.Highlight.HighlightHelper.ClearHighlight(im)
                Exit Sub
            End If

        End If
        ' StripRC is set to 1 on the current descriptor before the view switches.
        If idO >= 0 Then DirectCast(ApplicationState.Calibrations(StripIndex).OGGETTI_ARRAY(idO), OggettoDescrittoreClass).StripRC = 1

        ' Going to the 2D chart highlights only BUTTON11. It marks the descriptor, builds the
        ' strip chart, and hides BUTTON04.
        If CalibrationGrid2.CalibrationGridModule.Is2dVisible(StripIndex) = False Then
            im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON12")
            App.Highlight.HighlightHelper.ClearHighlight(im)
            im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON13")
            App.Highlight.HighlightHelper.ClearHighlight(im)
            im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON11")
            App.Highlight.HighlightHelper.SetHighlight(im)

            If idO >= 0 Then DirectCast(ApplicationState.Calibrations(StripIndex).OGGETTI_ARRAY(idO), OggettoDescrittoreClass).TwoDChartIsVisible = True
            CalibrationViewHelper.StripChartHelper.BuildStripChart(StripIndex)
            ApplicationState.CalibrationEditors(StripIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON04"), False)
        Else
            im = ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON11")
            App.Highlight.HighlightHelper.ClearHighlight(im)

            If idO >= 0 Then DirectCast(ApplicationState.Calibrations(StripIndex).OGGETTI_ARRAY(idO), OggettoDescrittoreClass).TwoDChartIsVisible = False
            ' Leaving the 2D chart shows BUTTON04 again, but only when BPs can be changed in the
            ' current vector. It stays hidden if the calibration is read-only.
            If ApplicationState.Calibrations(StripIndex).BPModificabileNelVettoreCorrente = True Then ApplicationState.CalibrationEditors(StripIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(StripIndex).ToolStripVettore.Items("BUTTON04"), Not (ApplicationState.Calibrations(StripIndex).BasicCalibrationInfo.ReadOnlyFlag))
        End If
        ' With no current object there is no chart layout to update, so the grid filter is hidden
        ' instead.
        If idO < 0 Then
            CalibrationGrid2.CalibrationGridModule.HideGridFilter(StripIndex)
        Else
            CalibrationGrid2.CalibrationGridModule.UpdateChartLayout(StripIndex, idO)
        End If
        ' Is2dVisible is asked again after the switch and layout update, so this answer may differ
        ' from the first check. The nearest point is selected and the strip state reset only when
        ' it reports the 2D view as visible.
        If CalibrationGrid2.CalibrationGridModule.Is2dVisible(StripIndex) = True Then
            CalibrationViewHelper.StripChartHelper.SelectNearestPoint(StripIndex, MouseButtons.Left)
            CalibrationViewHelper.StripChartHelper.ResetStripState(StripIndex)
        End If
    End Sub


End Module
End Namespace
