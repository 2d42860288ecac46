' Prompts for a new value of one calibration object, encodes it into the device's byte layout and
' sends it through WriteCalibrationBytes. The object's tipo picks the encoding. Paired scale
' values (22 with 12, 13 with 23, 14–20 with 24–30) become 16-bit words, and the partner object is
' recalculated and redrawn as well. Strings, bit fields and plain numbers each have their own
' branch, and multi-byte numeric writes follow the device's LSBMSB flag. After a successful write
' the grid cells, value cache and comparison pair are refreshed, and an online type 1 table
' reports the changed range through NotifyTableAddress.
Imports DevComponents.DotNetBar
Imports TalvaLor
Imports GallaNor
Imports LandaVik
Imports App.State.ApplicationState
Imports CalibrationEditorCore
Imports Calibration.Conversion
Imports CalibrationEditor


Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Slave_id selects the Calibrations entry and index_OGGETTI_ARRAY selects the object inside
    ''' it. A save_rif_tree of "cdesc" makes every handled branch return before prompting.
    ''' consentiValoriFuoriRange is passed to the edit dialogs. When an encoded value falls outside
    ''' its word range, that flag also ends the method without writing instead of prompting again.
    ''' setEnabledOnly suppresses the grid cell updates and the comparison recalculation, but the
    ''' device write and value reloads still happen.
    ''' </summary>
    Public Sub WriteObjectCalibration(ByVal Slave_id As Integer, ByVal index_OGGETTI_ARRAY As Integer, ByVal node As DevComponents.AdvTree.Node, ByVal save_rif_tree As String, Optional ByVal consentiValoriFuoriRange As Boolean = False, Optional ByVal rif_modifica As String = "", Optional ByVal setEnabledOnly As Boolean = False)
        ' Scrive nell'oggetto il nuovo valore inserito
        Dim modificato As Boolean = False
        Dim valore_stringa As String = ""
        Dim prompt_string As String = ""
        Dim cancel As Boolean
        Dim command_string As String = ""
        ' Two-byte scratch buffer used for every 16-bit word write. The string and multi-byte
        ' numeric branches replace it with a new array sized to the object.
        Dim buffer_da_inviare(1) As Byte
        ' Index_slave and Slave_id carry the same index throughout. The branches use Index_slave,
        ' while the final notification uses Slave_id.
        Dim Index_slave = Slave_id

        ' finestra_confronto is captured before any edit. Only the tipo 22 branch consults it, and
        ' it skips RecalculateCalibrationPair when the value is -1 or less.
        Dim flag_ricalcolo_puntatori As Integer = Calibrations(Index_slave).finestra_confronto
        With Calibrations(Slave_id).OGGETTI_ARRAY(index_OGGETTI_ARRAY)
            ' tipo selects the encoding. A tipo listed with an empty body, or not listed at all,
            ' leaves modificato False, so nothing is written or notified.
            Select Case .tipo
                ' Start limit of a scale pair whose stop limit is the tipo 12 object. Editing the
                ' start rewrites both 16-bit words of this object: a step derived from the span
                ' stop − start goes to QByte, and a temp value derived from the start goes to
                ' QByte+2.
                Case 22
                    ' A "cdesc" reference leaves the object untouched, here and in every other
                    ' handled branch.
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim scala_start_defaultLOC As Double
                    Dim scala_stopLOC As Double
                    Dim scala_stepLOC As Double
                    Dim scala_tempLOC As Double
                    Dim indice_default As OggettoDescrittoreClassFromDatabase
                    Dim indice_ScalaBar As OggettoDescrittoreClassFromDatabase
                    Dim default_apply_statoZN2 As Double
                    Dim decimal_number As Double
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    ' Both limits come from limiticalcolati, the values Calcola_limite last
                    ' derived. The span therefore uses the stop currently held for the paired tipo
                    ' 12 object.
                    scala_start_defaultLOC = Calibrations(Index_slave).limiticalcolati(22)
                    scala_stopLOC = Calibrations(Index_slave).limiticalcolati(12)
                    Do
                        ' The dialog starts from the current start limit and returns the entry in
                        ' scala_start_defaultLOC. If the dialog sets cancel, the edit is abandoned
                        ' with nothing written.
                        EditDoubleValue(CalibrationEditors(Index_slave), scala_start_defaultLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                        If cancel Then Exit Sub
                        indice_default = Calibrations(Index_slave).OGGETTI_ARRAY(Calibrations(Index_slave).IndiceOggettoLim(22))
                        ' indice_ScalaBar is the tipo 12 object. Its riga(4).ZN1 sets the
                        ' power-of-two factor below, whereas the tipo 12 branch uses the edited
                        ' object's own ZN1.
                        indice_ScalaBar = Calibrations(Index_slave).OGGETTI_ARRAY(Calibrations(Index_slave).IndiceOggettoLim(12))

                        default_apply_statoZN2 = .riga(4).ZN2
                        ' A zero ZN2 is treated as 1, so this multiplier never zeroes the divisor
                        ' of the step formula.
                        If default_apply_statoZN2 = 0 Then default_apply_statoZN2 = 1
                        decimal_number = 2 ^ indice_ScalaBar.riga(4).ZN1

                        ' Example: ZN1 = 0 and ZN2 = 0 give decimal_number 1 and a factor of 1.
                        ' With start 1000 and stop 61000, step is 3840000000 / 60000 = 64000 and
                        ' temp is 64000 × 1000 / 15000000 ≈ 4.27.
                        scala_stepLOC = 3840000000.0 / (decimal_number * (scala_stopLOC - scala_start_defaultLOC) * default_apply_statoZN2)
                        scala_tempLOC = scala_stepLOC * decimal_number * scala_start_defaultLOC * default_apply_statoZN2 / 15000000.0
                        ' Only a step within 0..65535 fits the unsigned 16-bit word and leaves the
                        ' loop. With positive factors, a stop equal to the start makes the Double
                        ' division yield Infinity, and a stop below the start makes the step
                        ' negative. Both cases send the user back to the dialog.
                        If scala_stepLOC >= 0 AndAlso scala_stepLOC <= 65535 Then Exit Do
                        ' When the caller permits out-of-range values, the method ends here
                        ' without writing rather than asking again.
                        If consentiValoriFuoriRange Then Exit Sub
                        ' Altrimenti rieseguo il ciclo per reinserimento valore
                    Loop


                    Dim scala_step_L, scala_step_H As Byte
                    ' Despite the _L/_H names, Int(step / 256) is the high byte and the remainder
                    ' is the low byte, so 64000 gives 250 and 0. Assigning the Double remainder to
                    ' a Byte rounds it to the nearest integer.
                    scala_step_L = Int(scala_stepLOC / 256)  'MSB
                    scala_step_H = scala_stepLOC - scala_step_L * 256  'LSB


                    ' With LSBMSB False the device receives the high byte first, so 64000 goes out
                    ' as 250, 0. With LSBMSB True it goes out as 0, 250.
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(scala_step_L, Byte)
                        buffer_da_inviare(1) = CType(scala_step_H, Byte)
                        ' The step word occupies the object's first two bytes at QByte, and the
                        ' temp word follows at QByte+2.
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ' On a failed write the error is shown, the table is reset and
                            ' StepChangedBufferInfo is emptied. The method then returns before
                            ' modificato is set, so no notification follows.
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(scala_step_H, Byte)
                        buffer_da_inviare(1) = CType(scala_step_L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If
                    ' stessa cosa per temp

                    scala_step_L = Int(scala_tempLOC / 256)  'MSB
                    ' The temp value is usually fractional. In the example, 4.27 gives a high byte
                    ' of 0 and a low byte rounded to 4.
                    scala_step_H = scala_tempLOC - scala_step_L * 256  'LSB
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(scala_step_L, Byte)
                        buffer_da_inviare(1) = CType(scala_step_H, Byte)
                        ' If this second write fails, nothing here undoes the step word already
                        ' written at QByte. Only the refresh steps that follow are skipped.
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(scala_step_H, Byte)
                        buffer_da_inviare(1) = CType(scala_step_L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    default_apply_statoZN2 = .riga(4).ZN2
                    If default_apply_statoZN2 = 0 Then default_apply_statoZN2 = 1
                    decimal_number = 2 ^ .riga(4).ZN1
                    ' The limit of this object is recalculated first. The limiticalcolati entry
                    ' for its tipo is then formatted with riga(2).Format into its grid cell.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)
                    ' The stop object's limit uses the same step word, so it is recalculated and
                    ' its cell redrawn too, reusing this object's format.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(12), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(12)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(12), .riga(2).Format), Nothing)
                    ' Reloads the calibration values for this slave after both limits have been
                    ' refreshed.
                    ReadCalibrationValues(Index_slave, "")
                    If setEnabledOnly = False Then
                        ' The pair recalculation runs only when the comparison window value
                        ' captured at entry exceeded -1.
                        If flag_ricalcolo_puntatori > -1 Then
                            Index_slave = Slave_id
                            ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                        End If
                    End If
                    modificato = True

                ' Stop limit of the scale pair begun by the tipo 22 object. The same two words are
                ' recomputed, but here the stop is edited and the power-of-two factor uses this
                ' object's own riga(4).ZN1.
                Case 12
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim scala_start_defaultLOC As Double
                    Dim scala_stopLOC As Double
                    Dim scala_stepLOC As Double
                    Dim scala_tempLOC As Double
                    Dim indice_default As OggettoDescrittoreClassFromDatabase
                    Dim indice_ScalaBar As OggettoDescrittoreClassFromDatabase
                    Dim default_apply_statoZN2 As Double
                    Dim decimal_number As Double
                    Dim msb_temp As Integer
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    scala_start_defaultLOC = Calibrations(Index_slave).limiticalcolati(22)
                    scala_stopLOC = Calibrations(Index_slave).limiticalcolati(12)
                    Do
                        ' The dialog starts from the current stop limit. The start stays the value
                        ' held in limiticalcolati(22).
                        EditDoubleValue(CalibrationEditors(Index_slave), scala_stopLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                        If cancel Then Exit Sub
                        indice_ScalaBar = Calibrations(Index_slave).OGGETTI_ARRAY(Calibrations(Index_slave).IndiceOggettoLim(12))
                        indice_default = Calibrations(Index_slave).OGGETTI_ARRAY(Calibrations(Index_slave).IndiceOggettoLim(22))

                        default_apply_statoZN2 = .riga(4).ZN2
                        If default_apply_statoZN2 = 0 Then default_apply_statoZN2 = 1
                        decimal_number = 2 ^ .riga(4).ZN1

                        ' Same formula as the tipo 22 branch. Example: start 0, stop 60000 and ZN1
                        ' and ZN2 both 0 give step 64000 and temp 0, which are sent as 250, 0 and
                        ' 0, 0 with LSBMSB False.
                        scala_stepLOC = 3840000000.0 / (decimal_number * (scala_stopLOC - scala_start_defaultLOC) * default_apply_statoZN2)
                        scala_tempLOC = scala_stepLOC * decimal_number * scala_start_defaultLOC * default_apply_statoZN2 / 15000000.0
                        If scala_stepLOC >= 0 AndAlso scala_stepLOC <= 65535 Then Exit Do
                        If consentiValoriFuoriRange Then Exit Sub
                        ' Altrimenti rieseguo il ciclo per reinserimento valore
                    Loop


                    Dim scala_step_L, scala_step_H As Byte
                    msb_temp = CShort(Int(scala_stepLOC / 256))
                    scala_step_L = msb_temp  'MSB
                    scala_step_H = scala_stepLOC - scala_step_L * 256  'LSB


                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(scala_step_L, Byte)
                        buffer_da_inviare(1) = CType(scala_step_H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(scala_step_H, Byte)
                        buffer_da_inviare(1) = CType(scala_step_L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If
                    ' stessa cosa per temp

                    scala_step_L = Int(scala_tempLOC / 256)  'MSB
                    scala_step_H = scala_tempLOC - scala_step_L * 256  'LSB
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(scala_step_L, Byte)
                        buffer_da_inviare(1) = CType(scala_step_H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(scala_step_H, Byte)
                        buffer_da_inviare(1) = CType(scala_step_L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    default_apply_statoZN2 = .riga(4).ZN2
                    If default_apply_statoZN2 = 0 Then default_apply_statoZN2 = 1
                    ' This object's limit is recalculated and its cell redrawn, then the same is
                    ' done for the paired start object.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(22), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(22)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(22), .riga(2).Format), Nothing)
                    ReadCalibrationValues(Index_slave, "")
                    ' Unlike the tipo 22 branch, the pair recalculation here depends only on
                    ' setEnabledOnly.
                    If setEnabledOnly = False Then ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    modificato = True

                ' Tipo 13 takes an entry up to 65535 and splits it into a high part and a low
                ' part. The high part is written as a word at QByte and the low part as a word at
                ' QByte+2. The tipo 23 partner is refreshed afterwards.
                Case 13
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim valoreLOC As Double
                    Dim valore_alto As Double
                    Dim valore_basso As Double
                    Dim msb_temp As Integer
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    valoreLOC = Calibrations(Index_slave).limiticalcolati(13)
                    Do
                        EditDoubleValue(CalibrationEditors(Index_slave), valoreLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                        If cancel Then Exit Sub
                        ' Entries above 65535 send the user back to the dialog, or end the method
                        ' when out-of-range values are permitted.
                        If Not (valoreLOC > 65535) Then Exit Do
                        If consentiValoriFuoriRange Then Exit Sub
                    Loop


                    Dim RIC3L, RIC3H As Byte
                    ' Example: 1000 splits into valore_alto 3 (1000 / 256, truncated) and
                    ' valore_basso 232 (1000 − 3 × 256).
                    msb_temp = CShort(Int(valoreLOC / 256))
                    valore_alto = msb_temp
                    valore_basso = valoreLOC - valore_alto * 256
                    msb_temp = CShort(Int(valore_alto / 256))
                    ' For entries up to 65535, valore_alto is at most 255, so RIC3L is 0 and RIC3H
                    ' carries valore_alto. In the example, 1000 gives the word 0, 3.
                    RIC3L = msb_temp  'MSB
                    RIC3H = valore_alto - RIC3L * 256  'LSB

                    ' The high-part word goes to QByte, with its two bytes ordered by LSBMSB as in
                    ' the other branches.
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(RIC3L, Byte)
                        buffer_da_inviare(1) = CType(RIC3H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(RIC3H, Byte)
                        buffer_da_inviare(1) = CType(RIC3L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    ' The low part is encoded the same way into the word at QByte+2. For 1000 this
                    ' gives 0, 232 with LSBMSB False.
                    msb_temp = CShort(Int(valore_basso / 256))
                    RIC3L = msb_temp  'MSB
                    RIC3H = valore_basso - RIC3L * 256  'LSB
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(RIC3L, Byte)
                        buffer_da_inviare(1) = CType(RIC3H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(RIC3H, Byte)
                        buffer_da_inviare(1) = CType(RIC3L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)
                    ' The partner tipo 23 object, found through IndiceOggettoLim(23), is
                    ' recalculated and its cell redrawn as well.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(23), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(23)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(23), .riga(2).Format), Nothing)
                    ReadCalibrationValues(Index_slave, "")
                    If setEnabledOnly = False Then ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    modificato = True

                ' Tipo 23 writes its entry as a single 16-bit word at QByte+2 and leaves the word
                ' at QByte as it is. The tipo 13 partner is refreshed afterwards.
                Case 23
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim valoreLOC As Double
                    Dim valore_basso As Double
                    Dim msb_temp As Integer
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    valoreLOC = Calibrations(Index_slave).limiticalcolati(23)
                    Do
                        EditDoubleValue(CalibrationEditors(Index_slave), valoreLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                        If cancel Then Exit Sub
                        If Not (valoreLOC > 65535) Then Exit Do
                        If consentiValoriFuoriRange Then Exit Sub
                    Loop


                    Dim RIC3L, RIC3H As Byte
                    ' Example: 1000 gives RIC3L 3 and RIC3H 232, which are sent as 3, 232 with
                    ' LSBMSB False.
                    valore_basso = valoreLOC
                    msb_temp = CShort(Int(valore_basso / 256))
                    RIC3L = msb_temp  'MSB
                    RIC3H = valore_basso - RIC3L * 256  'LSB

                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(RIC3L, Byte)
                        buffer_da_inviare(1) = CType(RIC3H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(RIC3H, Byte)
                        buffer_da_inviare(1) = CType(RIC3L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)
                    ' The partner tipo 13 object is recalculated and redrawn after this object's
                    ' own cell.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(13), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(13)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(13), .riga(2).Format), Nothing)
                    ReadCalibrationValues(Index_slave, "")
                    If setEnabledOnly = False Then ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    modificato = True

                ' Types 14 to 20 store an offset relative to their partner of tipo + 10 (24 to
                ' 30). The word written is the scaled entry minus the partner's scaled value, and
                ' it must fall within 0..65535.
                Case 14, 15, 16, 17, 18, 19, 20
#Region "OggettoBarraLenta1"
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim valoreLOC As Double
                    Dim scala_stepLOC As Double
                    Dim RIC3LOC As Double
                    Dim indice50ms As Integer
                    Dim msb_temp As Integer
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    ' Each pass of the outer loop restarts the dialog from the stored limit, so a
                    ' rejected entry is not offered again as the starting value.
                    Do
                        valoreLOC = Calibrations(Index_slave).limiticalcolati(.tipo)
                        ' The inner loop keeps prompting while the raw, unscaled entry exceeds
                        ' 65535. This loop does not check consentiValoriFuoriRange.
                        Do
                            EditDoubleValue(CalibrationEditors(Index_slave), valoreLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                            If cancel Then Exit Sub
                        Loop While valoreLOC > 65535

                        ' IndiceOggettoLim maps a tipo to its object index, here the partner with
                        ' tipo + 10. For example, tipo 15 pairs with 25.
                        indice50ms = Calibrations(Index_slave).IndiceOggettoLim(.tipo + 10)
                        ' The partner's limit is scaled by 10 raised to the partner's own
                        ' riga(3).XD2, which puts it in the same integer units as the word.
                        scala_stepLOC = Calibrations(Index_slave).limiticalcolati(.tipo + 10) * 10 ^ Calibrations(Index_slave).OGGETTI_ARRAY(indice50ms).riga(3).XD2
                        ' When this object's XD1 is 2, the partner value keeps its sign. Any other
                        ' XD1 uses its magnitude.
                        Select Case .riga(3).XD1
                            Case 2
                            Case Else
                                scala_stepLOC = Math.Abs(scala_stepLOC)
                        End Select
                        ' Example: XD2 1 and an entry of 50 give 500. A partner limit of 20 with
                        ' XD2 1 gives 200, so RIC3LOC is 300.
                        RIC3LOC = valoreLOC * 10 ^ .riga(3).XD2 - scala_stepLOC
                        ' A negative result or one above 65535 loops back to the dialog. If
                        ' out-of-range values are permitted, the method ends instead, without
                        ' writing.
                        If RIC3LOC < 0 Then
                            If consentiValoriFuoriRange Then Exit Sub
                        Else
                            If Not (RIC3LOC > 65535) Then Exit Do
                            If consentiValoriFuoriRange Then Exit Sub
                        End If
                    Loop


                    Dim RIC3L, RIC3H As Byte
                    ' 300 splits into 1 and 44 (1 × 256 + 44). It is sent at QByte as 1, 44 with
                    ' LSBMSB False, or as 44, 1 otherwise.
                    msb_temp = CShort(Int(RIC3LOC / 256))
                    RIC3L = msb_temp  'MSB
                    RIC3H = RIC3LOC - RIC3L * 256  'LSB

                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(RIC3L, Byte)
                        buffer_da_inviare(1) = CType(RIC3H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(RIC3H, Byte)
                        buffer_da_inviare(1) = CType(RIC3L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                    ' The tipo + 10 partner is recalculated and redrawn as well, since the offset
                    ' just written was computed from its limit.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(.tipo + 10), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(.tipo + 10)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo + 10), .riga(2).Format), Nothing)
                    ReadCalibrationValues(Index_slave, "")
                    If setEnabledOnly = False Then ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    modificato = True
#End Region

                ' Types 24 to 30 are the bases that the tipo 14–20 objects are offsets from. The
                ' scaled entry is written as one 16-bit word at QByte+2.
                Case 24, 25, 26, 27, 28, 29, 30
#Region "OggettoBarraLenta2"
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim valoreLOC As Double
                    Dim scala_stepLOC As Double
                    Dim msb_temp As Integer
                    command_string = .riga(2).VarName & " (" & Trim(Str(.riga(3).MinEdit)) & " - " & Trim(Str(.riga(3).MaxEdit)) & ")"
                    valoreLOC = Calibrations(Index_slave).limiticalcolati(.tipo)
                    Do
                        EditDoubleValue(CalibrationEditors(Index_slave), valoreLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(3).MinEdit, .riga(3).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                        If cancel Then Exit Sub
                    Loop While valoreLOC * (10 ^ .riga(3).XD2) > 65535

                    scala_stepLOC = valoreLOC * (10 ^ .riga(3).XD2)
                    Select Case .riga(3).XD1
                        ' An XD1 of 2 marks a signed value. The scaled entry is converted to Int64
                        ' and passed to CONV_COMP2_INVERSA_seCCA with width 2, and scala_stepLOC
                        ' takes Temp's value after that call.
                        Case 2
                            ' e' negativo allora cambio segno
                            Dim Temp As Int64
                            Temp = CType(scala_stepLOC, Int64)
                            MathModule.CONV_COMP2_INVERSA_seCCA(Temp, 2)
                            scala_stepLOC = Temp
                        Case Else
                            ' Other XD1 values store the magnitude, so −12.5 with XD2 1 is written
                            ' as 125.
                            scala_stepLOC = Math.Abs(scala_stepLOC)
                    End Select


                    Dim RIC3L, RIC3H As Byte
                    ' Example: 655.35 with XD2 2 gives 65535, which splits into 255 and 255.
                    msb_temp = CShort(Int(scala_stepLOC / 256))
                    RIC3L = msb_temp  'MSB
                    RIC3H = scala_stepLOC - RIC3L * 256  'LSB

                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                        buffer_da_inviare(0) = CType(RIC3L, Byte)
                        buffer_da_inviare(1) = CType(RIC3H, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    Else
                        buffer_da_inviare(0) = CType(RIC3H, Byte)
                        buffer_da_inviare(1) = CType(RIC3L, Byte)
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte + 2, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then
                            ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If
                    End If

                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, index_OGGETTI_ARRAY, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                    ' The tipo − 10 partner, whose offset was computed from this base, is
                    ' recalculated and its cell redrawn.
                    Calibrations(Index_slave).Calcola_limite(CalibrationSession.IsOnline, Calibrations(Index_slave).IndiceOggettoLim(.tipo - 10), Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True, Calibrations(Index_slave).Calibration_0based_Array)
                    Dim Indice_ = Calibrations(Index_slave).IndiceOggettoLim(.tipo - 10)
                    If setEnabledOnly = False Then UpdateGroupCellText(Index_slave, Indice_, save_rif_tree, StringModule.FORMATTA_VALORE(Calibrations(Index_slave).limiticalcolati(.tipo - 10), .riga(2).Format), Nothing)
                    ReadCalibrationValues(Index_slave, "")
                    If setEnabledOnly = False Then ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    modificato = True
#End Region

                ' For string objects, the current text is read, edited within the object's byte
                ' length and written back as a fixed-size UTF-8 block.
                Case 6
#Region "OggettoStringa"
                    If save_rif_tree = "cdesc" Then Exit Sub
                    command_string = .riga(2).VarName
                    ' ReadBufferAsText supplies the current text in valore_stringa. A False result
                    ' ends the method before the dialog opens.
                    If ReadBufferAsText(Index_slave, .byte_inizio.QByte, .lunghezza_in_bytes.QByte, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valore_stringa, prompt_string, .GiaLetto, True) = False Then Exit Sub
                    ' FitDescriptorName lets the user edit the text, with the object's byte length
                    ' as the limit, and returns the result in valore_stringa.
                    FitDescriptorName(valore_stringa, .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .lunghezza_in_bytes.QByte, cancel, consentiValoriFuoriRange, rif_modifica)
                    If cancel Then Exit Sub
                    buffer_da_inviare = System.Text.Encoding.UTF8.GetBytes(valore_stringa)   ' string to byte()
                    ' Array.Resize pads a shorter encoding with zero bytes and cuts a longer one
                    ' to exactly the object's length, so the write covers the whole field. For
                    ' example, "AB" in a 4-byte field becomes 65, 66, 0, 0.
                    Array.Resize(buffer_da_inviare, .lunghezza_in_bytes.QByte)
                    Dim arraylength = .lunghezza_in_bytes.QByte
                    If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, arraylength, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub
                    If setEnabledOnly = False Then
                        ' The cell shows the edited string itself. No limit recalculation or value
                        ' reload follows for strings.
                        UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, valore_stringa, Nothing)
                        ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    End If
                    modificato = True
#End Region

                ' For bit-field objects, the field is lunghezza_in_bytes.QBit bits starting at bit
                ' byte_inizio.QBit of byte QByte, and it may run into the next byte. Only the
                ' field's bits are replaced, and the surrounding bits are rewritten as they were.
                Case 9
#Region "OggettoDefault_Bit"
                    If save_rif_tree = "cdesc" Then Exit Sub
                    command_string = .riga(2).VarName
                    Dim valori_default(3) As Byte

                    ' Fills valori_default with the object's current raw value. Only its first
                    ' byte is decoded below.
                    Calibrations(Index_slave).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), valori_default, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True)
                    ' Bintoing_edit_bit turns the raw bits into the engineering value shown in the
                    ' dialog, using Signed and the field width.
                    Dim value As Double = .riga(2).Scaling.Bintoing_edit_bit(valori_default(0), .lunghezza_in_bytes.QBit, .Signed)
                    EditCalibrationBitValue(CalibrationEditors(Index_slave), value, .lunghezza_in_bytes.QBit, .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, .Signed, cancel, consentiValoriFuoriRange, rif_modifica)
                    If cancel Then Exit Sub
                    ' The edited value is converted back to its raw bit pattern. Bit 0 of
                    ' value_da_inviare is the field's first bit.
                    Dim value_da_inviare As Byte = .riga(2).Scaling.Ingtobin_edit_bit(value, .lunghezza_in_bytes.QBit, .Signed)
                    ' The surrounding bits are taken from the local image
                    ' Calibration_0based_Array, not from the value read above.
                    Dim save_old_byte As Byte = Calibrations(Index_slave).Calibration_0based_Array(.byte_inizio.QByte)
                    Dim save_old_byte_shift As Byte
                    ' A field that runs past bit 7 also needs the following byte. For example,
                    ' QBit 6 with 3 bits covers bits 6 and 7 plus the first bit of the next byte.
                    If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then save_old_byte_shift = Calibrations(Index_slave).Calibration_0based_Array(.byte_inizio.QByte + 1)
                    ' With LSBMSB True, bits are numbered from the least significant end. Field
                    ' bit n lands at position QBit + n, and positions of 8 or more go to the
                    ' second byte at position − 8.
                    If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = True Then
                        For bit_index As Byte = .byte_inizio.QBit To CType(.byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1, Byte)
                            If bit_index < 8 Then
                                ' Valore_dei_bit extracts the single field bit at offset bit_index
                                ' − QBit, and SetBitFlag then places it into the saved byte.
                                Dim value_da_cui_togliere As Byte = MathModule.Valore_dei_bit(value_da_inviare, bit_index - .byte_inizio.QBit, bit_index - .byte_inizio.QBit, False)
                                CalibrationHelpers.SetBitFlag(save_old_byte, value_da_cui_togliere, bit_index)
                            Else
                                Dim value_da_cui_togliere As Byte = MathModule.Valore_dei_bit(value_da_inviare, bit_index - .byte_inizio.QBit, bit_index - .byte_inizio.QBit, False)
                                CalibrationHelpers.SetBitFlag(save_old_byte_shift, value_da_cui_togliere, bit_index - 8)
                            End If
                        Next
                    Else
                        ' With LSBMSB False, bits are numbered from the most significant end, so
                        ' position p maps to 7 − p. In the QBit 6, 3-bit example, the bits go to
                        ' positions 1 and 0 of the first byte and position 7 of the second.
                        For bit_index As Byte = .byte_inizio.QBit To CType(.byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1, Byte)
                            If bit_index < 8 Then
                                Dim value_da_cui_togliere As Byte = MathModule.Valore_dei_bit(value_da_inviare, bit_index - .byte_inizio.QBit, bit_index - .byte_inizio.QBit, False)
                                CalibrationHelpers.SetBitFlag(save_old_byte, value_da_cui_togliere, CType(7 - bit_index, Byte))
                            Else
                                Dim value_da_cui_togliere As Byte = MathModule.Valore_dei_bit(value_da_inviare, bit_index - .byte_inizio.QBit, bit_index - .byte_inizio.QBit, False)
                                CalibrationHelpers.SetBitFlag(save_old_byte_shift, value_da_cui_togliere, CType(7 - (bit_index - 8), Byte))
                            End If
                        Next
                    End If
                    ' Two bytes are written when the field crosses into the next byte. Otherwise
                    ' only the first byte is written.
                    If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then
                        buffer_da_inviare(0) = save_old_byte
                        buffer_da_inviare(1) = save_old_byte_shift
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 2, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub
                    Else
                        buffer_da_inviare(0) = save_old_byte
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 1, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub
                    End If

                    If setEnabledOnly = False Then
                        ' The cell shows the edited engineering value, formatted with
                        ' riga(2).Format.
                        UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(value, .riga(2).Format), Nothing)
                        ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                    End If
                    modificato = True
#End Region

                ' For plain numeric objects, BytesSingolaVar chooses between a multi-byte path
                ' (float or integer) and a single-byte path.
                Case 1
#Region "OggettoDefault"
                    If save_rif_tree = "cdesc" Then Exit Sub
                    Dim valLOC As Double
                    If .BytesSingolaVar >= 2 Then
                        command_string = .riga(2).VarName
                        Dim valori_default(3) As Byte

                        ' legge il valore di default
                        Calibrations(Index_slave).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), valori_default, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True)

                        ' A 4-byte object with FloatValue set is treated as a single-precision
                        ' float. Any other multi-byte width goes through integer scaling.
                        If .FloatValue And .BytesSingolaVar = 4 Then
                            ' BitConverter reads the bytes in the host's byte order. The result is
                            ' then mapped to the scaled engineering unit shown in the dialog.
                            valLOC = BitConverter.ToSingle(valori_default, 0)
                            valLOC = .riga(2).Scaling.IngOrigToScaledIng_X_Double(valLOC)
                            EditDoubleValue(CalibrationEditors(Index_slave), valLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(2).MinEdit, .riga(2).MaxEdit, cancel, consentiValoriFuoriRange, rif_modifica)
                            If cancel Then Exit Sub

                            ' scrive nel dispositivo il nuovo valore
                            buffer_da_inviare = System.BitConverter.GetBytes(.riga(2).Scaling.IngToIng_Scaled_to_Orig_X_Single(valLOC, False))
                            ' For a 4-byte object the resize keeps all four bytes.
                            ReDim Preserve buffer_da_inviare(.BytesSingolaVar - 1)
                            ' With LSBMSB False the bytes are reversed, which puts the most
                            ' significant byte first on a little-endian host.
                            If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then Array.Reverse(buffer_da_inviare)
                            If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, .BytesSingolaVar, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub
                            ' aggiorna il nuovo valore modificato sulla grafica
                            If setEnabledOnly = False Then
                                UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, StringModule.FORMATTA_VALORE(valLOC, .riga(2).Format), Nothing)
                                ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                            End If
                            ' The value reload is limited to this object's FactoryName. A True
                            ' result also refreshes the comparison menus.
                            If ReadCalibrationValues(Index_slave, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).FactoryName) Then ComparisonModule.RefreshCalibrationMenus(False)
                        Else

                            ' siccome è un multi byte estrae per inserire nel grafico
                            Dim valLOCint As UInt32 = MathModule.CalcolavaloreDaArray(valori_default)
                            valLOC = .riga(2).Scaling.BintoingDouble_X(valLOCint, .BytesSingolaVar, .Signed)

                            EditCalibrationValue(Slave_id, CalibrationEditors(Index_slave), valLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, .Signed, cancel, consentiValoriFuoriRange, rif_modifica)
                            If cancel Then Exit Sub
                            ' inserimento int nel dispositivo
                            Dim value_da_inviare As UInt32 = .riga(2).Scaling.Ingtobin_X(valLOC, .BytesSingolaVar, .Signed, False)
                            ' Example on a little-endian host: a 2-byte raw value of 0x1234 gives
                            ' 34, 12, 0, 0. ReDim Preserve keeps 34, 12, and LSBMSB False reverses
                            ' it to 12, 34.
                            buffer_da_inviare = System.BitConverter.GetBytes(value_da_inviare)
                            ReDim Preserve buffer_da_inviare(.BytesSingolaVar - 1)
                            If Calibrations(Index_slave).ECTCommObj.DevIDVAR(Calibrations(Index_slave).BasicCalibrationInfo.Devicename).LSBMSB = False Then Array.Reverse(buffer_da_inviare)
                            If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, .BytesSingolaVar, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub

                            If setEnabledOnly = False Then
                                ' The cell text is rebuilt from the raw value just sent, so it
                                ' shows what FormatRawValue produces from those bytes rather than
                                ' the typed entry.
                                UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, Trim(FormatRawValue(Index_slave, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), ToBytesByWidth(value_da_inviare, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).FloatValue, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).BytesSingolaVar))), Nothing)
                                ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                            End If
                            If ReadCalibrationValues(Index_slave, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).FactoryName) Then ComparisonModule.RefreshCalibrationMenus(False)
                        End If
                    Else
                        ' For single-byte objects, the current byte is decoded, edited in the
                        ' binary editor and written back as one byte with no byte-order handling.
                        command_string = .riga(2).VarName
                        Dim valori_default(3) As Byte
                        ' legge il valore di default
                        Calibrations(Index_slave).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), valori_default, Calibrations(Index_slave).BasicCalibrationInfo.Devicename, Calibrations(Index_slave).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True)

                        Dim valLOCint As UInt32 = MathModule.CalcolavaloreDaArray(valori_default)
                        If .BytesSingolaVar >= 2 Then
                            valLOC = .riga(2).Scaling.BintoingDouble_X(valLOCint, .BytesSingolaVar, .Signed)
                        Else
                            ' For a one-byte object only the combined value narrowed to a Byte is
                            ' scaled.
                            Dim Temp As Byte = CType(valLOCint, Byte)
                            valLOC = .riga(2).Scaling.BintoingDouble_X(Temp, .BytesSingolaVar, .Signed)
                        End If

                        ' EditBinaryValue receives the scaled value, the Scaling object and the
                        ' riga(2) limits, and returns the entry in valLOC.
                        EditBinaryValue(Slave_id, CalibrationEditors(Index_slave), valLOC, "", .DescrizioneOggetto(LanguageIndex + 1), Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), .riga(2).VarName, .riga(2).Format, .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, .Signed, cancel, consentiValoriFuoriRange, rif_modifica)

                        If cancel Then Exit Sub
                        ' inserimento int nel dispositivo
                        Dim value_da_inviare As Byte = .riga(2).Scaling.Ingtobin_X(valLOC, .BytesSingolaVar, .Signed, False)
                        buffer_da_inviare(0) = value_da_inviare
                        If WriteCalibrationBytes(Index_slave, .byte_inizio.QByte, buffer_da_inviare, 1, True, Calibrations(Index_slave).BasicCalibrationInfo.DD_PageSize) = False Then ShowErrorAndResetTable(Index_slave, Calibrations(Index_slave).BasicCalibrationInfo.Devicename) : Array.Resize(Calibrations(Index_slave).StepChangedBufferInfo, 0) : Exit Sub
                        If setEnabledOnly = False Then
                            UpdateGroupCellText(Index_slave, index_OGGETTI_ARRAY, save_rif_tree, Trim(FormatRawValue(Index_slave, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY), ToBytesByWidth(value_da_inviare, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).FloatValue, Calibrations(Index_slave).OGGETTI_ARRAY(index_OGGETTI_ARRAY).BytesSingolaVar))), Nothing)
                            ComparisonModule.RecalculateCalibrationPair(Index_slave, index_OGGETTI_ARRAY)
                        End If
                    End If
                    ' Unlike the multi-byte path, no value reload or menu refresh follows a
                    ' single-byte write.
                    modificato = True
#End Region

                ' These tipo values are recognised but have no edit action here. They write
                ' nothing and leave modificato False.
                Case 7, 8
                Case 2, 3
                Case 4, 5
                Case 67, 68
                Case 62, 63
                Case 64, 65
                Case 72, 73
                Case 74, 75
                Case 10
                Case 11
                Case 21
                Case 66
                Case 69
                Case 70
                Case 71
            End Select
        End With

        If modificato Then
            ' When the session is online and the table has TabelType 1, the reported address is
            ' the table's read-only start address plus the object's QByte, as a ULong, and the
            ' length is the object's full QByte length. Branches that wrote only at QByte+2 still
            ' report the range starting at QByte.
            If CalibrationSession.IsOnline And Calibrations(Slave_id).BasicCalibrationInfo.TabelType = 1 Then NotifyTableAddress(Slave_id, CULng(Calibrations(Slave_id).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + Calibrations(Slave_id).OGGETTI_ARRAY(index_OGGETTI_ARRAY).byte_inizio.QByte), Calibrations(Slave_id).OGGETTI_ARRAY(index_OGGETTI_ARRAY).lunghezza_in_bytes.QByte)
        End If
    End Sub
End Module
End Namespace
