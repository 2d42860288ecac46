' Keeps a calibration panel's grid, edit controls and device write path in step with the selected
' object in the calibration tree. A tree selection change routes through
' OnCalibrationTreeSelectionChanged, which records the chosen object index and, depending on its
' tipo and the caller's flags, enters the grid cell on this panel and mirrors the choice onto a
' loaded reference calibration panel. Writing to the device is bracketed: BeginWriteOperation
' raises the modifier's skip flag and loads the memo matrix, the modifier writes, then
' FinishWriteOperation clears the flag and refreshes checksum and error display.
' LoadDeviceCalibrationData rebuilds the active modifier's state for the current object, while
' RecalculateObjectGrid rewrites every visible cell value of one object.
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Messages
Imports BpGridLayout
Imports FocusHelpers
Imports CalibrationEditorCore
Imports CalibrationTreeView

Namespace CalibrationGrid2
    Partial Friend Module CalibrationGridModule

        ''' <summary>
        ''' Walks every cell of object Id_Gruppo on panel NumPanel, reads its scaled value and, only
        ''' when the panel's vector flag is set, writes the old value and tooltip back into the
        ''' grid; nothing is written otherwise.
        ''' </summary>
        Public Sub RecalculateObjectGrid(ByVal NumPanel As Integer, ByVal Id_Gruppo As Integer)

            Dim j As Integer
            Dim i As Integer
            Dim indice_valore As Integer

            Dim VecchioValore As Double
            Dim NuovoValore As Double
            Dim MaxVal_Long As ULong
            Dim MinVal_Long As ULong

            Dim OggettoDescrittoreFromdatabase As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(Id_Gruppo)

            Dim Aux1 As Integer = 0
            ' Aux1 = 1 makes the inner loop start at column 1, so column 0 is skipped for
            ' shared-axis, shared-axis-array, equispaced or virtual-BP objects; VB's Or evaluates
            ' every operand, so all four properties are read even when the first is True.
            If DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).AsseCondiviso Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).ArrayConAssiCondivisi Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).Equispaziato Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).BpVirtuali Then
                Aux1 = 1
            End If

            Dim Aux2 As Integer = 0
            ' Aux2 = 1 likewise skips row 0; it differs from Aux1 only in testing tipondim = 1
            ' instead of AsseCondiviso.
            If DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).tipondim = 1 Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).ArrayConAssiCondivisi Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).Equispaziato Or DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).BpVirtuali Then
                Aux2 = 1
            End If

            ' Both bounds are inclusive, so e.g. Bp1Count = 3 and Bp2Count = 4 with Aux1 = Aux2 =
            ' 0 visit rows 0..3 and columns 0..4, 20 positions.
            For j = Aux2 To DirectCast(ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(Id_Gruppo), OggettoDescrittoreClass).Bp1Count
                For i = Aux1 To DirectCast(ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(Id_Gruppo), OggettoDescrittoreClass).Bp2Count

                    ' Cell (0,0) is never processed; in the 4×5 example above this leaves 19
                    ' cells.
                    If i > 0 Or j > 0 Then

                        'Valore attuale dell'elemento
                        indice_valore = GetDimensionKind(NumPanel, Id_Gruppo, i, j)
                        ' The dimension kind from GetDimensionKind selects which value
                        ' ReadScaledValues fills into VecchioValore, NuovoValore and the limits.
                        ReadScaledValues(NumPanel, Id_Gruppo, i, j, indice_valore, VecchioValore, NuovoValore, MaxVal_Long, MinVal_Long)

                        If IsVectorFlagSet(NumPanel) Then

                            WriteCellValue(NumPanel, i, j, VecchioValore, Id_Gruppo, indice_valore)
                            UpdateCellToolTip(NumPanel, i, j, indice_valore)

                        End If

                    End If

                Next i

            Next j

            ' Clears only this local reference; the entry in OGGETTI_ARRAY is left in place.
            OggettoDescrittoreFromdatabase = Nothing

        End Sub

        ''' <summary>
        ''' Rebuilds the active calibration modifier for the panel's current object, discards its
        ''' pending array changes, restores the modified data from the buffers and reapplies the BP
        ''' settings.
        ''' </summary>
        Public Sub LoadDeviceCalibrationData(ByVal NumPanel As Integer)

            Dim Id_Gruppo As Integer = ApplicationState.Calibrations(NumPanel).indice_oggetto

            ' Index 0 means no object is selected, so nothing is loaded and the grid selection is
            ' not saved.
            If Id_Gruppo = 0 Then Exit Sub

            Dim OggettoDescrittoreFromdatabase As OggettoDescrittoreClassFromDatabase = Nothing
            Dim i As Integer
            Dim j As Integer
            Dim dataTypeBase As ScaleConverter = New ScaleConverter

            Dim VecchioValore As Double
            Dim NuovoValore As Double
            Dim NomeOggetto As String = ""
            Dim UM As String = ""
            Dim StepCDG As String = ""
            Dim GridBPsIndexesList As New List(Of EvneZa.GridBPsIndexes)
            Dim MinVal As Double
            Dim MaxVal As Double
            Dim DatoTypeToolTip As String = ""
            Dim ArrayOfItemsXML As String = ""
            Dim ArrayOfBPsDataType As String = ""
            Dim ArrayOfBPsBP1Value As Double() = New Double() {}
            Dim ArrayOfBPsBP2Value As String = ""
            Dim ArrayOfBPsBP1DataTypeLowLevel As String = ""
            Dim ArrayOfBPsBP2DataTypeLowLevel As String = ""
            Dim ArrayOfBPsBP1Value_LowLevel As Double() = New Double() {}

            ' The grid selection is saved before the load attempt, so it is stored even when
            ' TryLoadCellEditData returns False.
            CalibrationCommands.SaveGridSelection(NumPanel)

            ' All later steps run only when the cell edit data loads; on False the modifier is
            ' left untouched.
            If CalibrationCommands.TryLoadCellEditData(NumPanel, Id_Gruppo, OggettoDescrittoreFromdatabase, -1, -1, i, j, dataTypeBase, VecchioValore, NuovoValore, NomeOggetto, UM, StepCDG,
                                            GridBPsIndexesList, MinVal, MaxVal, DatoTypeToolTip, ArrayOfItemsXML, ArrayOfBPsDataType,
                                            ArrayOfBPsBP1Value, ArrayOfBPsBP2Value,
                                            ArrayOfBPsBP1DataTypeLowLevel, ArrayOfBPsBP2DataTypeLowLevel, ArrayOfBPsBP1Value_LowLevel) Then

                ' selchange_proibito stays True for the whole reinitialization and is reset only
                ' after focus has moved, so selection changes raised meanwhile can see the flag.
                ApplicationState.Calibrations(NumPanel).selchange_proibito = True
                Dim all_rows_enabled_to_modify As Boolean = ApplicationState.GetTableModified(NumPanel)

                StartupModule.ActiveCalibrationModifier.InizializzaDati(NumPanel,
                                   ApplicationState.Calibrations(NumPanel).BasicCalibrationInfo,
                                   ApplicationState.Calibrations(NumPanel).StepChangedBufferInfo,
                                   ApplicationState.Calibrations(NumPanel).ECTCommObj,
                                   ApplicationState.Calibrations(NumPanel).CalibJalvaNoObj,
                                   ApplicationState.CalibrationEditors(NumPanel),
                                   OggettoDescrittoreFromdatabase,
                                   StartupModule.SettingsDataSet, StartupModule.ResourceDataSet,
                                   ApplicationState.LanguageCode, ApplicationState.LanguageIndex,
                                   StartupModule.ContentArray, ApplicationState.Calibrations(NumPanel).Calibration_0based_Array,
                                   all_rows_enabled_to_modify,
                                   ApplicationState.Calibrations(NumPanel).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(NumPanel).BasicCalibrationInfo.Devicename).LSBMSB,
                                   CalibrationMinValue, CalibrationMaxValue, GetFirstVisibleBp2Index(NumPanel, Id_Gruppo), GetFirstVisibleBp1Index(NumPanel, Id_Gruppo),
                                   DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).Bp2Count,
                                   DirectCast(OggettoDescrittoreFromdatabase, OggettoDescrittoreClass).Bp1Count,
                                   ApplicationState.Calibrations(NumPanel).BPModificabileNelVettoreCorrente,
                                   CalibrationStepSize, ApplicationState.Calibrations(NumPanel).SessionDataLocalCopy)

                ' Order matters: the modifier must be initialized before its changes are
                ' cancelled, and RecuperaDatiModificati then reloads modified values from
                ' ContentArray and the step-change buffer into the freshly reset state.
                StartupModule.ActiveCalibrationModifier.Annulla_modifiche_ARRAY()

                StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(NumPanel).Calibration_0based_Array, all_rows_enabled_to_modify, ApplicationState.Calibrations(NumPanel).StepChangedBufferInfo)

                CalibrationCommands.Apply_SettaggioBP(NumPanel, Id_Gruppo, True, False)

                FocusUtilities.FocusCalibrationControl(ApplicationState.CalibrationEditors(NumPanel))

                ApplicationState.Calibrations(NumPanel).selchange_proibito = False

            End If

        End Sub

        ''' <summary>
        ''' Writes the modified parts of the calibration to the device while the main toolbar is
        ''' disabled and a wait cursor is shown.
        ''' </summary>
        Public Sub WriteChangedCalibration(ByVal FormChiamante As Form, ByVal NumPanel As Integer, ByVal Id_Gruppo As Integer)

            ' The previous Enabled state is saved and restored at the end rather than forced to
            ' True, so a toolbar already disabled stays disabled.
            Dim MenuAbilitato As Boolean = My.Forms.MainForm.MainToolStripDev.Enabled
            My.Forms.MainForm.MainToolStripDev.Enabled = False

            BeginWriteOperation(NumPanel)

            Dim CursorePrecedente As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ' A full write is requested only when the table type is 1 and the session is online;
            ' any other table type, or offline, passes False.
            Dim ScritturaCompleta As Boolean = ApplicationState.Calibrations(NumPanel).BasicCalibrationInfo.TabelType = 1 And CalibrationSession.IsOnline
            Dim OK As Boolean = StartupModule.ActiveCalibrationModifier.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(FormChiamante, ScritturaCompleta)

            Cursor.Current = CursorePrecedente

            ' On failure message 34 is shown with DD_ByteUpdateDelay as its parameter; Str adds a
            ' leading space to non-negative numbers.
            If Not OK Then
                Dim Parametri As String() = New String() {Str(ApplicationState.Calibrations(NumPanel).BasicCalibrationInfo.DD_ByteUpdateDelay)}
                Dim Risposta As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 34, Parametri)
            End If

            ' Runs whether or not the write succeeded, so the skip flag is always cleared and the
            ' checksum and error display refreshed.
            FinishWriteOperation(NumPanel, Id_Gruppo)

            My.Forms.MainForm.MainToolStripDev.Enabled = MenuAbilitato

        End Sub

        ''' <summary>
        ''' Must be paired with FinishWriteOperation, which is the only place in this module that
        ''' lowers the skip flag again.
        ''' </summary>
        Public Sub BeginWriteOperation(ByVal NumPanel As Integer)

            StartupModule.ActiveCalibrationModifier.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = True
            LoadMemoMatrix(NumPanel)

        End Sub

        ''' <summary>
        ''' Ends a write bracket: lowers the modifier's skip flag, reads the checksum, shows it and
        ''' refreshes the error display for Id_Gruppo.
        ''' </summary>
        Public Function FinishWriteOperation(ByVal NumPanel As Integer, ByVal Id_Gruppo As Integer) As Boolean

            StartupModule.ActiveCalibrationModifier.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone = False

            Dim OK As Boolean

            Dim j As Integer
            Dim i As Integer
            Dim OggettoDescrittoreFromdatabase As New OggettoDescrittoreClassFromDatabase

            ' A new, empty descriptor and the locals j and i go to ReadChecksum; the same
            ' descriptor and i are then handed to ShowChecksumLabel.
            ReadChecksum(NumPanel, OggettoDescrittoreFromdatabase, j, i, False)
            ShowChecksumLabel(NumPanel, OggettoDescrittoreFromdatabase, i)
            UpdateErrorDisplay(NumPanel, Id_Gruppo, True)

            Return OK

        End Function

        ''' <summary>
        ''' Reacts to a tree selection only for nodes with NodeType 0 and a nonzero ObjectIndex; the
        ''' two flags decide whether the grid cell is entered for each tipo group.
        ''' </summary>
        Public Sub OnCalibrationTreeSelectionChanged(ByVal NumPanel As Integer, ByVal ProibisciSeLeggibile As Boolean, ByVal ProibisciSeEditabile As Boolean)

            If ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then Exit Sub

            If CType(ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeBuilder.NodeTag).NodeType <> 0 Then Exit Sub

            Dim iGruppo As Integer = CType(ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeBuilder.NodeTag).ObjectIndex
            If iGruppo = 0 Then Exit Sub

            ' Re-entry guard: a selection arriving while one is still being handled is ignored;
            ' the early exits above return before the flag is raised, so they need no reset.
            If ApplicationState.CalibrationEditors(NumPanel).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub
            ApplicationState.CalibrationEditors(NumPanel).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = True

            'imposta il gruppo corrente
            ApplicationState.Calibrations(NumPanel).indice_ultimo_oggetto_selezionato = iGruppo

            ' The last selected object index is updated even when neither branch below acts, e.g.
            ' tipo 6 with ProibisciSeLeggibile False.
            Select Case DirectCast(ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(iGruppo), OggettoDescrittoreClass).tipo

                Case 1, 6, 9, _
                12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30

                    ' This tipo group proceeds only when ProibisciSeLeggibile is True and the
                    ' calibration is not read-only.
                    If ProibisciSeLeggibile Then

                        If Not ApplicationState.Calibrations(NumPanel).BasicCalibrationInfo.ReadOnlyFlag Then

                            ' With the vector flag set, the array view is switched off and export
                            ' targets refreshed before the cell is entered.
                            If IsVectorFlagSet(NumPanel) Then
                                SetArrayCalibrationView(NumPanel, False)
                                RefreshExportTargets()
                            End If

                            SyncReferenceCalibrationSelection(NumPanel)

                            EnterGridCell(NumPanel, ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)

                        End If

                    End If

                ' Every other tipo, e.g. 2, proceeds only when ProibisciSeEditabile is True and
                ' the panel is not already inside EnterGridCell, avoiding a nested entry.
                Case Else

                    If ProibisciSeEditabile Then

                        If Not ApplicationState.Calibrations(NumPanel).Dentro_Grid_EnterCell Then

                            SyncReferenceCalibrationSelection(NumPanel)
                            EnterGridCell(NumPanel, ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)

                        End If

                    End If

            End Select

            ' Lowered on every path past the guard; no Try/Finally is used.
            ApplicationState.CalibrationEditors(NumPanel).Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = False

        End Sub

        ''' <summary>
        ''' Shows the splitter and edit options only for non-shared-axis objects whose tipo is
        ''' listed below while the BPs are not in edit phase; every other case leaves both hidden.
        ''' </summary>
        Public Sub UpdateEditControlsVisibility(ByVal NumPanel As Integer, ByVal iGruppo As Integer)

            ' Hiding both first makes hidden the default, so only the single branch setting True
            ' can show them.
            DirectCast(ApplicationState.CalibrationEditors(NumPanel).GridExpandableSplitter, Control).Visible = False
            DirectCast(ApplicationState.CalibrationEditors(NumPanel).EditOptions, Control).Visible = False

            If DirectCast(ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(iGruppo), OggettoDescrittoreClass).AsseCondiviso Then
                DirectCast(ApplicationState.CalibrationEditors(NumPanel).GridExpandableSplitter, Control).Visible = False
                DirectCast(ApplicationState.CalibrationEditors(NumPanel).EditOptions, Control).Visible = False
            Else

                Select Case DirectCast(ApplicationState.Calibrations(NumPanel).OGGETTI_ARRAY(iGruppo), OggettoDescrittoreClass).tipo

                    ' For example tipo 60, not shared-axis, with BPs not in edit phase shows both
                    ' controls and then lets UpdateEditOptionsVisibility adjust the options.
                    Case 2, 3, 4, 5, 7, 8, 60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75

                        If AreBpsInEditPhase(NumPanel) Then

                            DirectCast(ApplicationState.CalibrationEditors(NumPanel).GridExpandableSplitter, Control).Visible = False
                            DirectCast(ApplicationState.CalibrationEditors(NumPanel).EditOptions, Control).Visible = False

                        Else

                            DirectCast(ApplicationState.CalibrationEditors(NumPanel).GridExpandableSplitter, Control).Visible = True
                            DirectCast(ApplicationState.CalibrationEditors(NumPanel).EditOptions, Control).Visible = True

                            UpdateEditOptionsVisibility(NumPanel)

                        End If

                    Case Else

                        DirectCast(ApplicationState.CalibrationEditors(NumPanel).GridExpandableSplitter, Control).Visible = False
                        DirectCast(ApplicationState.CalibrationEditors(NumPanel).EditOptions, Control).Visible = False

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Mirrors this panel's tree selection onto its reference calibration panel, but only when
        ''' this panel is not itself a reference and a reference is loaded.
        ''' </summary>
        Public Sub SyncReferenceCalibrationSelection(ByVal NumPanel As Integer)

            If Not ApplicationState.Calibrations(NumPanel).ReferenceCalibrationType Then

                If ApplicationState.Calibrations(NumPanel).ReferenceCalibrationLoaded Then

                    ' Reads SelectedNode without a null check; OnCalibrationTreeSelectionChanged
                    ' calls this only after confirming the node exists.
                    Dim iGruppo As Integer = CType(ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeBuilder.NodeTag).ObjectIndex

                    If iGruppo > 0 Then
                        ' The reference panel receives the same object index and enters its grid
                        ' cell with this panel's selected node, keeping both panels on one object.
                        ApplicationState.Calibrations(ApplicationState.Calibrations(NumPanel).ReferenceCalibrationIndex).indice_ultimo_oggetto_selezionato = iGruppo
                        EnterGridCell(ApplicationState.Calibrations(NumPanel).ReferenceCalibrationIndex, ApplicationState.CalibrationEditors(NumPanel).ElencoGruppiEOggettiTreeDEV.SelectedNode, False)
                    End If

                End If

            End If

        End Sub

    End Module
End Namespace
