' Handles the Enter key on a calibration grid by loading the selected cell's edit context, passing
' it to the active calibration modifier, and writing any accepted edit back. Control passes from
' CalibrationCommands (saving the selection, then loading the cell data) to
' StartupModule.ActiveCalibrationModifier (InizializzaDati, then Grid_key_filter, then
' RecuperaDatiModificati), and finally back to CalibrationCommands.Apply_SettaggioBP. Per-window
' state is shared through ApplicationState.Calibrations, indexed by myWindowIndex. That state
' includes the selchange_proibito flag, which is set while the modifier edits. A helper function
' reports when refreshing the grid in absolute mode is forbidden.
Imports GallaNor.EvneZa
Imports App.Data
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid2
Imports CalibrationEditorCore

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    ' Dichiarazioni a livello di modulo

    Private Sub Griglia_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim m_Idx As Int32
        Dim m_Idx_DispConf As Int32
        Dim ObjReference As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim indice_x As Int32
        Dim indice_y As Int32
        Dim colorConverter As GallaNor.ScaleConverter
        Dim valoreMin As Double
        Dim valoreMax As Double
        Dim adddata As String
        Dim UM_Value_Description As String
        Dim UM_desc As String
        Dim currBPs As List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim valoreMin_current As Double
        Dim valoreMax_current As Double

        ' Only Enter starts an edit; every other key falls through the handler without effect.
        If e.KeyCode = Keys.Enter Then
            m_Idx = myWindowIndex
            m_Idx_DispConf = ApplicationState.Calibrations(m_Idx).indice_oggetto
            ' An object index of zero means the window has no table object bound, so there is
            ' nothing to edit.
            If m_Idx_DispConf = 0 Then Exit Sub

            ObjReference = Nothing

            ' These locals are given defined starting values before being handed to
            ' TryLoadCellEditData and Grid_key_filter, which share the same long argument list.
            colorConverter = New GallaNor.ScaleConverter

            adddata = "" : UM_Value_Description = "" : UM_desc = ""
            currBPs = New List(Of GallaNor.EvneZa.GridBPsIndexes)
            Dim currBPs_AsString As String = "" : Dim currBPs_AsUms As String = ""
            Dim UM_desc_current As String = "" : Dim UMs_bps_real As Double() = {}
            Dim currBPs_AsString_previous As String = "" : Dim currBPs_AsUms_previous As String = ""
            Dim UM_desc_current_previous As String = "" : Dim UMs_bps_real_previous As Double() = {}

            CalibrationCommands.SaveGridSelection(m_Idx)
            ' When loading the cell data fails, the handler ends here and leaves the modified flag
            ' and the selection lock untouched.
            If CalibrationCommands.TryLoadCellEditData(m_Idx, m_Idx_DispConf, ObjReference, -1, -1, indice_x, indice_y, colorConverter, valoreMin, valoreMax, adddata, UM_Value_Description, UM_desc, currBPs, valoreMin_current, valoreMax_current, currBPs_AsString, currBPs_AsUms, UM_desc_current, UMs_bps_real, currBPs_AsString_previous, currBPs_AsUms_previous, UM_desc_current_previous, UMs_bps_real_previous) Then

                ' Blocks selection-change handling for this window while the modifier works on the
                ' grid; the flag is cleared after the edit whether or not it was accepted.
                ApplicationState.Calibrations(m_Idx).selchange_proibito = True
                ' The current modified state is handed to the modifier, and it is written back
                ' only when the edit is accepted.
                Dim key_check As Boolean = ApplicationState.GetTableModified(m_Idx)
                'preparo la griglia della tabella con tutti i dati interessanti
                StartupModule.ActiveCalibrationModifier.InizializzaDati(m_Idx, ApplicationState.Calibrations(m_Idx).BasicCalibrationInfo, ApplicationState.Calibrations(m_Idx).StepChangedBufferInfo, ApplicationState.Calibrations(m_Idx).ECTCommObj, ApplicationState.Calibrations(m_Idx).CalibJalvaNoObj, Me, CType(ObjReference, GallaNor.OggettoDescrittoreClass), StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(m_Idx).Calibration_0based_Array, key_check, ApplicationState.Calibrations(m_Idx).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(m_Idx).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp2Index(m_Idx, m_Idx_DispConf), CalibrationGridModule.GetFirstVisibleBp1Index(m_Idx, m_Idx_DispConf), CType(ObjReference, GallaNor.OggettoDescrittoreClass).Bp2Count, CType(ObjReference, GallaNor.OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(m_Idx).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(m_Idx).SessionDataLocalCopy)

                ' Only when this returns True are the edited values copied back, the table flag
                ' stored and the breakpoint settings applied; otherwise the loaded data is left
                ' unchanged.
                If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(m_Idx).BPsInFaseEditazione, 4, indice_x, indice_y, colorConverter, valoreMin, valoreMax, adddata, UM_Value_Description, UM_desc, currBPs, valoreMin_current, valoreMax_current, currBPs_AsString, currBPs_AsUms, UM_desc_current, UMs_bps_real, currBPs_AsString_previous, currBPs_AsUms_previous, UM_desc_current_previous, UMs_bps_real_previous, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                    ' key_check is passed in again so the recovered data can update the modified
                    ' state that SetTableModified stores on the next line.
                    StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(m_Idx).Calibration_0based_Array, key_check, ApplicationState.Calibrations(m_Idx).StepChangedBufferInfo)
                    ApplicationState.SetTableModified(m_Idx, key_check)
                    CalibrationCommands.Apply_SettaggioBP(m_Idx, m_Idx_DispConf, True, False)
                End If

                ApplicationState.Calibrations(m_Idx).selchange_proibito = False


            End If
        End If

    End Sub

''' <summary>
''' Returns True only when all three conditions hold: the session is online, TabelType is 1 and the
''' category is not 5. For example, an online session with TabelType 1 and category 5 gives False.
''' Because And does not short-circuit, Index must be valid even when offline.
''' </summary>
Private Function AggiornaGrigliaABS_proibito(ByVal Index As Int32) As Boolean
        'RESTITUISCE VERO SE è PROIBITO AGGIORNARE LA GRIGLIA IN MODALITà ABSOLUTE
        'DATO CHE IL FLUSSO è COMUNE PER TUTTE LE FINESTRE ANCHE SE LE FINESTRE SONO SVINCOLATE POSSO AGIRE SU UNA VARIABILE GLOBALE
        'SE VEDO DATI DI TABELLA VARIABILE TRAMITE IL TABLE SELECTOR POSSONO SUCCEDERE COSE STRANE...
        'DOBBIAMO GESTIRE ANCHE IL CASO DELLA CALIBRAZIONE DI INGRESSO DIRETTA
        AggiornaGrigliaABS_proibito = CalibrationSession.IsOnline And ApplicationState.Calibrations(Index).BasicCalibrationInfo.TabelType = 1 And Not ApplicationState.Calibrations(Index).Requested_Calibration_Category = 5  'il parametro non previsto è quello di ingresso diretto
    End Function

End Class

End Namespace
