' Dispatches a toolbar button press for one calibration channel to the matching grid or
' calibration routine, chosen by the button's string key. Three keys share one edit flow. The grid
' selection is saved and cell-edit data is loaded into a set of locals. The active calibration
' modifier is then initialised with the channel's state and a filter step runs with a selector
' code that depends on the button. If the filter succeeds, the modified data is taken back and
' Apply_SettaggioBP is run again. CalibrationGridModule.ShowHiddenItems serves as a busy flag for
' the whole handler. The channel's selchange_proibito flag stays True while the modifier runs and
' goes back to its entry value if anything throws.
Imports GallaNor.EvneZa
Imports GallaNor.TurboCommonModule
Imports BpGridLayout.CalibrationCommands
Imports GallaNor
Imports App.State
Imports App.Data
Imports CalibrationGrid
Imports CalibrationGrid2

Namespace BpGridLayout
Partial Module CalibrationCommands

    '******************************************************************************************
    'GESTIONE BOTTONI DELLA TOOLBAR
    '******************************************************************************************
    Public Sub HandleToolbarButton(ByVal canale_index_based As Integer, ByVal chiave As String)
        ' ShowHiddenItems doubles as a re-entry guard. While one press is being handled it stays
        ' True, so a nested or repeated call made before the first one finishes returns at once
        ' and does nothing.
        If CalibrationGridModule.ShowHiddenItems = True Then Exit Sub
        ' Captured before anything changes so the Catch block can put selchange_proibito back to
        ' exactly the value it had on entry. The normal path instead ends each edit case by
        ' setting it to False.
        Dim selchange_prec As Boolean = ApplicationState.Calibrations(canale_index_based).selchange_proibito
        ' Set just before the Try, so the Finally block clears it on every way out of the Try,
        ' including the early Exit Sub and a rethrown exception.
        CalibrationGridModule.ShowHiddenItems = True
        Try
        Dim indice As Integer
        ' indice is read once here and reused by the edit cases, BUTTON26 and BUTTON40. A value of
        ' 0 ends the handler before any key is examined, so even keys that never use indice, such
        ' as BUTTON04 or BUTTON23, are ignored in that case.
        indice = ApplicationState.Calibrations(canale_index_based).indice_oggetto
        If indice = 0 Then
            CalibrationGridModule.ShowHiddenItems = False
            Exit Sub
        End If
        ' chiave is the toolbar item key. BUTTON08, BUTTON09 and BUTTON24 also use it to look up
        ' their own item in ToolStripVettore.
        Select Case chiave
            'Aggiungi tutti i Bp rilevazioni
            Case "BUTTON01"

                ' These locals are passed to TryLoadCellEditData and then, in the same order, to
                ' Grid_key_filter. Whatever values they hold after the load are exactly what the
                ' filter receives.
                Dim ObjDescr_onlydisplayedPoint As OggettoDescrittoreClassFromDatabase = Nothing
                Dim Canale_FirstIndex As Integer
                Dim Canale_SecondIndex As Integer
                ' A new converter is created for each press, so no scale state carries over from
                ' an earlier button press.
                Dim objScaleConverter As New ScaleConverter()
                Dim Canale_tempMin As Double
                Dim Canale_tempMax As Double
                Dim nome_tagCanale As String = ""
                Dim nome_campoCanale As String = ""
                Dim nome_campoCanale_readonly As String = ""
                ' Starts as an empty list on every press rather than Nothing, so anything that
                ' reads it gets a valid list even if nothing is added to it.
                Dim campo_not_visible_list As New List(Of GridBPsIndexes)
                Dim CanaleMin As Double
                Dim CanaleMax As Double
                Dim CanaleNomeArray_readonly As String = ""
                Dim CanaleNomeArray As String = ""
                Dim CanaleArrayDeleted_readonly As String = ""
                ' New Double(-1) {} makes a zero-length array, so the variable holds an empty
                ' array rather than Nothing. The raw array below starts the same way.
                Dim CanaleArray_FS_array As Double() = New Double(-1) {}
                Dim CanaleHiggDutArray As String = ""
                Dim CanaleHiggRefArray As String = ""
                Dim CanaleHiggDutRawArray As String = ""
                Dim CanaleArray_FS_rawArray As Double() = New Double(-1) {}

                ' The selection is saved before the edit data is loaded. It is therefore recorded
                ' even when the load returns False and nothing else in this case runs.
                SaveGridSelection(canale_index_based)

                ' The two -1 arguments are the same in all three edit cases. The modifier session
                ' starts only when the load returns True. Otherwise the case ends with the
                ' selection saved and selchange_proibito left unchanged.
                If TryLoadCellEditData(canale_index_based, indice, ObjDescr_onlydisplayedPoint, -1, -1, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray) Then

                    ' Held True for the whole modifier session and set back to False once the
                    ' session ends, whether or not the filter accepted the edit. If anything in
                    ' between throws, the Catch block restores the entry value instead.
                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = True
                    ' The value from GetTableModified is read once and passed as the same argument
                    ' to both InizializzaDati and RecuperaDatiModificati. The data is therefore
                    ' read back with the same setting it was handed over with.
                    Dim canale_LSB_first As Boolean = ApplicationState.GetTableModified(canale_index_based)

                    'Inizializza sessione
                    StartupModule.ActiveCalibrationModifier.InizializzaDati(canale_index_based, ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo, ApplicationState.Calibrations(canale_index_based).ECTCommObj, ApplicationState.Calibrations(canale_index_based).CalibJalvaNoObj, CType(ApplicationState.CalibrationEditors(canale_index_based), Control), CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass), _
                    StartupModule.SettingsDataSet, _
                    StartupModule.ResourceDataSet, _
                    ApplicationState.LanguageCode, _
                    ApplicationState.LanguageIndex, _
                    StartupModule.ContentArray, _
                    ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, _
                    canale_LSB_first, _
                    ApplicationState.Calibrations(canale_index_based).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo.Devicename).LSBMSB, _
                    CalibrationGridModule.CalibrationMinValue, _
                    CalibrationGridModule.CalibrationMaxValue, _
                    CalibrationGridModule.GetFirstVisibleBp2Index(canale_index_based, indice), _
                    CalibrationGridModule.GetFirstVisibleBp1Index(canale_index_based, indice), _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp2Count, _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp1Count, _
                    ApplicationState.Calibrations(canale_index_based).BPModificabileNelVettoreCorrente, _
                    CalibrationGridModule.CalibrationStepSize, _
                    ApplicationState.Calibrations(canale_index_based).SessionDataLocalCopy)

                    ' For this button Grid_key_filter receives selector 5; BUTTON02 uses 6,
                    ' BUTTON03 uses 1 and BUTTON303 uses 8. All other arguments are the same
                    ' across those cases. Only a True result lets the changed values be recovered
                    ' and applied; any other result skips both steps.
                    If StartupModule.ActiveCalibrationModifier.Grid_key_filter(CType(My.Forms.MainForm, Form), ApplicationState.Calibrations(canale_index_based).BPsInFaseEditazione, 5, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray, _
                            ApplicationState.CalibrationEditors(canale_index_based).correzione_assoluta_valore, _
                            ApplicationState.CalibrationEditors(canale_index_based).correzione_percentuale_valore, _
                            ApplicationState.CalibrationEditors(canale_index_based).Valore_input_diretto _
                            ) = True Then

                        '*******************************************************************************************
                        StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, canale_LSB_first, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo)

                        ' RecuperaDatiModificati runs first. ContentArray and
                        ' Calibration_0based_Array, the same objects given to InizializzaDati, are
                        ' therefore refreshed before Apply_SettaggioBP works on indice. The True
                        ' third argument differs from the False passed by BUTTON08.
                        Apply_SettaggioBP(canale_index_based, indice, True, False)

                    End If
                    '****************************************************************************************
                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = False
                End If

                '**************************************************'
                'BOTTONE AGGIUNGI SOLO I BP VISUALIZZATI
            Case "BUTTON02"

                ' Each Case in a Select block is its own scope, so this case can redeclare the
                ' same set of locals with the same starting values.
                Dim ObjDescr_onlydisplayedPoint As OggettoDescrittoreClassFromDatabase = Nothing
                Dim Canale_FirstIndex As Integer
                Dim Canale_SecondIndex As Integer
                Dim objScaleConverter As New ScaleConverter()
                Dim Canale_tempMin As Double
                Dim Canale_tempMax As Double
                Dim nome_tagCanale As String = ""
                Dim nome_campoCanale As String = ""
                Dim nome_campoCanale_readonly As String = ""
                Dim campo_not_visible_list As New List(Of GridBPsIndexes)
                Dim CanaleMin As Double
                Dim CanaleMax As Double
                Dim CanaleNomeArray_readonly As String = ""
                Dim CanaleNomeArray As String = ""
                Dim CanaleArrayDeleted_readonly As String = ""
                Dim CanaleArray_FS_array As Double() = New Double(-1) {}
                Dim CanaleHiggDutArray As String = ""
                Dim CanaleHiggRefArray As String = ""
                Dim CanaleHiggDutRawArray As String = ""
                Dim CanaleArray_FS_rawArray As Double() = New Double(-1) {}

                ' From here to the filter call the flow matches BUTTON01: save the selection, load
                ' the edit data, set the flag and initialise the modifier.
                SaveGridSelection(canale_index_based)

                If TryLoadCellEditData(canale_index_based, indice, ObjDescr_onlydisplayedPoint, -1, -1, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray) Then

                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = True
                    Dim canale_LSB_first As Boolean = ApplicationState.GetTableModified(canale_index_based)

                    'Inizializza sessione
                    StartupModule.ActiveCalibrationModifier.InizializzaDati(canale_index_based, ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo, ApplicationState.Calibrations(canale_index_based).ECTCommObj, ApplicationState.Calibrations(canale_index_based).CalibJalvaNoObj, CType(ApplicationState.CalibrationEditors(canale_index_based), Control), CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass), _
                    StartupModule.SettingsDataSet, _
                    StartupModule.ResourceDataSet, _
                    ApplicationState.LanguageCode, _
                    ApplicationState.LanguageIndex, _
                    StartupModule.ContentArray, _
                    ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, _
                    canale_LSB_first, _
                    ApplicationState.Calibrations(canale_index_based).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo.Devicename).LSBMSB, _
                    CalibrationGridModule.CalibrationMinValue, _
                    CalibrationGridModule.CalibrationMaxValue, _
                    CalibrationGridModule.GetFirstVisibleBp2Index(canale_index_based, indice), _
                    CalibrationGridModule.GetFirstVisibleBp1Index(canale_index_based, indice), _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp2Count, _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp1Count, _
                    ApplicationState.Calibrations(canale_index_based).BPModificabileNelVettoreCorrente, _
                    CalibrationGridModule.CalibrationStepSize, _
                    ApplicationState.Calibrations(canale_index_based).SessionDataLocalCopy)

                    ' The only difference from BUTTON01 is selector 6 passed to Grid_key_filter;
                    ' the success handling that follows is the same.
                    If StartupModule.ActiveCalibrationModifier.Grid_key_filter(CType(My.Forms.MainForm, Form), ApplicationState.Calibrations(canale_index_based).BPsInFaseEditazione, 6, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray, _
                            ApplicationState.CalibrationEditors(canale_index_based).correzione_assoluta_valore, _
                            ApplicationState.CalibrationEditors(canale_index_based).correzione_percentuale_valore, _
                            ApplicationState.CalibrationEditors(canale_index_based).Valore_input_diretto _
                            ) = True Then

                        StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, canale_LSB_first, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo)

                        ' Called with the same arguments as in BUTTON01, and only after the
                        ' modified data has been recovered into the shared arrays.
                        Apply_SettaggioBP(canale_index_based, indice, True, False)

                    End If
                    '****************************************************************************************
                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = False
                End If

                '**************************************************'
                'ANNULLA MODIFICHE ALLA RIGA CORRENTE

            Case "BUTTON03", "BUTTON303"

                ' BUTTON03 and BUTTON303 share this block. They differ only in the selector chosen
                ' below, just before the filter call.
                Dim ObjDescr_onlydisplayedPoint As OggettoDescrittoreClassFromDatabase = Nothing
                Dim Canale_FirstIndex As Integer
                Dim Canale_SecondIndex As Integer
                Dim objScaleConverter As New ScaleConverter()
                Dim Canale_tempMin As Double
                Dim Canale_tempMax As Double
                Dim nome_tagCanale As String = ""
                Dim nome_campoCanale As String = ""
                Dim nome_campoCanale_readonly As String = ""
                Dim campo_not_visible_list As New List(Of GridBPsIndexes)
                Dim CanaleMin As Double
                Dim CanaleMax As Double
                Dim CanaleNomeArray_readonly As String = ""
                Dim CanaleNomeArray As String = ""
                Dim CanaleArrayDeleted_readonly As String = ""
                Dim CanaleArray_FS_array As Double() = New Double(-1) {}
                Dim CanaleHiggDutArray As String = ""
                Dim CanaleHiggRefArray As String = ""
                Dim CanaleHiggDutRawArray As String = ""
                Dim CanaleArray_FS_rawArray As Double() = New Double(-1) {}

                SaveGridSelection(canale_index_based)

                If TryLoadCellEditData(canale_index_based, indice, ObjDescr_onlydisplayedPoint, -1, -1, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray) Then

                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = True
                    Dim canale_LSB_first As Boolean = ApplicationState.GetTableModified(canale_index_based)

                    'Inizializza sessione
                    StartupModule.ActiveCalibrationModifier.InizializzaDati(canale_index_based, ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo, ApplicationState.Calibrations(canale_index_based).ECTCommObj, ApplicationState.Calibrations(canale_index_based).CalibJalvaNoObj, CType(ApplicationState.CalibrationEditors(canale_index_based), Control), CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass), _
                    StartupModule.SettingsDataSet, _
                    StartupModule.ResourceDataSet, _
                    ApplicationState.LanguageCode, _
                    ApplicationState.LanguageIndex, _
                    StartupModule.ContentArray, _
                    ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, _
                    canale_LSB_first, _
                    ApplicationState.Calibrations(canale_index_based).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(canale_index_based).BasicCalibrationInfo.Devicename).LSBMSB, _
                    CalibrationGridModule.CalibrationMinValue, _
                    CalibrationGridModule.CalibrationMaxValue, _
                    CalibrationGridModule.GetFirstVisibleBp2Index(canale_index_based, indice), _
                    CalibrationGridModule.GetFirstVisibleBp1Index(canale_index_based, indice), _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp2Count, _
                    CType(ObjDescr_onlydisplayedPoint, OggettoDescrittoreClass).Bp1Count, _
                    ApplicationState.Calibrations(canale_index_based).BPModificabileNelVettoreCorrente, _
                    CalibrationGridModule.CalibrationStepSize, _
                    ApplicationState.Calibrations(canale_index_based).SessionDataLocalCopy)

                    ' The selector is chosen from chiave after the modifier has been initialised.
                    ' Initialisation is therefore identical for both keys.
                    Dim selection_bool_index As Integer

                    ' This Case admits only two keys, so BUTTON303 gives 8 and the Else branch is
                    ' reached only for BUTTON03, which gives 1.
                    If (chiave = "BUTTON303") Then
                        selection_bool_index = 8

                    Else
                        selection_bool_index = 1

                    End If

                    ' Apart from the selector, the arguments match the other two edit cases. A
                    ' True result leads to the same recover-then-apply sequence.
                    If StartupModule.ActiveCalibrationModifier.Grid_key_filter(CType(My.Forms.MainForm, Form), ApplicationState.Calibrations(canale_index_based).BPsInFaseEditazione, selection_bool_index, Canale_FirstIndex, Canale_SecondIndex, objScaleConverter, Canale_tempMin, Canale_tempMax, nome_tagCanale, nome_campoCanale, nome_campoCanale_readonly, campo_not_visible_list, CanaleMin, CanaleMax, CanaleNomeArray_readonly, CanaleNomeArray, CanaleArrayDeleted_readonly, CanaleArray_FS_array, CanaleHiggDutArray, CanaleHiggRefArray, CanaleHiggDutRawArray, CanaleArray_FS_rawArray, _
                        ApplicationState.CalibrationEditors(canale_index_based).correzione_assoluta_valore, _
                        ApplicationState.CalibrationEditors(canale_index_based).correzione_percentuale_valore, _
                        ApplicationState.CalibrationEditors(canale_index_based).Valore_input_diretto _
                        ) = True Then

                        StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(canale_index_based).Calibration_0based_Array, canale_LSB_first, ApplicationState.Calibrations(canale_index_based).StepChangedBufferInfo)

                        Apply_SettaggioBP(canale_index_based, indice, True, False)

                    End If
                    '****************************************************************************************
                    ApplicationState.Calibrations(canale_index_based).selchange_proibito = False
                End If
                '*******************************************************

                'BOTTONE ANNULLA TUTTE LE MODIFICHE

            Case "BUTTON04"

                ' Makes one call with the channel index only. No grid selection is saved and
                ' selchange_proibito is not touched.
                CalibrationGridModule.UpdateToolbarForDevice(canale_index_based)

                '**********************************************
                ' SELEZIONA TUTTE LE CELLE
            Case "BUTTON08"

                ' The button's own toolbar item, found in ToolStripVettore by the same key string,
                ' must report enabled; if it is disabled the press does nothing. BUTTON09 and
                ' BUTTON24 use the same check, while BUTTON23 and the single-call keys further
                ' down do not.
                If ApplicationState.CalibrationEditors(canale_index_based).GetToolbarItemEnable(ApplicationState.CalibrationEditors(canale_index_based).ToolStripVettore.Items(chiave)) = True Then

                    'determino il tipo di oggetto selezionato
                    indice = ApplicationState.Calibrations(canale_index_based).MEMO_indice_oggetto_modificato
                    ' indice has just been overwritten with MEMO_indice_oggetto_modificato, so
                    ' this case acts on that object rather than on indice_oggetto. Only a positive
                    ' value goes on, so 0 or a negative value does nothing even though the check
                    ' at the top passed.
                    If indice > 0 Then
                        '***************************************************
                        'MODALITA SELEZIONE SOLO LETTURA
                        '***************************************************

                        SaveGridSelection(canale_index_based)

                        ' The session is started with False. Apply_SettaggioBP is then called with
                        ' False as its third argument, unlike the edit cases, which pass True
                        ' after recovering modified data.
                        CalibrationGridModule.StartCalibrationSession(My.Forms.MainForm, canale_index_based, indice, False)

                        'calcolo l'ultimo punto per ogni riga e quindi lo coloro
                        'Se è possibile comporre la lista dei punti da marcare per una certa riga allora lo facciamo
                        Apply_SettaggioBP(canale_index_based, indice, False, False)

                    End If

                End If
                '***************************************
                ' DESELEZIONA TUTTE LE CELLE
            Case "BUTTON09"

                If ApplicationState.CalibrationEditors(canale_index_based).GetToolbarItemEnable(ApplicationState.CalibrationEditors(canale_index_based).ToolStripVettore.Items(chiave)) = True Then

                    ' Runs only when the BUTTON09 item is enabled. It uses just the channel index,
                    ' not indice.
                    CalibrationGridModule.LoadDeviceCalibrationData(canale_index_based)

                End If
                '*********************************************

            Case "BUTTON23"

                'chiamo la routine per stampare la maschera per la taratura
                TryCommitCalibration(canale_index_based)

            Case "BUTTON24"
                'chiamo la routine per stampare la ratio table di sensibilità
                If ApplicationState.CalibrationEditors(canale_index_based).GetToolbarItemEnable(ApplicationState.CalibrationEditors(canale_index_based).ToolStripVettore.Items(chiave)) = True Then

                    ' Protected by the same enabled check, here applied to the BUTTON24 item. Only
                    ' the channel index is passed.
                    CalibrationGridModule.CommitObjectIndexChange(canale_index_based)

                End If
            ' The keys from here through BUTTON10 each hand off to one routine that takes only the
            ' channel index. None of them reads indice or changes selchange_proibito.
            Case "BUTTON11"
                'Toolbar A:ADD 12 MAIN POINTS
                UpdateToolbarState(canale_index_based)
            Case "BUTTON12"
                'Toolbar A:ADD 5 REF POINTS
                SetStripModeTwo(canale_index_based)

            Case "BUTTON13"
                'Toolbar A:ADD 7 DISPLAY POINTS
                SetStripModeThree(canale_index_based)
            Case "BUTTON14"
                'Toolbar A:ADD 9 REF POINTS
                ToggleThreeDChart(canale_index_based)
            Case "BUTTON10"
                'Toolbar A:ADD 11 OTHER POINTS ONLY DISPLAYED
                UpdateGridVisibility(canale_index_based)

            Case "BUTTON07"
                'TOOLBAR 01
                'Ripristino calibrazione precedente, ovvero quella acquisita precedentemente a queste modifiche 
                GridCalibration.ShiftCellsAfterDelete(canale_index_based)
                ' BUTTON07, BUTTON05 and BUTTON06 each follow their grid change with
                ' UpdateToolbarState called with MEMO_indice_oggetto_modificato rather than
                ' indice. The toolbar is therefore refreshed for that object.
                CalibrationGridModule.UpdateToolbarState(canale_index_based, ApplicationState.Calibrations(canale_index_based).MEMO_indice_oggetto_modificato)

            Case "BUTTON05"
                'TOOLBAR 01
                GridCalibration.EditCellValues(canale_index_based, False)
                ' BUTTON05 and BUTTON06 call the same EditCellValues and differ only in its
                ' Boolean argument: False here, True for BUTTON06.
                CalibrationGridModule.UpdateToolbarState(canale_index_based, ApplicationState.Calibrations(canale_index_based).MEMO_indice_oggetto_modificato)

            Case "BUTTON06"
                'TOOLBAR 01
                'Ripristino informazioni condivise
                GridCalibration.EditCellValues(canale_index_based, True)
                CalibrationGridModule.UpdateToolbarState(canale_index_based, ApplicationState.Calibrations(canale_index_based).MEMO_indice_oggetto_modificato)

            Case "BUTTON21"

                'A.gestione del flag NotDisplayedPoint:
                'L'utente dal tastierino selezione ALT+8 impone NotDisplayedPoint=true per tutti gli X point non displayati
                'Nota che il flag |displayed_point| del grid, non è il NotDisplayedPoint; il primo NON dice che il BP non è stato ancora perturbato (come il NotDisplayedPoint).
                'infatti es ai BPs main_points, il NotDisplayedPoint=true, impedisce che alla calibrazione il punto sia incluso nella calibrazione, dunque non viene neanche perturbato.
                'mentre |displayed_point| gestisce semplicemente la visualizzazione su grafico e quindi non è indicativo dell'effettuazione della calibrazione o meno.
                'Gli X non displayed point (|displayed_point| = false), di solito sono numerosi e non si vuole perdere tempo a fare le misure periturbazione,
                'quindi allo startup, sebbene si salvi il flag NotDisplayedPoint=true ( che viene caricato dal file salvato), SeLasciamo che il modello ECT li perturbi (lasciando |CalibrationPoint|=true), per default
                'e poi spetta all'utente non far lavorare il modello ECT inserendoin calibrazione il punto non perturbato  ponendone NotDisplayedPoint = true
                'come consigliato su manuale così:

                'Step 7: The ECT model has already been calibrated and if the ECT model has one or more measurements
                'missing on one or more calibration fields, an expected non reliable value is determined by the interpolation
                'function of the ECT model. The operator may select to insert or not in the calibrations the non perturbed
                'points, deciding his level of confidences using the AltGr-8 option (Include non-perturbed points).

                'B.pertanto, se il punto componeva un RawON e non è incluso in calibrazione, gli RawOn NON vengono
                'calcolati, e inoltre pongo |EditedPoint1|=false.
                CalibrationGridModule.ExportGridSelection(canale_index_based)

            Case "BUTTON20"
                ToggleAnimation(canale_index_based)
            Case "BUTTON201"
                ToggleButtonVisibility(canale_index_based)
            ' BUTTON26 and BUTTON40 pass indice as read from indice_oggetto at the start. Because
            ' of the early exit, it is never 0 here.
            Case "BUTTON26"

                'visualizza N punti al di qua e al di là del punto selezionato

                RebuildBpGrid(canale_index_based, indice)

            Case "BUTTON40"

                'Aggiunge tutti i BP Displayed con passo costante input da utente
                RecalculateHeaderSpacing(canale_index_based, indice)

            ' Keys not listed above end up here and do nothing. The Finally block still clears
            ' ShowHiddenItems.
            Case Else

        End Select
        Catch
            ' Any exception from a case puts selchange_proibito back to its entry value. An edit
            ' session interrupted after the flag was set True therefore does not leave it stuck at
            ' True for the channel.
            ApplicationState.Calibrations(canale_index_based).selchange_proibito = selchange_prec
            ' A bare Throw rethrows the same exception with its original stack trace, so the
            ' caller still sees the failure after the Finally block has run.
            Throw
        Finally
        ' Runs on every exit from the Try, whether normal, early or by exception. It releases the
        ' re-entry guard checked at the top, so the next press is handled.
        CalibrationGridModule.ShowHiddenItems = False
        End Try
    End Sub

End Module
End Namespace
