' Computes calibration limits and scalings from bytes held in a calibration table, and provides a
' few helpers for groups, object slots and date text. Every byte read goes through
' Leggi_byte_da_tabella. It serves the byte from a local array when the table type is 0 or the
' object is flagged as already read; otherwise it fetches the byte from the device through
' RICEVI_BYTE and can store it back into the array. Calcola_limite reads a pair of values with
' Leggi_2_valori_per_limite and stores its result in limiticalcolati, keyed by object type.
' Calcola_conv_da_padre reads those entries for a related object and the one after it, so the
' related limits must already be computed before a dependent row is scaled. The reading methods
' set the object's GiaLetto only after every byte succeeded, which makes later reads of that
' object come from the array.
#Region "Imports"

Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.MathModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports FennoRelLibrary

#End Region

#Region "Calibration"

Namespace TalvaLor
Partial Public Class Calibration

    ''' <summary>
    ''' Reads two raw values for the object and turns them into one limit according to its tipo,
    ''' storing it in limiticalcolati(tipo). The Boolean result comes from numeric assignments:
    ''' Return 0 gives False and the final 1 gives True. A later object with the same tipo
    ''' overwrites the stored limit. Any tipo not listed, or any failed read, returns False and
    ''' leaves limiticalcolati untouched.
    ''' </summary>
    Public Function Calcola_limite(
                                   ByVal on_line_mode As Boolean,
                                   ByVal indice_oggetto As Integer,
                                   ByVal DeviceName As String,
                                   ByVal iniziotabella As ULong,
                                   ByVal assegnazione_a_vettore_tabella As Boolean,
                                   ByRef Generica_Tabella_array_0based() As Byte
                                  ) As Boolean

        Dim VALORE1(3) As Byte
        Dim VALORE2(3) As Byte
        Dim valore_lettoLow As Double
        Dim valore_lettoHigh As Double
        Dim valorecalcolato As Double
        Dim NZold As Double
        Dim assegnazione As Double
        Dim assegnazione2 As Double
        Dim division As Double
        Dim valore_limiteLow As ULong
        Dim tipo As Integer

        tipo = OGGETTI_ARRAY(indice_oggetto).tipo
        Select Case tipo
            Case 22
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    ' Both values are assembled as index 1 times 256 plus index 0;
                    ' Leggi_2_valori_per_limite has already placed the bytes in that order for the
                    ' device's endianness.
                    valore_lettoLow = VALORE1(1) * 256 + VALORE1(0)
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione = valore_lettoLow
                    assegnazione2 = valore_lettoHigh
                    ' A zero first value is the divisor below, so it is handled on its own and
                    ' gives a limit of 0.
                    If (assegnazione = 0) Then
                        valorecalcolato = 0
                    Else
                        NZold = OGGETTI_ARRAY(indice_oggetto).riga(4).ZN2
                        If NZold = 0 Then NZold = 1
                        ' Example: low 1000, high 500, ZN1 2, ZN2 0 (taken as 1) give 1.5e7 * 500
                        ' / (1000 * 4) = 1,875,000. When the first value is 0 the limit is 0.
                        valorecalcolato = 1.5 * 10 ^ 7 * assegnazione2 / (assegnazione * 2 ^ OGGETTI_ARRAY(indice_oggetto).riga(4).ZN1) / NZold
                    End If

                Else
                    Return 0
                End If

            Case 12
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    valore_lettoLow = VALORE1(1) * 256 + VALORE1(0)
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione = valore_lettoLow
                    assegnazione2 = valore_lettoHigh
                    If (assegnazione = 0) Then
                        valorecalcolato = 0
                    Else
                        NZold = OGGETTI_ARRAY(indice_oggetto).riga(4).ZN2
                        If NZold = 0 Then NZold = 1
                        ' Same first term as in case 22; case 12 then adds a second term that does
                        ' not depend on the high value.
                        valorecalcolato = 1.5 * 10 ^ 7 * assegnazione2 / (assegnazione * 2 ^ OGGETTI_ARRAY(indice_oggetto).riga(4).ZN1) / NZold
                        ' Example: low 1000, high 500, ZN1 2, ZN2 0 (taken as 1) give 1,875,000
                        ' from the first term plus 3.84e9 / 4000 = 960,000, so the limit is
                        ' 2,835,000.
                        valorecalcolato = 3.84 * 10 ^ 9 / (assegnazione * 2 ^ OGGETTI_ARRAY(indice_oggetto).riga(4).ZN1) / NZold + valorecalcolato
                    End If

                Else
                    Return 0
                End If

            Case 13
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    valore_lettoLow = VALORE1(1) * 256 + VALORE1(0)
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione = valore_lettoLow
                    assegnazione2 = valore_lettoHigh
                    ' The two 16-bit values are combined with the low one shifted by a single
                    ' byte. Example: low 258 and high 3 give 258 * 256 + 3 = 66,051.
                    valorecalcolato = assegnazione * 256 + assegnazione2

                Else
                    Return 0
                End If
            Case 23
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    ' Only the second value is read back here; the first is still read from the
                    ' table but ignored.
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione2 = valore_lettoHigh
                    valorecalcolato = assegnazione2
                Else
                    Return 0
                End If
            Case 14, 15, 16, 17, 18, 19, 20
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    valore_lettoLow = VALORE1(1) * 256 + VALORE1(0)
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione = valore_lettoLow
                    assegnazione2 = valore_lettoHigh

                    ' XD1 chooses how the sign of the high value is treated: 0 forces it negative,
                    ' 1 forces it positive, and 2 converts it through CONV_COMP2_Limite_con_segno
                    ' with a 65535 limit. Any other value leaves it as read.
                    division = OGGETTI_ARRAY(indice_oggetto).riga(3).XD1
                    If division = 0 Then ' negativo
                        assegnazione2 = -Math.Abs(assegnazione2)
                    ElseIf division = 1 Then ' positivo
                        assegnazione2 = Math.Abs(assegnazione2)
                    ElseIf division = 2 Then ' complemento a 2
                        valore_limiteLow = 65535
                        CONV_COMP2_Limite_con_segno(assegnazione2, valore_limiteLow)
                    End If
                    ' XD2 is a decimal exponent. Example: low 100, high 50, XD1 0, XD2 1 give (100
                    ' - 50) / 10 = 5.
                    valorecalcolato = (assegnazione + assegnazione2) / 10 ^ (OGGETTI_ARRAY(indice_oggetto).riga(3).XD2)


                Else
                    Return 0
                End If
            Case 24, 25, 26, 27, 28, 29, 30 'sola parte alta o solo parte bassa
                If Leggi_2_valori_per_limite(On_line_mode, OGGETTI_ARRAY(indice_oggetto), VALORE1, VALORE2, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) Then
                    valore_lettoHigh = VALORE2(1) * 256 + VALORE2(0)
                    assegnazione2 = valore_lettoHigh

                    division = OGGETTI_ARRAY(indice_oggetto).riga(3).XD1
                    If division = 0 Then ' negativo
                        assegnazione2 = -Math.Abs(assegnazione2)
                    ElseIf division = 1 Then ' positivo
                        assegnazione2 = Math.Abs(assegnazione2)
                    ElseIf division = 2 Then ' complemento a 2
                        valore_limiteLow = 65535
                        CONV_COMP2_Limite_con_segno(assegnazione2, valore_limiteLow)
                    End If
                    ' Same sign handling as cases 14 to 20, but only the high value is scaled.
                    ' Example: high 250, XD1 1, XD2 2 give 2.5.
                    valorecalcolato = (assegnazione2) / 10 ^ (OGGETTI_ARRAY(indice_oggetto).riga(3).XD2)

                Else
                    Return 0
                End If
            Case Else
                Return 0
        End Select

        ' The slot is chosen by the object's tipo, not by its index, so Calcola_conv_da_padre
        ' finds it through the tipo of the related object.
        limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = valorecalcolato
        Calcola_limite = 1
    End Function

    ''' <summary>
    ''' Reads two consecutive values of the object's element size into valore1 and valore2, starting
    ''' at byte_inizio.QByte plus OFFSETESTERNO. The second value starts one element later: 2 bytes
    ''' on for 2-byte variables, 1 byte on otherwise. Both arrays must have at least two elements.
    ''' The result is False (0) unless every byte is read.
    ''' </summary>
    Public Function Leggi_2_valori_per_limite(
                                              ByVal on_line_mode As Boolean,
                                              ByRef oggetto As OggettoDescrittoreClassFromDatabase,
                                              ByRef valore1() As Byte,
                                              ByRef valore2() As Byte,
                                              ByVal DeviceName As String,
                                              ByVal iniziotabella As ULong,
                                              ByVal OFFSETESTERNO As Long,
                                              ByVal assegnazione_a_vettore_tabella As Boolean,
                                              ByRef Generica_Tabella_array_0based() As Byte
                                             ) As Boolean

        Dim L_IND As Integer
        Dim VALORE As Short
        Dim position1 As Integer
        Dim position2 As Integer
        Dim start1 As Integer
        Dim stop1 As Integer
        Dim step1 As Integer
        Dim start2 As Integer
        Dim stop2 As Integer
        Dim multiplicator As Integer
        Dim address_to_read_from1_0based As ULong
        Dim address_to_read_from2_0based As ULong
        Dim ok1 As Boolean
        Dim ok2 As Boolean

        Leggi_2_valori_per_limite = 0
        ' With LSBMSB the first byte read goes to index 0; otherwise the loop runs backwards and
        ' it goes to index 1. Example: bytes 0x12, 0x34 with LSBMSB False give valore1(1) = 0x12
        ' and valore1(0) = 0x34, so the caller's index 1 * 256 + index 0 yields 0x1234 = 4660.
        If oggetto.BytesSingolaVar = 2 Then
            multiplicator = 2
            If _communication.DevIDVAR.Item(DeviceName).LSBMSB = True Then
                start1 = 0
                stop1 = 1
                start2 = 0
                stop2 = 1
                step1 = 1
            Else
                start1 = 1
                stop1 = 0
                start2 = 1
                stop2 = 0
                step1 = -1
            End If
        Else
            multiplicator = 1
            step1 = 1
            start1 = 0
            stop1 = 0
            ' For 1-byte variables each value's byte lands in index 0, and index 1 stays 0 from
            ' the clear.
            start2 = 0
            stop2 = 0
        End If
        ' Cleared first so that, for 1-byte variables, the unused high index stays 0 and nothing
        ' survives from an earlier call.
        Array.Clear(valore1, 0, valore1.Length)
        L_IND = -1
        For position1 = start1 To stop1 Step step1
            L_IND += 1
            ' L_IND counts reads from 0 regardless of the loop direction, so addresses always
            ' increase while the destination index may decrease.
            address_to_read_from1_0based = (oggetto.byte_inizio.QByte + L_IND + OFFSETESTERNO)

            VALORE = Leggi_byte_da_tabella(On_line_mode, DeviceName, iniziotabella, address_to_read_from1_0based, oggetto.GiaLetto, assegnazione_a_vettore_tabella, ok1, Generica_Tabella_array_0based)
            ' On a failed byte the jump skips the GiaLetto update, leaving the result False and
            ' the arrays partly filled.
            If ok1 = False Then GoTo label_8000

            valore1(position1) = VALORE
        Next position1

        Array.Clear(valore2, 0, valore2.Length)
        L_IND = -1
        For position2 = start2 To stop2 Step step1
            L_IND += 1
            address_to_read_from2_0based = oggetto.byte_inizio.QByte + L_IND + multiplicator + OFFSETESTERNO

            VALORE = Leggi_byte_da_tabella(On_line_mode, DeviceName, iniziotabella, address_to_read_from2_0based, oggetto.GiaLetto, assegnazione_a_vettore_tabella, ok2, Generica_Tabella_array_0based)
            If ok2 = False Then GoTo label_8000
            valore2(position2) = VALORE
        Next position2

        ' Set only after both values succeed, so later reads of this object are served from the
        ' local array.
        oggetto.GiaLetto = True
        Leggi_2_valori_per_limite = 1

label_8000:
    End Function

    ''' <summary>
    ''' Recomputes MaxEdit, MinEdit and Scaling of one row of an object, either from a formula or
    ''' from limits of a related object. It returns False without changing the row when there is no
    ''' relation, when the formula names an unknown variable, or when no variable list is given.
    ''' ScalaturaModificata reports whether any of the three fields differ from the values before
    ''' the update.
    ''' </summary>
    Public Function Calcola_conv_da_padre(
                                          ByVal finestra As Integer,
                                          ByVal indice_oggetto As Integer,
                                          ByVal indriga As Integer,
                                          ByVal ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent),
                                          Optional ByRef ScalaturaModificata As Boolean = False
                                         ) As Boolean

        Dim indice_correlato As Integer
        Dim ogj As OggettoDescrittoreClassFromDatabase
        Dim row1 As RigaClassFromDatabase
        Dim pos1, pos2 As Integer
        Dim temp_string As String
        Dim CONV_string_MIN_65536 As String
        Dim CONV_string_MAX_65536 As String
        Dim conv_min_65536 As Double
        Dim conv_max_65536 As Double
        Dim valore As Double
        Dim MAXV As Double
        Dim MINV As Double
        Dim division As Double
        Dim assegnazione As Double
        Dim massimo As Double
        Dim MINIMO As Double

        ScalaturaModificata = False
        Calcola_conv_da_padre = 0
        ogj = OGGETTI_ARRAY(indice_oggetto)
        ' row1 is taken through Clone before any change, and the final comparison checks the
        ' updated row against it.
        row1 = ogj.riga(indriga).Clone
        indice_correlato = CShort(ogj.riga(indriga).indice_correlato)
        If indice_correlato = 0 Then
            Exit Function
        ElseIf indice_correlato = -1 Then
            temp_string = ogj.riga(indriga).dtbFormula

            pos1 = 0
            pos2 = 0
            Dim NomeVariabile As String

            ' Each pass resolves the first {name} placeholder and replaces every occurrence of it
            ' with the variable's value as text. The loop ends when no opening brace is followed
            ' by a closing one.
            While (InStr(temp_string, "{") > 0 And InStr(temp_string, "}") > InStr(temp_string, "{"))
                NomeVariabile = ""
                EstrapolaStringaFraDelimitatori(1, temp_string, "{", "}", NomeVariabile, pos1, pos2, StringComparison.Ordinal)

                If ListaVariabiliFormule Is Nothing Then
                    Exit Function
                End If

                If ListaVariabiliFormule.ContainsKey(NomeVariabile) Then
                    temp_string = Replace(temp_string, "{" + NomeVariabile + "}", CStr(ListaVariabiliFormule.Item(NomeVariabile).Value), 1, -1, CompareMethod.Binary)
                Else
                    Exit Function
                End If
            End While

            valore = 0
            MAXV = 0
            ' The formula is evaluated at both ends of the raw range: #B becomes 0 for one end and
            ' the MAXINTERO value for the variable's byte count for the other.
            MAXV = CULng(MAXINTERO(CInt(ogj.BytesSingolaVar)))
            MINV = 0

            CONV_string_MIN_65536 = Replace(temp_string, "#B", CStr(MINV).Trim, 1, -1, CompareMethod.Binary)
            CONV_string_MAX_65536 = Replace(temp_string, "#B", CStr(MAXV).Trim, 1, -1, CompareMethod.Binary)

            Dim funziona As Object
            Dim variabili As List(Of String)

            variabili = New List(Of String)

            ' A failed conversion is only logged; the affected end stays 0 and the calculation
            ' goes on with it.
            funziona = GetEvaluator().Eval(CONV_string_MIN_65536, variabili)

            Try
                conv_min_65536 = Val(funziona)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

            variabili = New List(Of String)
            funziona = GetEvaluator().Eval(CONV_string_MAX_65536, variabili)

            Try
                conv_max_65536 = Val(funziona)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

            End Try

            ' A decreasing formula gives a larger value at #B = 0, so the two ends are swapped to
            ' keep MinEdit below MaxEdit.
            If conv_max_65536 < conv_min_65536 Then Swap(conv_max_65536, conv_min_65536)

            OGGETTI_ARRAY(indice_oggetto).riga(indriga).MaxEdit = conv_max_65536
            OGGETTI_ARRAY(indice_oggetto).riga(indriga).MinEdit = conv_min_65536
            ' The step is the span divided by 255 and the offset is the minimum. Example: ends 0
            ' and 510 give a step of 2.
            OGGETTI_ARRAY(indice_oggetto).riga(indriga).Scaling = New ScaleConverter((conv_max_65536 - conv_min_65536) / 255, conv_min_65536, 0, 1, 1, 0, 1, 0, 0, 0, 0)

        Else
            ' The related object supplies the maximum and the next object in OGGETTI_ARRAY
            ' supplies the minimum. Mode 1 gives a range from 0 to the span, mode 2 gives a range
            ' centred on 0, and any other mode keeps the two limits as they are.
            If ogj.riga(indriga).Tipo_di_aggancio_al_limite = 1 Then 'abs(max)+abs(min)
                ogj.riga(indriga).MaxEdit = limiticalcolati(OGGETTI_ARRAY(indice_correlato).tipo) - limiticalcolati(OGGETTI_ARRAY(indice_correlato + 1).tipo)
                ogj.riga(indriga).MinEdit = 0
            ElseIf ogj.riga(indriga).Tipo_di_aggancio_al_limite = 2 Then '+ e - metà risoluzione
                ogj.riga(indriga).MaxEdit = (limiticalcolati(OGGETTI_ARRAY(indice_correlato).tipo) - limiticalcolati(OGGETTI_ARRAY(indice_correlato + 1).tipo)) / 2
                ogj.riga(indriga).MinEdit = -ogj.riga(indriga).MaxEdit
            Else
                ogj.riga(indriga).MaxEdit = limiticalcolati(OGGETTI_ARRAY(indice_correlato).tipo)
                ogj.riga(indriga).MinEdit = limiticalcolati(OGGETTI_ARRAY(indice_correlato + 1).tipo)
            End If

            ' The step is the span divided by 256. Example: maximum 1000 and minimum -24 give a
            ' span of 1024 and a step of 4; mode 2 then uses an offset of -512 and an edit range
            ' of -512 to 512.
            division = (limiticalcolati(OGGETTI_ARRAY(indice_correlato).tipo) - limiticalcolati(OGGETTI_ARRAY(indice_correlato + 1).tipo)) / 256
            assegnazione = 0
            If ogj.riga(indriga).Tipo_di_aggancio_al_limite = 1 Then 'abs(max)+abs(min)
                assegnazione = 0
            ElseIf ogj.riga(indriga).Tipo_di_aggancio_al_limite = 2 Then '+ e - metà risoluzione
                assegnazione = -(division * 128)
            Else
                assegnazione = limiticalcolati(OGGETTI_ARRAY(indice_correlato + 1).tipo)
            End If
            massimo = 0
            MINIMO = 1
            ogj.riga(indriga).Scaling = New ScaleConverter(division, assegnazione, massimo, MINIMO, 1, 0, 1, 0, 0, 0, 0)
        End If

        ' A change in the scaling object or in either edit bound sets the flag, so callers can
        ' react only to rows that actually changed.
        ScalaturaModificata = (Not (row1.Scaling.IsEqual(ogj.riga(indriga).Scaling))) Or (Not (row1.MinEdit = ogj.riga(indriga).MinEdit)) Or (Not (row1.MaxEdit = ogj.riga(indriga).MaxEdit))

        ogj = Nothing
        Calcola_conv_da_padre = 1
    End Function

    ''' <summary>
    ''' Returns one byte at posizione_assoluta and sets Risultato to show whether a byte was
    ''' obtained. In table mode 0, or for an object already read, the array is the only source, and
    ''' Risultato is then always True. Otherwise the byte comes from the device at iniziotabella
    ''' plus the position.
    ''' </summary>
    Public Function Leggi_byte_da_tabella(
                                          ByVal on_line_mode As Boolean,
                                          ByVal DeviceName As String,
                                          ByVal iniziotabella As ULong,
                                          ByVal posizione_assoluta As Long,
                                          ByVal GiaLetto As Boolean,
                                          ByVal assegnazione_a_vettore_tabella As Boolean,
                                          ByRef Risultato As Boolean,
                                          ByRef Generica_Tabella_array_0based() As Byte
                                        ) As Byte

        Dim morso As Byte

        If (BasicCalibrationInfo.TabelType = 0 Or GiaLetto) Then
            ' A position past the end grows the array with ReDim Preserve; the new element is 0,
            ' so the call returns 0 and still reports success.
            If posizione_assoluta <= UBound(Generica_Tabella_array_0based) Then
                Leggi_byte_da_tabella = Generica_Tabella_array_0based(posizione_assoluta)
                Risultato = True
            Else
                ReDim Preserve Generica_Tabella_array_0based(posizione_assoluta)
                Leggi_byte_da_tabella = Generica_Tabella_array_0based(posizione_assoluta)
                Risultato = True
            End If
            GoTo label_8000
        End If

        If RICEVI_BYTE(On_line_mode, DeviceName, iniziotabella + posizione_assoluta, morso) Then
            Leggi_byte_da_tabella = morso
            ' The fetched byte is stored into the array only on request, growing the array when
            ' needed, so later array reads can find it.
            If assegnazione_a_vettore_tabella = True Then
                If UBound(Generica_Tabella_array_0based) < CInt(posizione_assoluta) Then
                    ReDim Preserve Generica_Tabella_array_0based(posizione_assoluta)
                End If
                Generica_Tabella_array_0based(posizione_assoluta) = morso
            End If
            Risultato = True
        Else
            ' A failed device read returns 0 with Risultato False; callers check Risultato, not
            ' the byte.
            Leggi_byte_da_tabella = 0
            Risultato = False
        End If

label_8000:
    End Function

    ''' <summary>
    ''' Fetches one byte from the device at absolute address POSIZIONE. Offline mode fails at once
    ''' with 0 and does not try to communicate.
    ''' </summary>
    Public Function RICEVI_BYTE(ByVal On_Line_mode As Boolean,
                               ByVal DeviceName As String,
                               ByVal POSIZIONE As ULong,
                               ByRef morso As Byte) As Boolean

        Dim arrayBytes() As Byte
        Dim Res2 As Boolean

        If On_Line_mode = False Then
            morso = 0
            RICEVI_BYTE = False
            Exit Function
        End If

        ReDim arrayBytes(-1)
        ' The read succeeds only when SCO_ReadCAN_versioni returns 1; the byte is then taken from
        ' index 1 of the array it fills, which starts out empty.
        If _communication.SCO_ReadCAN_versioni(On_Line_mode, DeviceName, POSIZIONE, 1, arrayBytes, Res2) = 1 Then
            morso = arrayBytes(1)
            RICEVI_BYTE = True
        Else
            morso = 0
            RICEVI_BYTE = False
        End If

    End Function

    ''' <summary>
    ''' Reads one object value into the byte array. For tipo 9 this is a bit field; for other types
    ''' it is a sequence of bytes ordered for the device's endianness. Bytes always come from
    ''' Calibration_0based_Array, not from a passed table. GiaLetto is set only when every read
    ''' succeeds.
    ''' </summary>
    Public Function Leggi_1_valore_per_oggetto(
                                               ByVal on_line_mode As Boolean,
                                               ByRef oggetto As OggettoDescrittoreClassFromDatabase,
                                               ByRef byteArrayRetrievedBasedOnDeviceEndianness() As Byte,
                                               ByVal DeviceName As String,
                                               ByVal iniziotabella As ULong,
                                               ByVal assegnazione_a_vettore_tabella As Boolean
                                             ) As Boolean

        Dim L_IND As Short
        Dim i As Integer
        Dim assegnazione4 As Integer
        Dim start As Integer
        Dim stop1 As Integer
        Dim step1 As Integer
        Dim combinedData As Short
        Dim combinedDataBitFrom0to8 As Integer
        Dim RisultatoUbound As Boolean
        Dim Risultato2 As Boolean

        If oggetto.tipo = 9 Then
            combinedDataBitFrom0to8 = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte, oggetto.GiaLetto, assegnazione_a_vettore_tabella, RisultatoUbound, Calibration_0based_Array)
            If RisultatoUbound = False Then
                Leggi_1_valore_per_oggetto = False
                Exit Function
            End If

            Dim combinedDataBitFrom8to16 As Integer
            ' A second byte is read only when the field runs past bit 7. Example: QBit 6 with a
            ' length of 4 bits gives 6 + 4 = 10, so bits 6 to 9 span two bytes.
            If (oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit) > 8 Then
                combinedDataBitFrom8to16 = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte + 1, oggetto.GiaLetto, assegnazione_a_vettore_tabella, RisultatoUbound, Calibration_0based_Array)
                If RisultatoUbound = False Then
                    Leggi_1_valore_per_oggetto = 0
                    Exit Function
                End If
            Else
                combinedDataBitFrom8to16 = 0
            End If

            ' With LSBMSB the bits count from the least significant one, as the editors write them; mirrored otherwise.
            byteArrayRetrievedBasedOnDeviceEndianness(0) = Valore_dei_bit_integer(combinedDataBitFrom0to8, combinedDataBitFrom8to16, oggetto.byte_inizio.QBit, oggetto.byte_inizio.QBit + (oggetto.lunghezza_in_bytes.QBit - 1), Not _communication.DevIDVAR.Item(DeviceName).LSBMSB)
        Else
            ' When the limited byte count is 1, a single byte is read into index 0. Otherwise the
            ' loop bounds come from BytesSingolaVar directly.
            assegnazione4 = LimitaIntegerA(4, CInt(oggetto.BytesSingolaVar))
            If assegnazione4 = 1 Then
                step1 = 1
                start = 0
                stop1 = 0
            Else
                ' Addresses always rise from QByte, while the destination runs forward with LSBMSB
                ' and backward otherwise. Example: 4 bytes without LSBMSB go into indices 3, 2, 1,
                ' 0, so the array must have room for BytesSingolaVar elements.
                If _communication.DevIDVAR.Item(DeviceName).LSBMSB = True Then
                    start = 0
                    stop1 = oggetto.BytesSingolaVar - 1
                    step1 = 1
                Else
                    start = oggetto.BytesSingolaVar - 1
                    stop1 = 0
                    step1 = -1
                End If
            End If
            Array.Clear(byteArrayRetrievedBasedOnDeviceEndianness, 0, byteArrayRetrievedBasedOnDeviceEndianness.Length)
            L_IND = -1
            For i = start To stop1 Step step1
                L_IND += 1
                combinedData = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte + L_IND, oggetto.GiaLetto, assegnazione_a_vettore_tabella, Risultato2, Calibration_0based_Array)
                If Risultato2 = False Then
                    ' Assigning 0 returns False, and the object stays marked as unread.
                    Leggi_1_valore_per_oggetto = 0
                    Exit Function
                End If

                byteArrayRetrievedBasedOnDeviceEndianness(i) = combinedData
            Next i

        End If

        oggetto.GiaLetto = True
        Leggi_1_valore_per_oggetto = True
    End Function

    ''' <summary>
    ''' Tells whether a group, or any of its descendants through ChildrenIndexes, appears in the
    ''' object's list of group indices. An empty list is always False; otherwise group 0 matches
    ''' every object.
    ''' </summary>
    Public Function GroupArrayINTContiene(ByVal ListaIndiciGruppiDiUnOggetto() As Integer, ByVal finestra As Integer, ByVal GroupIndex As Integer) As Boolean

        If ListaIndiciGruppiDiUnOggetto.Length <= 0 Then
            GroupArrayINTContiene = False
        Else

            If GroupIndex = 0 Then
                GroupArrayINTContiene = True
                Exit Function
            End If

            For i As Integer = 0 To UBound(ListaIndiciGruppiDiUnOggetto)
                If ListaIndiciGruppiDiUnOggetto(i) = GroupIndex Then
                    GroupArrayINTContiene = True
                    Exit Function
                End If
            Next

            ' Child groups are searched by recursion, so a match anywhere below GroupIndex counts
            ' as containment.
            If GRUPPI_ARRAY(GroupIndex).ChildrenIndexes IsNot Nothing Then
                For Each indexFiglioDi_GroupIndex As Integer In GRUPPI_ARRAY(GroupIndex).ChildrenIndexes
                    If GroupArrayINTContiene(ListaIndiciGruppiDiUnOggetto, finestra, indexFiglioDi_GroupIndex) Then
                        GroupArrayINTContiene = True
                        Exit Function
                    End If
                Next
            End If
            GroupArrayINTContiene = False
        End If
    End Function

    ''' <summary>
    ''' Reads Nbytes consecutive bytes from byte_inizio.QByte into VALORE(0) onward in address
    ''' order, with no endianness reordering. VALORE must hold at least Nbytes elements. With Nbytes
    ''' 0 nothing is read, yet the object is marked as read and the result is True.
    ''' </summary>
    Public Function Leggi_n_bytes_per_oggetto(
                                             ByVal on_line_mode As Boolean,
                                             ByRef oggetto As OggettoDescrittoreClassFromDatabase,
                                             ByRef VALORE() As Short,
                                             ByVal DeviceName As String,
                                             ByVal iniziotabella As ULong,
                                             ByVal Nbytes As Integer,
                                             ByVal assegnazione_a_vettore_tabella As Boolean,
                                             ByRef Generica_Tabella_array_0based() As Byte
                                            ) As Boolean

        Dim L_IND As Short
        Dim valoreletto As Integer
        Dim RisultatoUbound As Boolean

        For L_IND = 0 To Nbytes - 1
            valoreletto = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte + L_IND, oggetto.GiaLetto, assegnazione_a_vettore_tabella, RisultatoUbound, Generica_Tabella_array_0based)
            If RisultatoUbound = False Then
                Leggi_n_bytes_per_oggetto = False
                Exit Function
            End If
            VALORE(L_IND) = valoreletto
        Next L_IND
        oggetto.GiaLetto = True
        Leggi_n_bytes_per_oggetto = True
    End Function

    'La funzione seguente viene fatta solo per sicurezza per far visualizzare bene il titolo dei gruppi
    Public Sub InizializzaNomiGruppiSeNonInizializzati()
        Dim k As Integer

        ' The scan starts from the last group and stops at the first one that has a name. Only the
        ' trailing run of unnamed groups is initialised, and unnamed groups before a named one
        ' stay as they are.
        For k = UBound(GRUPPI_ARRAY) To 0 Step -1
            If GRUPPI_ARRAY(k).nome IsNot Nothing Then Exit For
            GRUPPI_ARRAY(k).Initialize()
        Next
    End Sub

    'La funzione seguente viene fatta solo per sicurezza per fare sì che non ci siano crash del programma perchè l'oggetto è non inizializzato
    Public Sub InizializzaOggettiSeNonInizializzati()
        Dim k As Integer

        ' Same backward scan as for groups: only trailing empty slots get a new object, and an
        ' empty slot before a filled one stays Nothing.
        For k = UBound(OGGETTI_ARRAY) To 0 Step -1
            If OGGETTI_ARRAY(k) IsNot Nothing Then Exit For
            OGGETTI_ARRAY(k) = New OggettoDescrittoreClassFromDatabase
        Next
    End Sub

#Region "XXX"

    ''' <summary>
    ''' Converte una data nel formato GG/MMM/YY.
    ''' </summary>
    ''' <param name="DataIntabella">Data in formato MM-GG-AAAA o in un formato riconosciuto come data</param>
    ''' <returns>Data in formato GG/MMM/YY, o stringa vuota se la data non è valida</returns>
    Public Function FormattaData(ByVal DataIntabella As String) As String
        Dim giorno As String
        Dim mese As String
        Dim anno As String

        ' Blank or whitespace-only input gives an empty string.
        DataIntabella = Trim(DataIntabella)
        If Len(DataIntabella) = 0 Then
            FormattaData = ""
            Exit Function
        End If

        ' A 10-character string is taken as MM-DD-YYYY as it stands. Any other length is parsed by
        ' CDate under the current culture and rewritten in that form; a parse error is logged and
        ' gives an empty string.
        If Len(DataIntabella) <> 10 Then
            Try
                DataIntabella = Format(CDate(DataIntabella).Month, "00") & "-" & Format(CDate(DataIntabella).Day, "00") & "-" & Format(CDate(DataIntabella).Year, "0000")
                If Len(DataIntabella) <> 10 Then
                    FormattaData = ""
                    Exit Function
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                FormattaData = ""
                Exit Function
            End Try
        End If

        ' Characters 4 and 5 give the day, the last two digits of the year are kept, and
        ' characters 1 and 2 give the month number that is turned into a short name.
        giorno = Mid(DataIntabella, 4, 2)
        anno = Right(Mid(DataIntabella, 7, 4), 2)
        mese = MN_string(CInt(Mid(DataIntabella, 1, 2)))
        FormattaData = giorno & "/" & mese & "/" & anno
    End Function

    Private Function MN_string(ByVal month As Integer) As String
        '-------------------------------------------------------------------------------------
        'Funzione ritornante il mese espresso in lettere o, se non valido, in numeri.
        '-------------------------------------------------------------------------------------
        Try
            ' The month abbreviation follows the current culture. A month outside 1 to 12 makes
            ' the DateTime constructor throw, and the fallback returns the number padded to two
            ' digits, for example 13 gives "13" and 0 gives "00".
            MN_string = New DateTime(1, month, 1).ToString("MMM")
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            MN_string = Trim(month.ToString().PadLeft(2, "0"c))
        End Try
    End Function
#End Region

End Class 'Calibration
End Namespace
#End Region
