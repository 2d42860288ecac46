' Turns calibration objects into display text and writes edited engineering values back into the
' calibration memory. GetObjectDisplayText picks a source by the object's parameter type: a text
' read, a single decoded byte, a raw read, or a value from limiticalcolati. ClampAndWriteValue
' clamps a typed value to the range its scaling row can represent and snaps it to what the binary
' encoding decodes back to. It then hands the integer to WriteObjectByType, which chooses a writer
' by parameter type. The writers here compute an address from byte_inizio and the grid row s and
' column x, store one byte or a two-byte word with StoreCalibrationBytes, and mirror the integer
' into StartupModule.ContentArray.Vettore_visualizzato at (e, s, x).
Imports App.Data
Imports App.State
Imports CalibrationEditorCore

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' ritorna  il valore formattato
    ''' </summary>
    Public Function GetObjectDisplayText(ByVal e As Integer, ByVal m As Integer) As String

        ' buffer receives the raw bytes of the single-value reads below; only buffer(0) is turned
        ' into the value that gets decoded.
        Dim buffer(3) As Byte
        Dim valorevar As UInteger
        Dim valore As Double
        Dim riturnvalore As String = ""

        Dim letto As Boolean


        Dim byte_iniziale_ausiliario As String = ""
        Dim bit_iniziale_ausiliario As String = ""


        Dim i1value As Boolean = True


        ' The object's tipo alone picks how the text is produced, and every tipo not listed below
        ' shows as an empty string.
        Select Case ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).tipo

            Case GallaNor.TipologiaParametro.CALDIR_EEP_ASSSOLUTO_SINGOLO_VALORE_SCALED

                ' Reads lunghezza_in_bytes.QByte bytes from byte_inizio.QByte at the selected
                ' table's absolute address for this device; the text returned is whatever the call
                ' leaves in byte_iniziale_ausiliario, and letto plays no part in the result.
                letto = ReadBufferAsText(e, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).byte_inizio.QByte, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).lunghezza_in_bytes.QByte, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue,
                                          byte_iniziale_ausiliario, bit_iniziale_ausiliario, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).GiaLetto, i1value)

                Return byte_iniziale_ausiliario

            Case GallaNor.TipologiaParametro.SINGLE_VALUE_WITH_CALIBRATION_RANGE_VAR
                ' Reads the object's value into buffer, online or offline according to
                ' CalibrationSession.IsOnline, using the device name and the selected table's
                ' start address.
                ApplicationState.Calibrations(e).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), buffer, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, i1value)


                ' Only the first byte read becomes the raw value; any further bytes in the
                ' four-byte buffer are not passed on.
                valorevar = buffer(0)

                ' Decoding uses the scaling of riga(2), the bit length from
                ' lunghezza_in_bytes.QBit and the object's sign flag; the display format below
                ' comes from the same row.
                valore = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(2).Scaling).Bintoing_edit_bit(valorevar, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).lunghezza_in_bytes.QBit, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed)

                Return LandaVik.StringModule.FORMATTA_VALORE(valore, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(2).Format)

            Case GallaNor.TipologiaParametro.SINGOLO_VALORE_SENZA_CALIBRAZIONE

                ApplicationState.Calibrations(e).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), buffer, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, i1value)
                ' This type skips scaling; FormatRawValue turns the raw bytes into text for
                ' calibration e.
                Return FormatRawValue(e, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), buffer)

            Case Is = GallaNor.TipologiaParametro.RAW_X,
                GallaNor.TipologiaParametro.INGEG_X,
                GallaNor.TipologiaParametro.INGEG_X1,
                GallaNor.TipologiaParametro.INGEG_X2,
                GallaNor.TipologiaParametro.INGEG_Y,
                GallaNor.TipologiaParametro.INGEG_Y1,
                GallaNor.TipologiaParametro.INGEG_Y2,
                GallaNor.TipologiaParametro.INGEG_Z,
                GallaNor.TipologiaParametro.SINGLE_RAW_X_LIM,
                GallaNor.TipologiaParametro.SINGLE_RAW_X_LIM2,
                GallaNor.TipologiaParametro.SINGLE_RAW_Y_LIM,
                GallaNor.TipologiaParametro.SINGLE_RAW_Y_LIM1,
                GallaNor.TipologiaParametro.SINGLE_RAW_Y_LIM2,
                GallaNor.TipologiaParametro.CALC_STATUS,
                GallaNor.TipologiaParametro.DELTA_X_BPm1_Bp0,
                GallaNor.TipologiaParametro.DELTA_X_BPm2_Bp1,
                GallaNor.TipologiaParametro.DELTA_X_BPm3_Bp2,
                GallaNor.TipologiaParametro.ECHO_SOGLIA_RICHIESTO

                ' These types are not read from the device: the value comes from limiticalcolati
                ' using only the object's tipo as key.
                valore = ApplicationState.Calibrations(e).limiticalcolati(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).tipo)
                Return LandaVik.StringModule.FORMATTA_VALORE(valore, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(2).Format)

            Case Else
                Return ""

        End Select


    End Function

    ''' <summary>
    ''' Clamps the engineering value y for object m into the range of scaling row o, snaps it to the
    ''' value the stored integer decodes back to, and writes it at grid cell (s, x). y is ByRef, so
    ''' the caller sees the value actually stored. z True means a single cell is edited: the cell
    ''' text is updated and its selection removed afterwards.
    ''' </summary>
    Public Sub ClampAndWriteValue(ByVal e As Integer, ByVal m As Integer, ByVal o As Integer, ByVal s As Integer, ByVal x As Integer, ByRef y As Double, ByVal z As Boolean)
        Dim minimo, massimo, minmaxeng1, minmaxeng2 As Double
        Dim val_intero As UInt64
        Dim minmaxbin1 As UInt64 = 0
        Dim minmaxbin2 As UInt64 = 0

        With ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)

            ' These starting extremes are always overwritten by the ordering step below.
            minimo = Double.MaxValue
            massimo = Double.MinValue

            'cerco minimo e massimo della scala
            GallaNor.EvneZa.MinMaxIngCalcolato(CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar, 0, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed, (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).FloatValue), minmaxeng1, minmaxeng2, minmaxbin1, minmaxbin2)
            ' MinMaxIngCalcolato fills minmaxeng1 and minmaxeng2 from the scaling, byte width,
            ' sign and float flag, and they may come back in either order, so the smaller becomes
            ' minimo.
            If minmaxeng1 < minmaxeng2 Then
                minimo = minmaxeng1
                massimo = minmaxeng2
            Else
                minimo = minmaxeng2
                massimo = minmaxeng1
            End If


            ' Out-of-range values are pinned to the bound and then round-tripped through
            ' Ingtobin_X and BintoingDouble_X, so y becomes the engineering value the stored
            ' integer decodes to. Example: with a range of 0 to 100, typing 150 sets y to 100
            ' before the round trip.
            If y > massimo Then
                y = massimo
                val_intero = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).Ingtobin_X(y, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed, False)
                y = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).BintoingDouble_X(val_intero, (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar), CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed)
            ElseIf y < minimo Then
                y = minimo
                val_intero = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).Ingtobin_X(y, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed, False)
                y = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).BintoingDouble_X(val_intero, (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar), CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed)
            Else
                ' In-range values are round-tripped too, and the decoded result is checked against
                ' the bounds again because the conversion may move it past one.
                val_intero = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).Ingtobin_X(y, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar, CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed, False)
                y = (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling).BintoingDouble_X(val_intero, (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar), CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed)
                If y > massimo Then
                    y = massimo
                ElseIf y < minimo Then
                    y = minimo
                End If
            End If

            ' Str always writes a period as the decimal separator and a leading space for
            ' non-negative numbers, which Trim removes, so 12.5 becomes "12.5".
            If z Then
                'selezionato piu punti non scrivo isulla griglia perchè restituirebbe errore sulla cella multipli val
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetCurrentCellValue(Trim(Str(y)))
            End If


            ' The integer is recomputed from the final y, because every branch above may have
            ' changed y after its own conversion.
            val_intero = CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).riga(o).Scaling.Ingtobin_X(y, (CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).BytesSingolaVar), CType(ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), GallaNor.OggettoDescrittoreClassFromDatabase).Signed, False)

            ' WriteObjectByType chooses the byte layout for this object's tipo and stores
            ' val_intero at cell (s, x).
            WriteObjectByType(e, ApplicationState.Calibrations(e).OGGETTI_ARRAY(m), val_intero, s, x)

            ' Records m as the last modified object of this calibration.
            ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = m
        End With

        ' Selection cleanup runs only in the single-cell case, after the value has been stored.
        If z Then
            CalibrationGrid.GridCalibration.RemoveSelectedRowColumn(e, s, x)
        End If

    End Sub

    ''' <summary>
    ''' scrive i valori intero del vettore
    ''' </summary>
    ''' <param name="o">valore intero da scrivere</param>
    Public Sub WriteObjectByType(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        With m

            ' Sends the integer o to one writer by the object's tipo. Each writer gets the same e,
            ' m, o, s and x, so the grid coordinates decide the address inside the writer.
            ' CALDIR_EEP_ASSSOLUTO_SINGOLO_VALORE_SCALED and any tipo not listed write nothing.
            Select Case CType(m, GallaNor.OggettoDescrittoreClass).tipo

                Case GallaNor.TipologiaParametro.CALDIR_EEP_ASS_MULTIPLO_VALORE_VAR
                    ' CALDIR_EEP_ASS_MULTIPLO_VALORE_VAR and
                    ' CALDIR_EEP_ASSSOLUTO_MULTIPLO_VALORE_ARPW18 share WriteSingleByte.
                    WriteSingleByte(e, m, o, s, x)


                Case GallaNor.TipologiaParametro.CALDIR_EEP_ASSSOLUTO_MULTIPLO_LEGGI1_VALORE_SCALED_WORDINV_Stack96
                    WriteTwoBytesChecked(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.CALDIR_EEP_ASSOLUTO_MULTIPLO_LEGGI1_VALORE_VAR
                    WriteByteByRangeMode(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.CALDIR_EEP_ASSSOLUTO_MULTIPLO_VALORE_ARPW18

                    WriteSingleByte(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.CALDIR_EEP_RPA_MULTIPLO_VALORE_VAR

                    WriteByteValue(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.VALUE_2BYTE_FIRST_BP1COUNTXBP2COUNT_VAR

                    WriteSingleByteAddress(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.VALUE_2BYTE_FIRST_VAR

                    WriteWordValue(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.CALDIR_EE_START_ADDRESS_VAR

                    WriteIntValue(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.ZERO

                    WriteByteAtOffset(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.MULTIPLE_SUB_FUNCTION_OPTION

                    WriteByteInGrid(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.FIX_CALDIR_EEP_ASS_MULTIPLO_PRIMA_WORD

                    WriteByteGuarded(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.CALDIR_EE_INSERT_PASSWORD_VAR

                    WriteGridByte(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.MULTIPLE_SUB_FUNCTION_OPTION_VIC

                    WriteWordGuarded(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.MULTIPLE_SUB_FUNCTION_OPTION_LINKED

                    WriteWordInGrid(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.PASSWORD_SETTINGS

                    WriteByteAtColumn(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.FATTORE_D_CORREZIONE

                    WriteByteToGridCell(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.TYPE_OF_BP_POSITION

                    WriteWordIfSelected(e, m, o, s, x)

                Case GallaNor.TipologiaParametro.BPnCORR_2BYTES

                    WriteWordToGridCell(e, m, o, s, x)

                ' This case has no body, so this type falls through without a write, like any
                ' unlisted tipo.
                Case GallaNor.TipologiaParametro.CALDIR_EEP_ASSSOLUTO_SINGOLO_VALORE_SCALED

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Stores o as a two-byte word for column x, with the row s left out of the address: offset =
    ''' byte_inizio + (x - 1) * 2. For example, byte_inizio 100 and x 3 give bytes 104 and 105.
    ''' </summary>
    Public Sub WriteTwoBytesChecked(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, pos_colonna, val_intero_int As Integer
        Dim appoggio(10) As Byte
        Dim ritornovalue As Boolean

        ' Column 0 holds no data value, so nothing is written for it.
        If x = 0 Then Exit Sub

        pos_colonna = x - 1


        With m


            who = 0
            val_intero_int = o

            ' SplitIntToBytes orders the two bytes by the device's LSBMSB setting. A True
            ' ritornovalue ends the method before the calibration memory or the display mirror
            ' changes.
            SplitIntToBytes(val_intero_int, appoggio, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, ritornovalue)
            If ritornovalue Then
                Exit Sub
            End If

            ' who is always 0 here, so it adds nothing to the offset.
            StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + (pos_colonna + who) * 2, appoggio, 2)
            ' Vettore_visualizzato gets the same integer at (e, s, x), keeping the displayed array
            ' in step with the stored bytes.
            StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_int

        End With

    End Sub

    ''' <summary>
    ''' Stores o as one byte at byte_inizio + (x - 1); the row s only selects the display mirror
    ''' cell.
    ''' </summary>
    Public Sub WriteByteAtOffset(ByVal e As Integer, ByVal m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, pos_colonna As Integer
        Dim val_intero_byte As Byte

        Dim appoggio(10) As Byte


        If x = 0 Then Exit Sub

        pos_colonna = x - 1


        With CType(m, GallaNor.OggettoDescrittoreClassFromDatabase)

            who = 0

            val_intero_byte = o


            appoggio(0) = val_intero_byte


            StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + who, appoggio, 1)
            StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

        End With
    End Sub

    ''' <summary>
    ''' Stores one byte in a row-major table with Bp1Count bytes per row, at offset (s - 1) *
    ''' Bp1Count + (x - 1). Example: Bp1Count 8, s 2 and x 3 give byte_inizio + 11.
    ''' </summary>
    Public Sub WriteByteInGrid(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who As Integer
        Dim val_intero_byte As Byte
        Dim appoggio(10) As Byte


        With m

            who = 0

            ' Both indices must be above 0 because each is turned into a 0-based index below; row
            ' 0 and column 0 write nothing.
            If s > 0 And x > 0 Then

                val_intero_byte = o


                appoggio(0) = val_intero_byte


                StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + ((s - 1) * CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count + (x - 1)) + who, appoggio, 1)
                StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte
            End If

        End With

    End Sub

    ''' <summary>
    ''' Writes a two-byte word at byte_inizio + (x - 1) * 2 for any row above 0. The row number does
    ''' not enter the address, so every row s &gt; 0 writes the same word for a given column.
    ''' </summary>
    Public Sub WriteWordGuarded(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim ritornovalue As Boolean
        Dim who, pos_colonna, val_intero_int As Integer
        Dim appoggio(10) As Byte

        If x = 0 Then Exit Sub

        pos_colonna = x - 1

        With m

            Select Case s

                ' Row 0 is left unchanged, including its display mirror.
                Case 0

                Case Else

                    who = 0
                    val_intero_int = o
                    SplitIntToBytes(val_intero_int, appoggio, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, ritornovalue)
                    If ritornovalue Then
                        Exit Sub
                    End If

                    StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + (pos_colonna + who) * 2, appoggio, 2)
                    StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_int

            End Select


        End With

    End Sub

    ''' <summary>
    ''' Two-byte version of the row-major layout: the word index (s - 1) * Bp1Count + (x - 1) is
    ''' doubled to a byte offset. Example: Bp1Count 8, s 2 and x 3 give index 11 and bytes
    ''' byte_inizio + 22 and + 23.
    ''' </summary>
    Public Sub WriteWordInGrid(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, val_intero_int As Integer
        Dim appoggio(10) As Byte
        Dim ritornovalue As Boolean

        With m

            who = 0

            If s > 0 And x > 0 Then

                val_intero_int = o
                ' If SplitIntToBytes reports failure through ritornovalue, neither the calibration
                ' memory nor Vettore_visualizzato is touched.
                SplitIntToBytes(val_intero_int, appoggio, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, ritornovalue)
                If ritornovalue Then
                    Exit Sub
                End If

                StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + ((s - 1) * CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count + (x - 1) + who) * 2, appoggio, 2)
                StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_int
            End If

        End With

    End Sub

    ''' <summary>
    ''' Single-byte counterpart of WriteWordGuarded: writes at byte_inizio + (x - 1) for any row
    ''' above 0, and nothing for row 0 or column 0.
    ''' </summary>
    Public Sub WriteByteGuarded(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, pos_colonna As Integer
        Dim val_intero_byte As Byte

        Dim appoggio(10) As Byte

        If x = 0 Then Exit Sub

        pos_colonna = x - 1


        With m

            Select Case s

                Case 0

                Case Else

                    who = 0

                    val_intero_byte = o

                    appoggio(0) = val_intero_byte

                    StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + who, appoggio, 1)
                    StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

            End Select


        End With
    End Sub

    ''' <summary>
    ''' Uses the same row-major single-byte layout as WriteByteInGrid, with Bp1Count bytes per row;
    ''' it writes only when s and x are both above 0.
    ''' </summary>
    Public Sub WriteGridByte(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who As Integer
        Dim val_intero_byte As Byte
        Dim appoggio(10) As Byte


        With m

            who = 0

            If s > 0 And x > 0 Then

                who = 0

                val_intero_byte = o


                appoggio(0) = val_intero_byte


                StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + ((s - 1) * CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count + (x - 1)) + who, appoggio, 1)
                StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte
            End If

        End With

    End Sub

    ''' <summary>
    ''' Writes one byte at byte_inizio + (x - 1) for every row, row 0 included, since the Select
    ''' Case on x has only a Case Else; s matters only for the display mirror.
    ''' </summary>
    Public Sub WriteByteAtColumn(ByVal e As Integer, ByVal m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim tipovariabile, pos_colonna As Integer
        Dim val_intero_byte As Byte

        Dim appoggio(10) As Byte


        If x = 0 Then Exit Sub

        pos_colonna = x - 1


        With CType(m, GallaNor.OggettoDescrittoreClassFromDatabase)

            Select Case x

                Case Else

                    tipovariabile = 0

                    val_intero_byte = o


                    appoggio(0) = val_intero_byte


                    StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + tipovariabile, appoggio, 1)
                    StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

            End Select


        End With
    End Sub

    ''' <summary>
    ''' Does the same single-byte row-major write as WriteByteInGrid and WriteGridByte: offset (s -
    ''' 1) * Bp1Count + (x - 1), only for s and x above 0.
    ''' </summary>
    Public Sub WriteByteToGridCell(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who As Integer
        Dim val_intero_byte As Byte
        Dim appoggio(10) As Byte


        With m

            who = 0

            If s > 0 And x > 0 Then

                val_intero_byte = o


                appoggio(0) = val_intero_byte


                StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + ((s - 1) * CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count + (x - 1)) + who, appoggio, 1)
                StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte
            End If

        End With

    End Sub

    ''' <summary>
    ''' Uses the same word layout as WriteWordGuarded, byte_inizio + (x - 1) * 2, and is skipped for
    ''' row 0 and column 0.
    ''' </summary>
    Public Sub WriteWordIfSelected(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim ritornovalue As Boolean
        Dim who, pos_colonna, val_intero_int As Integer
        Dim appoggio(10) As Byte

        If x = 0 Then Exit Sub

        pos_colonna = x - 1

        With m

            Select Case s

                Case 0

                Case Else

                    who = 0
                    val_intero_int = o
                    SplitIntToBytes(val_intero_int, appoggio, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, ritornovalue)
                    If ritornovalue Then
                        Exit Sub
                    End If

                    StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + (pos_colonna + who) * 2, appoggio, 2)
                    StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_int

            End Select


        End With

    End Sub

    ''' <summary>
    ''' Uses the same word layout as WriteWordInGrid, byte offset ((s - 1) * Bp1Count + (x - 1)) *
    ''' 2, and writes only for s and x above 0.
    ''' </summary>
    Public Sub WriteWordToGridCell(ByVal e As Integer, ByRef m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, val_intero_int As Integer
        Dim appoggio(10) As Byte
        Dim ritornovalue As Boolean

        With m

            who = 0

            If s > 0 And x > 0 Then

                val_intero_int = o
                SplitIntToBytes(val_intero_int, appoggio, ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, ritornovalue)
                If ritornovalue Then
                    Exit Sub
                End If

                StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + ((s - 1) * CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count + (x - 1) + who) * 2, appoggio, 2)
                StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_int
            End If

        End With

    End Sub

    ''' <summary>
    ''' Writes one byte whose address depends on RangeCorrectionModeForEquiSpacedBP. In mode 0, row
    ''' 0 uses the first Bp1Count bytes and every other row uses the next block. In modes 1 to 3,
    ''' only rows above 0 write, into the first block. Any other mode writes nothing.
    ''' </summary>
    Public Sub WriteByteByRangeMode(ByVal e As Integer, ByVal m As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal o As UInt64, ByVal s As Integer, ByVal x As Integer)

        Dim who, pos_colonna As Integer
        Dim val_intero_byte As Byte

        Dim appoggio(10) As Byte

        If x = 0 Then Exit Sub

        pos_colonna = x - 1


        With CType(m, GallaNor.OggettoDescrittoreClassFromDatabase)

            Select Case CType(m, GallaNor.OggettoDescrittoreClass).RangeCorrectionModeForEquiSpacedBP

                Case 0

                    Select Case s

                        Case 0

                            ' Row 0 in mode 0 starts at byte_inizio, offset x - 1.
                            who = 0

                            val_intero_byte = o

                            appoggio(0) = val_intero_byte

                            StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + who, appoggio, 1)
                            StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

                        Case Else

                            ' Every row above 0 maps to the second block at offset Bp1Count + (x -
                            ' 1). For example, with Bp1Count 10 and byte_inizio 200, rows 1 and 2
                            ' at x 4 both give byte 213.
                            who = CType(m, GallaNor.OggettoDescrittoreClass).Bp1Count

                            val_intero_byte = o

                            appoggio(0) = val_intero_byte

                            StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + who, appoggio, 1)
                            StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

                    End Select

                Case 1, 2, 3

                    Select Case s

                        Case 0

                            ' In these modes row 0 has no storage, so an edit to it is dropped,
                            ' display mirror included.
                            Exit Sub

                        Case Else

                            ' Rows above 0 share the first block here, at byte_inizio + (x - 1),
                            ' whatever their row number.
                            who = 0

                            val_intero_byte = o

                            appoggio(0) = val_intero_byte

                            StoreCalibrationBytes(e, CType(m, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + pos_colonna + who, appoggio, 1)
                            StartupModule.ContentArray.Vettore_visualizzato(e, s, x) = val_intero_byte

                    End Select

            End Select


        End With
    End Sub


End Module
End Namespace
