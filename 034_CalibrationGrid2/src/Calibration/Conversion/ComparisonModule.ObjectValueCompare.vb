' Decides whether a calibration object in one layout holds the same values as its counterpart in
' the layout named by that layout's finestra_confronto. CompareObjectValues resolves the
' counterpart index first. It then either compares the raw value arrays of both objects, or walks
' their bytes one variable at a time, turning each into an engineering value and comparing the
' formatted text. FindMatchingObjectIndex takes the first object of the same tipo in the compare
' layout. It accepts that object only when both layouts hold equal limiticalcolati entries for
' that tipo. Both functions read ApplicationState.Calibrations and hand back the counterpart index
' through membro_che_compara.
Option Strict On
Option Explicit On
Imports App.State
Imports LandaVik.StringModule

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>
    ''' Returns True on a match. Returns False on a value mismatch, a length mismatch, a failed read
    ''' or an unresolved counterpart; the counterpart index from ResolveObjectIndex is passed back
    ''' by reference.
    ''' </summary>
    Public Function CompareObjectValues(ByVal Layout As Integer, ByVal Member As Integer, ByRef membro_che_compara As Integer) As Boolean

        Dim primo_valore_ingegneristico As Double
        Dim secondo_valore_ingegneristico As Double
        Dim X_inizio, X_fine, Y_inizio, Y_fine, Z_inizio, Z_fine, W_inizio, W_fine As Integer
        Dim arg As Integer
        Dim LayoutCompare As Integer
        Dim Indirizzo As Byte
        Dim readdev As Byte
        Dim success As Boolean
        Dim max_ind As Integer
        Dim PrimoValoreRaw(10000) As Short
        Dim SecondoValoreRaw(10000) As Short
        Dim uns32bit1 As UInteger
        Dim uns32bit2 As UInteger
        Dim ValoreBytes(3) As Byte
        Dim per_salti_indici As Integer

        success = True

        LayoutCompare = ApplicationState.Calibrations(Layout).finestra_confronto

        ' With no compare layout (-1 or less) the function exits before assigning its result, so
        ' it returns the Boolean default False and membro_che_compara keeps the value the caller
        ' passed in.
        If LayoutCompare <= -1 Then Exit Function

        Dim compareMode As Integer = ApplicationState.Calibrations(Layout).memberCompareMode

        membro_che_compara = ResolveObjectIndex(Layout, Member)

        If membro_che_compara < 0 Then
            CompareObjectValues = False
            Exit Function
        End If

        ' An object of tipo 0 on either side counts as a match without reading any value.
        If ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).tipo = 0 Or ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara).tipo = 0 Then
            CompareObjectValues = True
            Exit Function
        End If

        ' Highest byte offset; the element loop below uses it as an inclusive bound.
        max_ind = ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).lunghezza_in_bytes.QByte - 1

        ' Fills the start and end offsets of the X, Y, Z and W areas, which pick the riga row used
        ' to format and scale each element below.
        ApplicationState.Calibrations(Layout).AreeDiMemoriaPerXYZ(ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member), X_inizio, X_fine, Y_inizio, Y_fine, Z_inizio, Z_fine, W_inizio, W_fine)

        ' A tipo 9 object is read once at offset 0 and decoded by its bit length, so the loop
        ' makes a single pass.
        If ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).tipo = 9 Then
            per_salti_indici = 1
            max_ind = 0
        Else
            ' Otherwise the loop steps one whole variable at a time; for example, BytesSingolaVar
            ' 2 with QByte 6 gives max_ind 5 and offsets 0, 2 and 4.
            per_salti_indici = ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).BytesSingolaVar
        End If

        ' Raw path for tipo 6 and for compare modes 3 and 5: values are compared as read, with no
        ' scaling or formatting.
        If ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).tipo = 6 Or _
           compareMode = 3 Or _
           compareMode = 5 Then

            ' Differing byte or bit lengths are a mismatch, checked before reading so that both
            ' arrays cover the same number of entries.
            If ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).lunghezza_in_bytes.QByte <> ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara).lunghezza_in_bytes.QByte Or _
               ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).lunghezza_in_bytes.QBit <> ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara).lunghezza_in_bytes.QBit Then
                CompareObjectValues = False
                Exit Function
            End If

            If Not CalibrationGrid2.CalibrationGridModule.ReadObjectValues(Layout, ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member), PrimoValoreRaw, ApplicationState.Calibrations(Layout).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(Layout).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).lunghezza_in_bytes.QByte, True, ApplicationState.Calibrations(Layout).Calibration_0based_Array) Then
                Indirizzo = 0 : readdev = 0 : success = False
            End If

            If Not CalibrationGrid2.CalibrationGridModule.ReadObjectValues(LayoutCompare, ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara), SecondoValoreRaw, ApplicationState.Calibrations(LayoutCompare).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(LayoutCompare).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara).lunghezza_in_bytes.QByte, True, ApplicationState.Calibrations(LayoutCompare).Calibration_0based_Array) Then
                Indirizzo = 0 : readdev = 0 : success = False
            End If


            ' Either read failing makes the result False.
            If success = False Then CompareObjectValues = False : Exit Function

            Dim xx As Integer
            ' Compares the first QByte entries of both raw arrays; the first difference ends with
            ' False.
            For xx = 0 To ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).lunghezza_in_bytes.QByte - 1
                If PrimoValoreRaw(xx) <> SecondoValoreRaw(xx) Then CompareObjectValues = False : Exit Function
            Next
        Else

            Dim count As Integer

            For count = 0 To max_ind Step per_salti_indici

                ' The X area wins when both its bounds are non-negative. Z, Y and W count only
                ' when their end lies strictly past their start. If no area contains count, arg
                ' keeps its value from the previous pass, which is 0 on the first pass.
                If X_fine > -1 And X_inizio > -1 And (count >= X_inizio And count <= X_fine) Then
                    arg = 1
                ElseIf (Z_fine - Z_inizio) > 0 And (count >= Z_inizio And count <= Z_fine) Then
                    arg = 2
                ElseIf (Y_fine - Y_inizio) > 0 And (count >= Y_inizio And count <= Y_fine) Then
                    arg = 3
                ElseIf (W_fine - W_inizio) > 0 And (count >= W_inizio And count <= W_fine) Then
                    arg = 4
                End If

                Dim ora_stringa1 As String = ""
                Dim ora_stringa2 As String = ""

                With ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member)
                    ora_stringa1 = .riga(arg).Format

                    ' ValoreBytes is shared by both sides; the first value is fully converted
                    ' before the second read overwrites the buffer.
                    If CalibrationGrid2.CalibrationGridModule.ReadRawBytes(Layout, ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member), ValoreBytes, .byte_inizio.QByte + count) Then
                        If .tipo = 9 Then
                            uns32bit1 = ValoreBytes(0)
                            primo_valore_ingegneristico = .riga(arg).Scaling.Bintoing_edit_bit(uns32bit1, .lunghezza_in_bytes.QBit, .Signed)
                        Else
                            ' A 4-byte float is read as a Single and scaled with row 2, whatever
                            ' arg is.
                            If .FloatValue And .BytesSingolaVar = 4 Then
                                primo_valore_ingegneristico = System.BitConverter.ToSingle(ValoreBytes, 0)
                                primo_valore_ingegneristico = .riga(2).Scaling.IngOrigToScaledIng_X_Double(primo_valore_ingegneristico)
                            Else
                                ' Otherwise the bytes are combined into an unsigned integer and
                                ' scaled using the variable width and sign.
                                uns32bit1 = GallaNor.MathModule.CalcolavaloreDaArray(ValoreBytes)
                                primo_valore_ingegneristico = .riga(arg).Scaling.BintoingDouble_X(uns32bit1, .BytesSingolaVar, .Signed)
                            End If

                        End If
                    Else
                        Indirizzo = 0 : readdev = 0 : success = False
                    End If
                End With

                With ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara)
                    ora_stringa2 = .riga(arg).Format
                    If CalibrationGrid2.CalibrationGridModule.ReadRawBytes(LayoutCompare, ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara), ValoreBytes, .byte_inizio.QByte + count) Then
                        If .tipo = 9 Then

                            uns32bit2 = ValoreBytes(0)
                            secondo_valore_ingegneristico = .riga(arg).Scaling.Bintoing_edit_bit(uns32bit2, .lunghezza_in_bytes.QBit, .Signed)
                        Else

                            If .FloatValue And .BytesSingolaVar = 4 Then
                                secondo_valore_ingegneristico = System.BitConverter.ToSingle(ValoreBytes, 0)
                                secondo_valore_ingegneristico = .riga(2).Scaling.IngOrigToScaledIng_X_Double(secondo_valore_ingegneristico)
                            Else
                                uns32bit2 = GallaNor.MathModule.CalcolavaloreDaArray(ValoreBytes)
                                secondo_valore_ingegneristico = .riga(arg).Scaling.BintoingDouble_X(uns32bit2, .BytesSingolaVar, .Signed)
                            End If

                        End If
                    Else
                        Indirizzo = 0 : readdev = 0 : success = False
                    End If

                End With

                ' GiaLetto is set on both objects only in the pass with the last offset; in the
                ' example above, count 4 gives 4 + 2 = 6 > 5.
                If success Then
                    ' Both objects are marked as read only when the reads succeeded and count
                    ' is the last offset visited.
                    If count + per_salti_indici > max_ind Then

                        ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).GiaLetto = True
                        ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(membro_che_compara).GiaLetto = True

                    End If
                End If


                ' The two values are equal when their formatted text, stripped of leading and
                ' trailing zeros, matches, so differences finer than the format shows are ignored.
                ' Each side uses its own format string. A failed read in this pass also ends with
                ' False.
                If StrComp(TOGLI_ZERI_INIZIALI_E_FINALI(FORMATTA_VALORE(primo_valore_ingegneristico, ora_stringa1)), TOGLI_ZERI_INIZIALI_E_FINALI(FORMATTA_VALORE(secondo_valore_ingegneristico, ora_stringa2))) <> 0 Or Not success Then
                    CompareObjectValues = False

                    Exit Function
                End If

            Next count


        End If

        ' Reached only when every raw entry or every visited offset matched.
        CompareObjectValues = True
    End Function

    ''' <summary>
    ''' Returns True with an index when a counterpart of the same tipo exists and the limits agree.
    ''' It also returns True with index -1 when there is no compare layout or when memberCompareMode
    ''' is 0, so True alone does not mean a match was found.
    ''' </summary>
    Public Function FindMatchingObjectIndex(ByVal Layout As Integer, ByVal Member As Integer, ByRef membro_che_compara As Integer) As Boolean

        FindMatchingObjectIndex = True

        membro_che_compara = -1

        If ApplicationState.Calibrations(Layout).finestra_confronto <= -1 Then Exit Function

        If ApplicationState.Calibrations(Layout).memberCompareMode = 0 Then Exit Function

        Dim LayoutCompare As Integer = ApplicationState.Calibrations(Layout).finestra_confronto
        Dim tipo_oggetto As Integer
        Dim I As Integer

        ' Objects in the compare layout are indexed from 1; the first object of the same tipo is
        ' taken and any later ones are ignored.
        For I = 1 To ApplicationState.Calibrations(LayoutCompare).num_oggetti
            If ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).tipo = ApplicationState.Calibrations(LayoutCompare).OGGETTI_ARRAY(I).tipo Then
                membro_che_compara = I
                Exit For
            End If
        Next

        If membro_che_compara = -1 Then
            FindMatchingObjectIndex = False
        Else
            tipo_oggetto = ApplicationState.Calibrations(Layout).OGGETTI_ARRAY(Member).tipo
            ' A found counterpart is accepted only if both layouts hold equal limiticalcolati for
            ' that tipo. Otherwise the result is False, yet membro_che_compara still holds the
            ' found index.
            If ApplicationState.Calibrations(Layout).limiticalcolati(tipo_oggetto) = ApplicationState.Calibrations(LayoutCompare).limiticalcolati(tipo_oggetto) Then
                FindMatchingObjectIndex = True
            Else
                FindMatchingObjectIndex = False
            End If
        End If
    End Function
End Module
End Namespace
