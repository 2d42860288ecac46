' Writes single edited calibration cells into the calibration byte image. It also refreshes the
' correction read-outs and handles save prompts, error resets and category-based loading. Each
' writer works the same way: it turns the breakpoint indexes bp1/bp2 into a byte offset from the
' object's byte_inizio.QByte, splits the value into one or two bytes, and passes them to
' StoreCalibrationBytes. It then copies the raw value into ContentArray.Vettore_visualizzato at
' (codice, bp1, bp2). UpdateCorrectionDisplay later reads that cached value back and compares it
' with Vettore_default. That is why a writer must update the cache only after the store, and must
' skip the update when the store is skipped.
Imports GallaNor

Namespace CalibrationGrid2
    Partial Module CalibrationGridModule
        ''' <summary>
        ''' Writes one byte for cell (bp1, bp2), using one of three layouts chosen by Equispaziato
        ''' and ThreeD_type. CByte raises OverflowException for values above 255 before anything is
        ''' stored, so the byte image and the display cache stay in step. Only valori(0) is used;
        ''' the 11-byte buffer is just the shape StoreCalibrationBytes takes.
        ''' </summary>
        Public Sub WriteSingleByte(ByVal codice As Integer, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal valore As ULong, ByVal bp1 As Integer, ByVal bp2 As Integer)
            Dim counter As Integer
            Dim btemp As Byte
            Dim valori(10) As Byte
            With Oggetto
                ' Non-equispaced layout: bp1 = 0 or bp2 = 0 means the object has only one
                ' breakpoint axis. Breakpoint bytes come before the data, so counter skips over
                ' them before the cell offset is added.
                If .Equispaziato = False Then
                    If .ThreeD_type = False Then
                        counter = 0
                        ' Both indexes zero means there is no cell, so nothing is written and the
                        ' cache is left untouched.
                        If bp1 = 0 And bp2 = 0 Then
                            Exit Sub
                        ElseIf bp1 = 0 Then   'caso solo una variabile
                            btemp = CByte(valore)
                            valori(0) = btemp
                            ' One-axis cell with counter 0. For QByte 100 and bp2 3, the byte goes
                            ' to 100 + 3 - 1 = 102.
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + bp2 - 1 + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        ElseIf bp2 = 0 Then
                            ' Skipping Bp1Count bytes places the cell after the bp1 axis values.
                            ' For QByte 100, Bp1Count 4 and bp1 2, the address is 100 + 1 + 4 =
                            ' 105.
                            counter = counter + .Bp1Count
                            btemp = CByte(valore)
                            valori(0) = btemp
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + bp1 - 1 + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        Else
                            ' Both axes are stored ahead of the table, so counter skips Bp1Count +
                            ' Bp2Count bytes. Cells then follow row by row, with rows of Bp1Count.
                            counter = counter + .Bp1Count
                            counter = counter + .Bp2Count
                            btemp = CByte(valore)
                            valori(0) = btemp
                            ' Example: QByte 100, Bp1Count 4, Bp2Count 3, bp1 2, bp2 3 gives 100 +
                            ' (1*4 + 2) + 7 = 113.
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + ((bp1 - 1) * .Bp1Count + bp2 - 1) + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        End If
                    Else
                        ' The ThreeD_type variant repeats the same three cases, but counter starts
                        ' at 1. Every address is therefore one byte further on: with bp1 0 and bp2
                        ' 1, the byte lands at QByte + 1 instead of QByte.
                        counter = 1
                        If bp1 = 0 And bp2 = 0 Then
                            Exit Sub
                        ElseIf bp1 = 0 Then   'caso solo una variabile
                            btemp = CByte(valore)
                            valori(0) = btemp
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + bp2 - 1 + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        ElseIf bp2 = 0 Then
                            counter = counter + .Bp1Count
                            btemp = CByte(valore)
                            valori(0) = btemp
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + bp1 - 1 + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        Else
                            counter = counter + .Bp1Count
                            counter = counter + .Bp2Count
                            btemp = CByte(valore)
                            valori(0) = btemp
                            StoreCalibrationBytes(codice, .byte_inizio.QByte + ((bp1 - 1) * .Bp1Count + bp2 - 1) + counter, valori, 1)
                            App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                        End If

                    End If
                Else
                    ' Equispaced objects store no breakpoint bytes, so counter stays 0. A cell
                    ' needs both indexes: if either is zero the sub returns without writing.
                    counter = 0
                    If bp1 = 0 Or bp2 = 0 Then
                        Exit Sub
                    Else
                        btemp = CByte(valore)
                        valori(0) = btemp
                        ' Example: QByte 100, Bp1Count 4, bp1 2, bp2 3 gives 100 + 4 + 2 = 106, a
                        ' plain row-major position.
                        StoreCalibrationBytes(codice, .byte_inizio.QByte + (bp1 - 1) * .Bp1Count + bp2 - 1 + counter, valori, 1)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Writes a two-byte value. The byte order comes from the LSBMSB setting of the device
        ''' named in BasicCalibrationInfo.Devicename. Offsets are counted in words and then doubled
        ''' to get bytes.
        ''' </summary>
        Public Sub WriteWordValue(ByVal codice As Integer, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal valore As ULong, ByVal bp1 As Integer, ByVal bp2 As Integer)
            Dim stop_valore As Boolean
            Dim counter, valore_i, valore_int As Integer
            Dim valori(10) As Byte
            ' Only bp2 picks the word. bp1 only chooses whether the bp1 axis is skipped, and
            ' serves as a cache index.
            If bp2 = 0 Then Exit Sub
            valore_i = bp2 - 1
            Dim indirizzo As Integer
            With Oggetto
                Select Case bp1
                    Case 0
                        counter = 0
                        valore_int = CInt(valore)
                        ' SplitIntToBytes fills valori(0..1) in device byte order and can raise
                        ' stop_valore. When it does, the sub returns before storing, so neither
                        ' the image nor Vettore_visualizzato changes.
                        SplitIntToBytes(valore_int, valori, App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(codice).BasicCalibrationInfo.Devicename).LSBMSB, stop_valore)
                        If stop_valore = True Then Exit Sub
                        ' With no bp1 axis the word index is bp2 - 1. For QByte 100 and bp2 3, the
                        ' bytes go to 100 + 2*2 = 104 and 105.
                        indirizzo = .byte_inizio.QByte + (valore_i + counter) * 2
                        StoreCalibrationBytes(codice, indirizzo, valori, 2)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = valore_int
                    Case Else
                        ' Any non-zero bp1 skips Bp1Count words. For Bp1Count 4 and bp2 3, the
                        ' word index is 2 + 4 = 6, giving QByte + 12.
                        counter = .Bp1Count
                        ' CInt raises OverflowException for values above Integer.MaxValue, before
                        ' any bytes are written.
                        valore_int = CInt(valore)
                        SplitIntToBytes(valore_int, valori, App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(codice).BasicCalibrationInfo.Devicename).LSBMSB, stop_valore)
                        If stop_valore = True Then Exit Sub
                        indirizzo = .byte_inizio.QByte + (valore_i + counter) * 2
                        StoreCalibrationBytes(codice, indirizzo, valori, 2)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = valore_int
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Two-byte counterpart of the non-equispaced WriteSingleByte cases. Every offset, counter
        ''' included, is in words and is doubled only at the end. Byte order again comes from the
        ''' device's LSBMSB setting.
        ''' </summary>
        Public Sub WriteIntValue(ByVal codice As Integer, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal valore As ULong, ByVal bp1 As Integer, ByVal bp2 As Integer)
            Dim counter, valore_int As Integer
            Dim valori(10) As Byte
            Dim indirizzo As Integer
            With Oggetto
                counter = 0
                If bp1 = 0 And bp2 = 0 Then Exit Sub
                ' The ThreeD_type flag shifts every cell by one word, matching the one-byte shift
                ' in WriteSingleByte.
                If .ThreeD_type = True Then counter = 1
                Dim stop_valore As Boolean
                If bp1 = 0 Then
                    valore_int = CInt(valore)
                    SplitIntToBytes(valore_int, valori, App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(codice).BasicCalibrationInfo.Devicename).LSBMSB, stop_valore)
                    If stop_valore = True Then Exit Sub
                    ' Example: not ThreeD, QByte 100, bp2 3 gives 100 + (2 + 0)*2 = 104.
                    indirizzo = .byte_inizio.QByte + (bp2 - 1 + counter) * 2
                    StoreCalibrationBytes(codice, indirizzo, valori, 2)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = valore_int
                ElseIf bp2 = 0 Then
                    counter = counter + .Bp1Count
                    valore_int = CInt(valore)
                    SplitIntToBytes(valore_int, valori, App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(codice).BasicCalibrationInfo.Devicename).LSBMSB, stop_valore)
                    If stop_valore = True Then Exit Sub
                    ' Example: ThreeD, Bp1Count 4, bp1 2 gives counter 5 and 100 + (1 + 5)*2 =
                    ' 112.
                    indirizzo = .byte_inizio.QByte + (bp1 - 1 + counter) * 2
                    StoreCalibrationBytes(codice, indirizzo, valori, 2)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = valore_int
                Else
                    counter = counter + .Bp1Count
                    counter = counter + .Bp2Count
                    valore_int = CInt(valore)
                    SplitIntToBytes(valore_int, valori, App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(codice).BasicCalibrationInfo.Devicename).LSBMSB, stop_valore)
                    If stop_valore = True Then Exit Sub
                    ' Example: ThreeD, Bp1Count 4, Bp2Count 3, bp1 2, bp2 3 gives counter 8 and
                    ' index 4 + 2 + 8 = 14, so the address is QByte + 28.
                    indirizzo = .byte_inizio.QByte + ((bp1 - 1) * .Bp1Count + bp2 - 1 + counter) * 2
                    StoreCalibrationBytes(codice, indirizzo, valori, 2)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = valore_int
                End If
            End With
        End Sub

        ''' <summary>
        ''' Single-byte counterpart of WriteWordValue. It uses the same case split on bp1 and the
        ''' same bp2 = 0 early exit, but offsets are in bytes and there is no byte-order handling.
        ''' </summary>
        Public Sub WriteByteValue(ByVal codice As Integer, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal valore As ULong, ByVal bp1 As Integer, ByVal bp2 As Integer)
            Dim counter, valore_i As Integer
            Dim btemp As Byte
            Dim valori(10) As Byte
            If bp2 = 0 Then Exit Sub
            valore_i = bp2 - 1
            With Oggetto
                Select Case bp1
                    Case 0
                        counter = 0
                        ' CByte fails for values above 255 before the store, so an oversized value
                        ' leaves both the image and the cache unchanged.
                        btemp = CByte(valore)
                        valori(0) = btemp
                        StoreCalibrationBytes(codice, .byte_inizio.QByte + valore_i + counter, valori, 1)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                    Case Else
                        counter = .Bp1Count
                        btemp = CByte(valore)
                        valori(0) = btemp
                        ' Example: Bp1Count 4, bp2 3 gives QByte + 2 + 4 = QByte + 6.
                        StoreCalibrationBytes(codice, .byte_inizio.QByte + valore_i + counter, valori, 1)
                        App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Same three-case byte addressing as the non-equispaced, non-ThreeD path of
        ''' WriteSingleByte, applied whatever the object's layout flags are.
        ''' </summary>
        Public Sub WriteSingleByteAddress(ByVal codice As Integer, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, ByVal valore As ULong, ByVal bp1 As Integer, ByVal bp2 As Integer)
            Dim counter As Integer
            Dim btemp As Byte
            Dim valori(10) As Byte
            With Oggetto
                counter = 0
                If bp1 = 0 And bp2 = 0 Then
                    Exit Sub
                ElseIf bp1 = 0 Then   'caso solo una variabile
                    btemp = CByte(valore)
                    valori(0) = btemp
                    StoreCalibrationBytes(codice, .byte_inizio.QByte + bp2 - 1 + counter, valori, 1)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                ElseIf bp2 = 0 Then
                    counter = counter + .Bp1Count
                    btemp = CByte(valore)
                    valori(0) = btemp
                    StoreCalibrationBytes(codice, .byte_inizio.QByte + bp1 - 1 + counter, valori, 1)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                Else
                    counter = counter + .Bp1Count
                    counter = counter + .Bp2Count
                    btemp = CByte(valore)
                    valori(0) = btemp
                    ' Example: QByte 100, Bp1Count 4, Bp2Count 3, bp1 2, bp2 3 gives 113, as in
                    ' WriteSingleByte.
                    StoreCalibrationBytes(codice, .byte_inizio.QByte + ((bp1 - 1) * .Bp1Count + bp2 - 1) + counter, valori, 1)
                    App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2) = btemp
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shows database message 33, with the file name as its one parameter. The user gets only
        ''' an OK button, so the result is not acted on.
        ''' </summary>
        Public Sub ShowErrorAndResetTable(ByVal codice As Integer, ByVal nomefile As String)

            Dim msgstr(0) As String
            msgstr(0) = nomefile
            Dim risultato As MsgBoxResult
            risultato = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, App.Data.StartupModule.SettingsDataSet, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 33, msgstr)
            ' The reset happens only in an online session. It clears the enabled flags and then
            ' re-initialises StaticTableStartAddress of the DevIDVAR entry keyed by nomefile, not
            ' by Devicename.
            If CalibrationEditorCore.CalibrationSession.IsOnline = True Then
                CalibrationFlags.SetEnabled(False)
                App.State.ApplicationState.Calibrations(codice).ECTCommObj.DevIDVAR(nomefile).StaticTableStartAddress.Initialize()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the absolute and percent correction boxes for the current grid cell. It
        ''' compares the displayed raw value with the default raw value, after both are scaled to
        ''' engineering units.
        ''' </summary>
        Public Sub UpdateCorrectionDisplay(ByVal codice As Integer)
            ' Returns without touching the controls while the Dentro_Grid_EnterCell flag is set.
            If App.State.ApplicationState.Calibrations(codice).Dentro_Grid_EnterCell = True Then Exit Sub
            Dim valore, Default_valore As Double
            Dim valore_b As Byte
            Dim valore_w As ULong
            Dim default_valore_b As Byte
            Dim default_valore_w As ULong
            Dim differenza As Double
            Dim internal_oggetto, numero_oggetto, bp1, bp2 As Integer
            Dim Oggetto As OggettoDescrittoreClassFromDatabase

            App.State.ApplicationState.CalibrationEditors(codice).Grid_Filter.GetCurrentCellBPsIndexes(bp1, bp2)
            numero_oggetto = App.State.ApplicationState.Calibrations(codice).indice_oggetto
            Oggetto = App.State.ApplicationState.Calibrations(codice).OGGETTI_ARRAY(numero_oggetto)
            ' GetDimensionKind picks which riga entry, and so which Scaling and Format, applies to
            ' this cell.
            internal_oggetto = GetDimensionKind(codice, numero_oggetto, bp1, bp2)
            With Oggetto
                ' One-byte objects are read back through CByte, so the cached value must fit
                ' 0..255. Wider objects pass the full cached value as a ULong. Signedness and
                ' width are left to BintoingDouble_X.
                If .BytesSingolaVar = 1 Then
                    valore_b = CByte(App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2))
                    valore = .riga(internal_oggetto).Scaling.BintoingDouble_X(CULng(valore_b), .BytesSingolaVar, .Signed)
                    default_valore_b = CByte(App.Data.StartupModule.ContentArray.Vettore_default(codice, bp1, bp2))
                    Default_valore = .riga(internal_oggetto).Scaling.BintoingDouble_X(CULng(default_valore_b), .BytesSingolaVar, .Signed)
                Else
                    valore_w = CULng(App.Data.StartupModule.ContentArray.Vettore_visualizzato(codice, bp1, bp2))
                    valore = .riga(internal_oggetto).Scaling.BintoingDouble_X(valore_w, .BytesSingolaVar, .Signed)
                    default_valore_w = CULng(App.Data.StartupModule.ContentArray.Vettore_default(codice, bp1, bp2))
                    Default_valore = .riga(internal_oggetto).Scaling.BintoingDouble_X(default_valore_w, .BytesSingolaVar, .Signed)

                End If
                ' Corrections are shown only when exactly one cell is selected. With several cells
                ' selected, a single difference has no meaning.
                If (App.State.ApplicationState.CalibrationEditors(codice).Grid_Filter.GetOnlyOneSelected() = True) Then
                    ' A zero default would make the percentage divide by zero. In that case the
                    ' percent controls are hidden and their text is cleared, while the absolute
                    ' difference is still shown.
                    If (Math.Abs(Default_valore) > 0) Then
                        ' Example: value 110 and default 100 give (110 - 100) / 100 * 100 = 10
                        ' percent.
                        differenza = ((valore - Default_valore) / Default_valore) * 100.0
                        CType(App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore, ToolStripControlHost).Text = LandaVik.StringModule.FORMATTA_VALORE(differenza, .riga(internal_oggetto).Format)
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_separatore.Visible = True
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore.Visible = True
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_etichetta.Visible = True

                    Else
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_separatore.Visible = False
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore.Visible = False
                        App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_etichetta.Visible = False
                        CType(App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore, ToolStripControlHost).Text = ""
                    End If
                    ' The absolute correction is value - default, formatted with the same row
                    ' Format. Both boxes and their separators and labels are made visible.
                    CType(App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore, ToolStripControlHost).Text = LandaVik.StringModule.FORMATTA_VALORE(valore - Default_valore, .riga(internal_oggetto).Format)
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore_separatore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore_etichetta.Visible = True
                Else
                    ' With several cells selected, both texts are blanked but all six controls
                    ' stay visible, so the toolbar layout does not move.
                    CType(App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore, ToolStripControlHost).Text = ""
                    CType(App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore, ToolStripControlHost).Text = ""
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_separatore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore_etichetta.Visible = True

                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore_separatore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore.Visible = True
                    App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore_etichetta.Visible = True
                End If
            End With
        End Sub

        ''' <summary>
        ''' Puts the correction and direct-input boxes back to their neutral texts. Visibility is
        ''' left as it is.
        ''' </summary>
        Public Sub ResetInputFields(ByVal codice As Integer)
            App.State.ApplicationState.CalibrationEditors(codice).correzione_assoluta_valore.Text = "0"
            App.State.ApplicationState.CalibrationEditors(codice).correzione_percentuale_valore.Text = ""

            App.State.ApplicationState.CalibrationEditors(codice).Valore_input_diretto.Text = "0"

        End Sub

        ''' <summary>
        ''' Asks whether to save before leaving a modified calibration. skiptoleave is the output:
        ''' True tells the caller to cancel the leave.
        ''' </summary>
        Public Sub ConfirmSaveCalibration(ByVal codice As Integer, ByVal command As Integer, ByRef skiptoleave As Boolean, ByVal primaitemcorretto As Boolean)

            Dim risultato As MsgBoxResult
            ' Cleared first, so every path that shows no prompt reports that leaving may go ahead.
            skiptoleave = False
            ' A prompt appears only for a loaded, non-reference calibration when command is 0 and
            ' the table is marked modified.
            If App.State.ApplicationState.Calibrations(codice).CalibrazioneCaricata = True Then
                If App.State.ApplicationState.Calibrations(codice).ReferenceCalibrationType = False Then
                    If command = 0 Then
                        If App.State.ApplicationState.GetTableModified(codice) = True Then
                            If App.State.ApplicationState.Calibrations(codice).NewToBeSaved = False Then
                                Dim msgstr(0) As String
                                msgstr(0) = BuildCalibrationTabTitle(codice)
                                Dim buttontyperesult As MsgBoxStyle
                                buttontyperesult = MsgBoxStyle.YesNoCancel
                                ' When primaitemcorretto is set the user gets only Yes/No. Cancel
                                ' is then impossible, and skiptoleave can become True only through
                                ' the save routines.
                                If primaitemcorretto Then
                                    buttontyperesult = MsgBoxStyle.YesNo
                                End If
                                risultato = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, App.Data.StartupModule.SettingsDataSet, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageCode, buttontyperesult, 37, msgstr)
                                If risultato = MsgBoxResult.Yes Then
                                    ' An existing calibration is reordered and reported first. It
                                    ' is then saved to its own file_tabella, and
                                    ' SaveCalibrationTable may itself set skiptoleave.
                                    CalibrationGrid.GridCalibration.ReorderObjectsAndReport(codice, True, True)
                                    If skiptoleave = False Then SaveCalibrationTable(codice, App.State.ApplicationState.Calibrations(codice).file_tabella, False, skiptoleave)
                                ElseIf risultato = MsgBoxResult.No Then
                                    ' No discards the edits by clearing the modified flag, so
                                    ' later checks see the table as saved.
                                    App.State.ApplicationState.SetTableModified(codice, False)
                                ElseIf risultato = MsgBoxResult.Cancel Then
                                    skiptoleave = True
                                End If
                            Else
                                Dim msgstr(0) As String
                                msgstr(0) = BuildCalibrationTabTitle(codice)
                                Dim buttontyperesult As MsgBoxStyle
                                buttontyperesult = MsgBoxStyle.YesNoCancel
                                If primaitemcorretto Then
                                    buttontyperesult = MsgBoxStyle.YesNo
                                End If
                                risultato = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, App.Data.StartupModule.SettingsDataSet, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageCode, buttontyperesult, 37, msgstr)
                                If risultato = MsgBoxResult.Yes Then
                                    ' A calibration that has never been saved goes through
                                    ' CollectNonEditableItems first. It may set skiptoleave, and
                                    ' in that case the Save As dialog is not opened.
                                    Dim ris As Boolean = CollectNonEditableItems(codice, True, skiptoleave)
                                    If skiptoleave = False Then SaveCalibrationAs(codice, False, skiptoleave)
                                ElseIf risultato = MsgBoxResult.No Then
                                    App.State.ApplicationState.SetTableModified(codice, False)
                                ElseIf risultato = MsgBoxResult.Cancel Then
                                    skiptoleave = True
                                End If
                            End If
                            ' Focus returns to the calibration editor after any answer to either
                            ' prompt.
                            FocusHelpers.FocusUtilities.FocusCalibrationControl(App.State.ApplicationState.CalibrationEditors(codice))
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sends a calibration update for editor e with its current modified state, message code
        ''' 1100 and zero payload values.
        ''' </summary>
        Public Sub ShowCalibrationPage(ByVal e As Integer)
            CalibrationMessaging.CalibrationBridge.SendCalibrationUpdate(e, App.State.ApplicationState.GetTableModified(e), 1100, 0UL, 0)
        End Sub

        ''' <summary>
        ''' Loads calibrations with the loader that matches the calibration's default category,
        ''' passing the deletion declarations list by reference. Any category not listed leaves
        ''' result at its default, False.
        ''' </summary>
        Public Function LoadCalibrationByCategory(ByVal codice As Integer, ByVal isChecksumSectionStaffa As Boolean, ByRef dichiarazioni_cancellazioni As System.Collections.Generic.List(Of TalvaLor.Calibration.CalibrationInfo)) As Boolean
            Dim result As Boolean
            Select Case App.State.ApplicationState.Calibrations(codice).default_Calibration_Category
                Case LandaVik.LorneNex.SoftwareCategory.Plug_in_Machine
                    result = LoadCategoryOneCalibrations(codice, isChecksumSectionStaffa, dichiarazioni_cancellazioni)

                Case LandaVik.LorneNex.SoftwareCategory.Intelligent_Plug_in
                    result = ReadCalibrationList(codice, isChecksumSectionStaffa, dichiarazioni_cancellazioni)
                Case LandaVik.LorneNex.SoftwareCategory.Smart_Machine
                    result = LoadCategoryTwoCalibrations(codice, isChecksumSectionStaffa, dichiarazioni_cancellazioni)
                Case LandaVik.LorneNex.SoftwareCategory.BUS_HandCat
                    result = LoadCategoryFourCalibrations(codice, isChecksumSectionStaffa, dichiarazioni_cancellazioni)
            End Select
            Return result
        End Function

    End Module
End Namespace
