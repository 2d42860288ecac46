' Edits and moves calibration table values for a device. EditBinaryValue and EditDoubleValue
' either prompt the user or take a preset string. They parse the answer, clamp it to a full-scale
' range, and return it through a ByRef argument together with an undo flag. WriteCalibrationBytes
' sends a byte range to the device and reads it back to verify it within a 500 ms window. While
' doing so it logs before and after values in the device's StepChangedBufferInfo, and on success
' it mirrors the bytes into Calibration_0based_Array; StoreCalibrationBytes does only that local
' mirroring. ReadCalibrationBytes reads a range from the device, and ReadCalibrationByte returns
' one byte, served from a local buffer when the table type or the caller allows it.
Imports GallaNor
Imports LandaVik
Imports App.State
Imports App.Data
Imports CalibrationEditorCore
Imports DeviceHelpers
Imports DeviceChecks
Imports InputDialogs
Imports Localization2

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Prompts for a value shown in raw byte notation and returns it in Out0BasedVar as an
    ''' engineering value. The value is clamped to fondo_scala_min..fondo_scala_max and quantized
    ''' through appScale at a width of one byte. Undo leaves the caller's value unchanged and skips
    ''' the settings save and all clamping.
    ''' </summary>
    Sub EditBinaryValue(ByVal idxDevice As Integer, ByVal c As Control, ByRef Out0BasedVar As Double, ByVal msg As String, ByVal lblDescrizione As String, ByVal des As OggettoDescrittoreClassFromDatabase, ByVal dimensione As String, ByVal appScalingFormat As String, ByVal um As String, ByVal appScale As ScaleConverter, ByVal fondo_scala_min As Double, ByVal fondo_scala_max As Double, ByVal signed As Boolean, ByRef outUndoUltimaMod As Boolean, Optional ByVal mantieni_segno_ingresso As Boolean = False, Optional ByVal stringa_predefinita_valore_IN As String = "")

        ' Reset first so callers see True only when this call's input box reports undo.
        outUndoUltimaMod = False

        ' Kept so that an undo can restore the incoming value.
        Dim prev_val As Double = Out0BasedVar

        Dim Finput_testo As String = ""
        Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & lblDescrizione & vbCrLf & vbCrLf

        ' The dimension line is added only for descriptors whose tipondim is positive.
        If des.tipondim > 0 Then
            Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(dimensione) & vbCrLf & vbCrLf
        End If

        Dim binValue As Double

        ' Each bound is converted through the descriptor's riga(2) scaling to a binary value of
        ' BytesSingolaVar width. ToBytesByWidth packs it and FormatRawValue formats it, so the
        ' prompt shows the range in the same raw notation the user types.
        binValue = des.riga(2).Scaling.Ingtobin_X(fondo_scala_min, des.BytesSingolaVar, des.Signed)
        Dim M1t As String = FormatRawValue(idxDevice, des, ToBytesByWidth(binValue, des.FloatValue, des.BytesSingolaVar))
        binValue = des.riga(2).Scaling.Ingtobin_X(fondo_scala_max, des.BytesSingolaVar, des.Signed)
        Dim M2t As String = FormatRawValue(idxDevice, des, ToBytesByWidth(binValue, des.FloatValue, des.BytesSingolaVar))

        Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_RANGE", Nothing) & " (" & Trim(M1t) & " ; " & Trim(M2t) & ")" & vbCrLf & vbCrLf & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & um

        ' A caller message, if given, goes above the whole prompt text.
        If msg <> "" Then Finput_testo = msg & vbCrLf & Finput_testo


        Dim et As String = des.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
        Dim notes As String = des.Notes

        ' The current value is shown in the same raw notation as the range and becomes the default
        ' text of the input box.
        binValue = des.riga(2).Scaling.Ingtobin_X(Out0BasedVar, des.BytesSingolaVar, des.Signed)
        Dim sCurVal As String = Trim(FormatRawValue(idxDevice, des, ToBytesByWidth(binValue, des.FloatValue, des.BytesSingolaVar)))


        Dim selectedBinaryStringV As String
        Dim selectedUnSignedIntV As Byte
        Dim ret_data As String
        Dim canc As Boolean
        Dim result As Boolean

        ' Interactive path; the else branch takes the value from stringa_predefinita_valore_IN and
        ' shows no dialog.
        If mantieni_segno_ingresso = False Then
            ' Re-prompts until the user either undoes or enters text that parses. Empty text, and
            ' text for which ValTollerante_BinEsaDecSeparatori sets canc, both lead back to the
            ' box.
            While True
                ret_data = InputBoxHelper.ShowInputBox(Finput_testo, et, notes, sCurVal, outUndoUltimaMod, False, False, des.Representation_for_256_type = 768, ApplicationState.BinaryGridSortDirection)
                ' Undo returns at once with the original value, so no clamping, no toast and no
                ' settings save happen.
                If outUndoUltimaMod Then
                    Out0BasedVar = prev_val
                    Exit Sub
                Else
                    If ret_data = "" Then
                        'cosi non fa nulla
                    Else
                        Dim newValue As Double = ValTollerante_BinEsaDecSeparatori(ret_data, canc)
                        If canc = False Then
                            Out0BasedVar = newValue
                            Exit While
                        End If
                    End If
                End If
            End While

            ' Persists ApplicationState.BinaryGridSortDirection under
            ' BinaryValueEditGrid/SortDirection after each accepted entry; the result flag is not
            ' checked.
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsProfile, "BinaryValueEditGrid", "SortDirection", CStr(ApplicationState.BinaryGridSortDirection), result, False)

            ' Raw text of the entered value, used only inside the out-of-range toast.
            binValue = des.riga(2).Scaling.Ingtobin_X(Out0BasedVar, des.BytesSingolaVar, des.Signed)
            selectedBinaryStringV = FormatRawValue(idxDevice, des, ToBytesByWidth(binValue, des.FloatValue, des.BytesSingolaVar))

            ' Tolerant comparison against the lower bound with a tolerance of 1e-8; when it holds,
            ' the value is forced to fondo_scala_min. The toast appears only if IsOutOfRange also
            ' agrees, but the clamp happens either way.
            If MathModule.ConfrontoTollerante(Out0BasedVar, CType(2, MathModule.DirezioniCOnfronto), fondo_scala_min, 0.00000001) Then
                If IsOutOfRange(appScalingFormat, Out0BasedVar, fondo_scala_min, fondo_scala_max) Then
                    DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(selectedBinaryStringV), Trim(M1t), Trim(M2t)}))
                End If
                Out0BasedVar = fondo_scala_min
            End If
            ' Same check against the upper bound, forcing fondo_scala_max.
            If MathModule.ConfrontoTollerante(Out0BasedVar, CType(1, MathModule.DirezioniCOnfronto), fondo_scala_max, 0.00000001) Then
                If IsOutOfRange(appScalingFormat, Out0BasedVar, fondo_scala_min, fondo_scala_max) Then
                    DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(selectedBinaryStringV), Trim(M1t), Trim(M2t)}))
                End If
                Out0BasedVar = fondo_scala_max
            End If

            'successivamente devo filtrare anche per quanto riguarda la lunghezza del valore per il caso di numeri float....
            selectedUnSignedIntV = appScale.Ingtobin_X(Out0BasedVar, 1, signed)
            ' Converting engineering to one byte and back through appScale snaps the value to a
            ' step that a single byte can hold. This can move it past a bound, hence the second
            ' clamp below.
            Out0BasedVar = appScale.BintoingDouble_X(selectedUnSignedIntV, 1, signed)

            binValue = des.riga(2).Scaling.Ingtobin_X(Out0BasedVar, des.BytesSingolaVar, des.Signed)
            ' Raw text recomputed after quantization, so a second toast shows the value that will
            ' actually be kept.
            selectedBinaryStringV = FormatRawValue(idxDevice, des, ToBytesByWidth(binValue, des.FloatValue, des.BytesSingolaVar))

            ' Second clamp pass, identical to the first but applied to the quantized value.
            If MathModule.ConfrontoTollerante(Out0BasedVar, CType(2, MathModule.DirezioniCOnfronto), fondo_scala_min, 0.00000001) Then
                If IsOutOfRange(appScalingFormat, Out0BasedVar, fondo_scala_min, fondo_scala_max) Then
                    DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(selectedBinaryStringV), Trim(M1t), Trim(M2t)}))
                End If
                Out0BasedVar = fondo_scala_min
            End If
            If MathModule.ConfrontoTollerante(Out0BasedVar, CType(1, MathModule.DirezioniCOnfronto), fondo_scala_max, 0.00000001) Then
                If IsOutOfRange(appScalingFormat, Out0BasedVar, fondo_scala_min, fondo_scala_max) Then
                    DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(selectedBinaryStringV), Trim(M1t), Trim(M2t)}))
                End If
                Out0BasedVar = fondo_scala_max
            End If
        Else
            'l'utent enon puo modificare il segno

            '----------------------------------------------------------
            '---------NEL CASO SIA STATO MANTENUTO IL SEGNO BISOGNA INTERCETTARE QUESTO CASO
            Out0BasedVar = Val(stringa_predefinita_valore_IN)
            'check min max
            If Out0BasedVar < fondo_scala_min Then
                ' Preset values outside the range are clamped silently, with no IsOutOfRange check
                ' and no toast.
                Out0BasedVar = fondo_scala_min
            ElseIf Out0BasedVar > fondo_scala_max Then
                Out0BasedVar = fondo_scala_max
            End If
            'successivamente devo filtrare anche per quanto riguarda la lunghezza del valore per il caso di numeri float....
            Dim binValueout As Byte = appScale.Ingtobin_X(Out0BasedVar, 1, signed)
            ' Same one-byte quantization as the interactive path.
            Out0BasedVar = appScale.BintoingDouble_X(binValueout, 1, signed)

            ' Re-clamp, because quantization can land just outside the range.
            If Out0BasedVar < fondo_scala_min Then
                Out0BasedVar = fondo_scala_min
            ElseIf Out0BasedVar > fondo_scala_max Then
                Out0BasedVar = fondo_scala_max
            End If
            '----------------------------------------------------------
        End If

    End Sub

    ''' <summary>
    ''' Double variant that prompts only once. It shows the range and current value formatted with
    ''' appScalingFormat instead of raw bytes, and clamps to scalefondoscalaMin..scalefondoscalaMax
    ''' without quantizing.
    ''' </summary>
    Sub EditDoubleValue(ByVal c As Control, ByRef out0BasedVar As Double, ByVal msg As String, ByVal lblDescrizione As String, ByVal des As OggettoDescrittoreClassFromDatabase, ByVal dimensione As String, ByVal appScalingFormat As String, ByVal um As String, ByVal scalefondoscalaMin As Double, ByVal scalefondoscalaMax As Double, ByRef outUndoUltimaMod As Boolean, Optional ByVal mantieni_segno_ingresso As Boolean = False, Optional ByVal stringa_predefinita_valore_IN As String = "")


        ' Reset so only this call's undo is reported.
        outUndoUltimaMod = False

        Dim prev_val As Double = out0BasedVar

        Dim Finput_testo As String = ""
        Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_DESCRIPTION", Nothing) & " " & lblDescrizione & vbCrLf & vbCrLf

        If des.tipondim > 0 Then
            Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_LABEL", Nothing) & " " & Trim(dimensione) & vbCrLf & vbCrLf
        End If

        Finput_testo = Finput_testo & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_RANGE", Nothing)
        ' Range bounds go on separate lines, each formatted with appScalingFormat.
        Finput_testo = Finput_testo & Environment.NewLine & Trim(FORMATTA_VALORE(scalefondoscalaMin, appScalingFormat))
        Finput_testo = Finput_testo & Environment.NewLine & Trim(FORMATTA_VALORE(scalefondoscalaMax, appScalingFormat))
        Finput_testo = Finput_testo & vbCrLf & vbCrLf & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_UNIT", Nothing) & " " & um


        If msg <> "" Then Finput_testo = msg & vbCrLf & Finput_testo

        Dim et As String = des.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        Dim notes As String = des.Notes

        ' Default text of the input box, in the same format as the range.
        Dim sCurVal As String = Trim(FORMATTA_VALORE(out0BasedVar, appScalingFormat))

        If mantieni_segno_ingresso = False Then
            ' Unlike EditBinaryValue there is no loop, and the option the binary variant derives
            ' from Representation_for_256_type is fixed to False here.
            Dim ret As String = InputBoxHelper.ShowInputBox(Finput_testo, et, notes, sCurVal, outUndoUltimaMod, False, False, False, ApplicationState.BinaryGridSortDirection)
            If outUndoUltimaMod Then
                out0BasedVar = prev_val
                Exit Sub
            Else
                ' Empty input counts as undo here: the flag is set and the previous value
                ' restored, whereas the binary variant re-prompts on empty input.
                If ret = "" Then
                    outUndoUltimaMod = True
                    out0BasedVar = prev_val
                Else
                    ' Parsed without a cancel flag, so whatever the parser returns is clamped and
                    ' kept.
                    out0BasedVar = ValTollerante_BinEsaDecSeparatori(ret)
                    ' Plain, non-tolerant comparisons; the toast shows only when IsOutOfRange
                    ' agrees, while the clamp always applies.
                    If out0BasedVar < scalefondoscalaMin Then
                        If IsOutOfRange(appScalingFormat, out0BasedVar, scalefondoscalaMin, scalefondoscalaMax) Then
                            DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(LandaVik.StringModule.FORMATTA_VALORE(out0BasedVar, appScalingFormat)), Trim(FORMATTA_VALORE(scalefondoscalaMin, appScalingFormat)), Trim(FORMATTA_VALORE(scalefondoscalaMax, appScalingFormat))}))
                        End If
                        out0BasedVar = scalefondoscalaMin
                    End If
                    If out0BasedVar > scalefondoscalaMax Then
                        If IsOutOfRange(appScalingFormat, out0BasedVar, scalefondoscalaMin, scalefondoscalaMax) Then
                            DeviceUtilities.ShowToastOnControl(c, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", New String() {Trim(LandaVik.StringModule.FORMATTA_VALORE(out0BasedVar, appScalingFormat)), Trim(FORMATTA_VALORE(scalefondoscalaMin, appScalingFormat)), Trim(FORMATTA_VALORE(scalefondoscalaMax, appScalingFormat))}))
                        End If
                        out0BasedVar = scalefondoscalaMax
                    End If
                End If
            End If
        Else
            '----------------------VARIANTE CON STRINGA DI DEFAULT ----------------
            'controllo min max IN
            out0BasedVar = Val(stringa_predefinita_valore_IN)
            ' Preset path: clamped silently, with no toast and no quantization.
            If out0BasedVar < scalefondoscalaMin Then
                out0BasedVar = scalefondoscalaMin
            ElseIf out0BasedVar > scalefondoscalaMax Then
                out0BasedVar = scalefondoscalaMax
            End If
            'a seguire non faccio il controllo sulla lunghezza come nell'altro caso perche questa funzione non lo prime mai e quindi il controllo relativo è inutile.
            '------------------------------------------------------------------------
        End If

    End Sub


    ''' <summary>
    ''' Writes lunghezza bytes from in0basedarray to the selected table at the given offset. For
    ''' table type 1 it returns True only when the device read-back matched; type 0 succeeds with no
    ''' device traffic. On success the local Calibration_0based_Array is updated and the table
    ''' marked modified, while table types other than 0 and 1 always return False.
    ''' </summary>
    Function WriteCalibrationBytes(ByVal idxDevice As Integer, ByVal offset_0_based_initial_table As Integer, ByVal in0basedarray() As Byte, ByVal lunghezza As Integer, ByVal writeProtectedEEprom As Boolean, ByVal userWriteDelay As Integer) As Boolean

        'con questo parametro evitiamo di effettuare poi il ripristino realtime poich spesso le scritture come i flusso sono effettauate in fase di apertura tabella....
        Const REALIGNMENT_RAM_ROM As Boolean = True

        ' This is not the returned value. It stays True until the calibration page has been opened
        ' successfully once during the verify loop, so that reopening is not repeated afterwards.
        Dim functionReturnValue As Boolean = True
        Dim i As Integer
        Dim j As Integer

        Dim tmpULONG As ULong

        Dim ByteSuccess As Boolean

        ' The real result. It stays False for unhandled table types, when the lock is not
        ' obtained, or when the initial read fails.
        Dim flag_writeSuccess As Boolean

        Dim startime As Double

        Dim cmd_write_array() As Byte

        ' Default result, returned by the early exit when offline.
        WriteCalibrationBytes = False

        ' userWriteDelay also serves as the bytes-per-command chunk size, capped at 8.
        If userWriteDelay > 8 Then
            userWriteDelay = 8
        End If

        Select Case ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.TabelType
            ' Type 0 tables involve no device traffic; only the local array and the modified flag
            ' are updated below.
            Case 0
                flag_writeSuccess = True
            Case 1
                ' Absolute device address of the first byte to write.
                tmpULONG = ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + offset_0_based_initial_table

                ' When offline nothing is written and the local array is left untouched.
                If Not CalibrationSession.IsOnline Then
                    WriteCalibrationBytes = False
                    Exit Function
                End If

                'lock of communication
                If ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_Client_LockForMe = 1 Then
                    ' Write enable is switched on here and off again after verification; both
                    ' calls are gated by writeProtectedEEprom.
                    If writeProtectedEEprom Then ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_EnWren()

                    ' The change log grows by one entry per byte, and entries from index old_up
                    ' onward belong to this write.
                    Dim old_up As Integer = ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo.Length

                    ReDim Preserve ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo(ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo.Length + lunghezza - 1)


                    Dim a() As Byte = {}
                    ' The current bytes are read first so each new log entry gets its valueBefore.
                    ' The read buffer is indexed from 1, hence a(cont + 1).
                    If ReadCalibrationBytes((idxDevice), offset_0_based_initial_table, lunghezza, a) Then

                        Dim cont As Integer = 0


                        For i = old_up To ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo.Length - 1
                            ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo(i).offset = offset_0_based_initial_table + (cont)
                            ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo(i).valueBefore = a(cont + 1)
                            cont = cont + 1
                        Next

                        ' Writes no longer than the chunk size go out in a single command.
                        If lunghezza <= userWriteDelay Then

                            ' The command array is 1-based: index 0 is unused and the bytes sit at
                            ' 1..lunghezza, matching the start index 1 passed to the writer.
                            cmd_write_array = New Byte(lunghezza) {}

                            ' 1 based
                            For i = 1 To lunghezza
                                cmd_write_array(i) = in0basedarray(i - 1)
                            Next

                            ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni((ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename), tmpULONG, cmd_write_array, 1, lunghezza)

                            ' Waits DD_ByteUpdateDelay for each byte written.
                            msPause(ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.DD_ByteUpdateDelay * lunghezza)

                        Else

                            Dim Byte_count As Integer
                            Dim max_data_count As Integer

                            Select Case userWriteDelay 'giusto particolare questo userdelay
                                ' Chunked write. For lunghezza 10 and userWriteDelay 4, commands
                                ' go to tmpULONG+0, +4 and +8 carrying 4, 4 and 2 bytes.
                                Case 2, 4, 8

                                    Byte_count = 0 'inizializza puntatore della sequenza dei dati dell'array dati che devono essere inviati

                                    While Byte_count < lunghezza 'inizio loop

                                        ' A fresh 1-based buffer is allocated for each chunk, as
                                        ' in the single-command case.
                                        ReDim cmd_write_array(userWriteDelay)

                                        max_data_count = userWriteDelay

                                        'aggiusto dimensione pacchetto se sono arrivato al margine....
                                        If (Byte_count + max_data_count > lunghezza) Then max_data_count = lunghezza - Byte_count


                                        For j = 1 To max_data_count
                                            Byte_count = Byte_count + 1

                                            cmd_write_array(j) = in0basedarray(Byte_count - 1)

                                        Next

                                        ' Byte_count has already advanced past the chunk, so
                                        ' Byte_count - max_data_count is the chunk's starting
                                        ' offset.
                                        ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni((ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename), CULng(tmpULONG + (Byte_count - max_data_count)), cmd_write_array, 1, max_data_count)

                                        ' The pause is sized to the full chunk width, even for a
                                        ' shorter final chunk.
                                        msPause(ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.DD_ByteUpdateDelay * userWriteDelay)

                                    End While
                                ' Any other width falls back to one byte per command, sent at
                                ' tmpULONG + i - 1 with a single-byte pause after each.
                                Case Else

                                    ReDim cmd_write_array(1)

                                    For i = 1 To lunghezza

                                        Byte_count = Byte_count + 1

                                        cmd_write_array(1) = in0basedarray(i - 1)

                                        ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni((ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename), CULng(tmpULONG + (Byte_count - 1)), cmd_write_array, 1, 1)

                                        'realtime
                                        msPause(ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.DD_ByteUpdateDelay)
                                    Next
                            End Select

                        End If


                        'scrivendo solo 1 byte basta una sola pausa
                        msPause(ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.DD_ByteUpdateDelay)

                        'initial time.
                        startime = My.Computer.Clock.TickCount



                        Dim internal_timeout As Integer

                        internal_timeout = 0
                        'loop of failure 500msec
                        Do

                            internal_timeout = internal_timeout + 1

                            ' Each pass reads back the whole range and assumes success until a
                            ' byte differs or the read returns fewer than lunghezza bytes.
                            flag_writeSuccess = True
                            'altra sequenza read

                            'realtime
                            Dim readBack() As Byte = {}
                            If ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_ReadCAN_versioni(CalibrationSession.IsOnline, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename, (ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + offset_0_based_initial_table), lunghezza, readBack, ByteSuccess) = lunghezza Then

                                For i = 1 To lunghezza 'inizio loop
                                    'loop of failure
                                    If readBack(i) <> in0basedarray(i - 1) Then flag_writeSuccess = False

                                    ' The last lunghezza log entries receive the read-back values;
                                    ' for i = 1 the index is Length - lunghezza, the first entry
                                    ' added by this call. Every pass overwrites them, so they end
                                    ' up holding the final read.
                                    ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo(ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo.Length + (i - 1) - lunghezza).valueAfter = readBack(i)

                                Next 'esce dalla sequenza 1 EEPROM byte loop

                            Else
                                flag_writeSuccess = False
                            End If

                            ' A match ends the loop early; otherwise it retries until 500 ms have
                            ' passed since startime.
                            If flag_writeSuccess Then Exit Do

                            If functionReturnValue Then
                                ' Only tables with opener content get a page-open attempt between
                                ' retries.
                                If (ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.CalibrationOpenerFieldContent <> "") Then

                                    Dim tmp_bErrPage As Boolean = False
                                    Dim tmp_bErrCmd As Boolean = False

                                    ' If the page opens, the timer restarts to give the device
                                    ' time to load it, and functionReturnValue is cleared so later
                                    ' failing passes do not reopen. If opening fails, the next
                                    ' failing pass tries again.
                                    Dim flgPreviousConfigPageEffectuated As Boolean = AddressRangeChecker.OpenCalibrationPage(idxDevice, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.CalibrationOpenerFieldContent, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, tmp_bErrPage, False, tmp_bErrCmd)
                                    If flgPreviousConfigPageEffectuated Then

                                        'se va a buon fine in uscita OK e la pagina di configurazione ha permesso di sbloccare la zona di scrittura.
                                        'initial time riarmata perchè il processore impiega un pò di tempo per scrivere in ram la nuova pagina aggiornata.

                                        startime = My.Computer.Clock.TickCount

                                        functionReturnValue = False

                                    End If

                                End If
                            End If

                        Loop Until (My.Computer.Clock.TickCount - startime) >= 500

                    Else
                        ' The initial read failed, so the log is cut back to old_up entries,
                        ' dropping those added above, and nothing is written.
                        ReDim Preserve ApplicationState.Calibrations(idxDevice).StepChangedBufferInfo(old_up - 1)
                        flag_writeSuccess = False
                    End If

                    If writeProtectedEEprom Then ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_DisWren()

                    ' The unlock follows every successful lock, whatever the write outcome.
                    ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_Client_UnLockForMe()

                End If

        End Select


        ' Only a verified write, or a type 0 table, updates the local copy.
        If flag_writeSuccess Then

            If (ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.TabelType = 1) Then
                'RE-ALLINEAMENTO ROM-RAM-------------------------------------------------------

                ApplicationState.SetTableModified(idxDevice, REALIGNMENT_RAM_ROM)

                'RE-ALLINEAMENTO ROM-RAM-------------------------------------------------------
            End If

            'quindi l'array dati è uguale all'array configuration....
            '------------------------------------------------------
            For i = 1 To lunghezza
                ' Both arrays are indexed from 0; the local mirror is offset by the table
                ' position.
                ApplicationState.Calibrations(idxDevice).Calibration_0based_Array(offset_0_based_initial_table + i - 1) = in0basedarray(i - 1)
            Next

        End If

        ' Returns the verify outcome, not functionReturnValue.
        WriteCalibrationBytes = flag_writeSuccess

    End Function

    ''' <summary>
    ''' Reads lunghezza bytes from the table at the given offset into rBuf. It returns True only
    ''' when the reader reports exactly lunghezza bytes, and otherwise the function's default False.
    ''' WriteCalibrationBytes reads the buffer starting at index 1.
    ''' </summary>
    Function ReadCalibrationBytes(ByVal idxDevice As Integer, ByVal offset_0_based_initial_table As Integer, ByVal lunghezza As Integer, ByRef rBuf() As Byte) As Boolean

        Dim bFlag As Boolean

        If ApplicationState.Calibrations(idxDevice).ECTCommObj.SCO_ReadCAN_versioni(CalibrationSession.IsOnline, ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.Devicename, (ApplicationState.Calibrations(idxDevice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + offset_0_based_initial_table), lunghezza, rBuf, bFlag) = lunghezza Then
            ReadCalibrationBytes = True
        End If

    End Function

    ''' <summary>
    ''' Updates only the local mirror and the modified flag, with no device traffic and no
    ''' change-log entries. The caller must ensure the local array covers offset + lunghezza.
    ''' </summary>
    Sub StoreCalibrationBytes(ByVal idxDevice As Integer, ByVal offset_0_based_initial_table As Integer, ByVal in0basedarray() As Byte, ByVal lunghezza As Integer)

        'RE-ALLINEAMENTO ROM-RAM-------------------------------------------------------

        Const REALIGNMENT_RAM_ROM As Boolean = True

        ApplicationState.SetTableModified(idxDevice, REALIGNMENT_RAM_ROM)

        Dim i As Integer

        For i = 1 To lunghezza
            ApplicationState.Calibrations(idxDevice).Calibration_0based_Array(offset_0_based_initial_table + i - 1) = in0basedarray(i - 1)
        Next

    End Sub


    ''' <summary>
    ''' Returns one table byte. For type 0 tables, or when valid_all_zone_ram is set, the byte comes
    ''' from local_0based_buffer; otherwise it is read from the device at base_address +
    ''' offset_0based. dispArrayOutOfRangeIndex reports whether a value was obtained.
    ''' </summary>
    Function ReadCalibrationByte(ByVal lockStatus As Boolean, ByVal idDev As Integer, ByVal dev_ccp As String, ByVal base_address As UInt64, ByVal offset_0based As Long, ByVal valid_all_zone_ram As Boolean, ByVal AlignFlag As Boolean, ByRef dispArrayOutOfRangeIndex As Boolean, ByRef local_0based_buffer() As Byte) As Byte

        'se ritorna fasle significa che nell'array , cioè al successivo rpogramma chiamante corrisponde un valore (per quella variabile) non realtime e statico.
        dispArrayOutOfRangeIndex = False

        Dim LocalB As Byte
        Dim _returnByte As Byte

        ' Type 0 tables, or callers vouching for the whole zone, are served from the buffer with
        ' no device access.
        If (ApplicationState.Calibrations(idDev).BasicCalibrationInfo.TabelType = 0 Or valid_all_zone_ram) Then

            If offset_0based <= UBound(local_0based_buffer) Then

                'il valore esiste realtime nella memoria di processo.

                'dal buffer-(per flash e ram) in quanto la parte già allineata e aggiornata.
                _returnByte = local_0based_buffer(offset_0based)

                dispArrayOutOfRangeIndex = True

            Else

                'non esiste e quindi occorre leggerlo adesso dalla CAN senza realtime per l'animazione

                ReDim Preserve local_0based_buffer(offset_0based)

                ' ReDim Preserve fills the new slots with 0, so a byte past the buffer end comes
                ' back as 0 while the flag is still set True.
                _returnByte = local_0based_buffer(offset_0based)

                dispArrayOutOfRangeIndex = True

            End If

        Else

            'LEGGO SOLO UN BYTE------------------------------------------------------------------------------------------------------------------------
            If ApplicationState.Calibrations(idDev).RICEVI_BYTE(lockStatus, dev_ccp, base_address + offset_0based, LocalB) Then
                'se il valore esiste allora è stato già aggiornato tramite il realtime
                _returnByte = LocalB

                ' With AlignFlag set, the device value is cached in the buffer, which is grown if
                ' needed, so a later buffer read finds it.
                If AlignFlag Then
                    If UBound(local_0based_buffer) < offset_0based Then
                        ReDim Preserve local_0based_buffer(offset_0based)
                    End If
                    local_0based_buffer(offset_0based) = LocalB
                End If

                dispArrayOutOfRangeIndex = True
            Else
                ' A failed device read returns 0 and clears the flag, and the buffer is left
                ' unchanged.
                _returnByte = 0
                dispArrayOutOfRangeIndex = False
            End If
        End If

        Return _returnByte

    End Function

End Module
End Namespace
