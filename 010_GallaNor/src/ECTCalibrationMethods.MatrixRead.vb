' Converts the raw bytes of one calibration object into three parallel matrices: engineering
' values, formatted strings and the values returned by SegnaBinario. The object's tipo selects the
' layout: a plain value list, a curve with one breakpoint axis, or a map with two axes. Depending
' on the type, data is read either one byte per element straight from CalibrationContent, or one
' element at a time through GetBinValueOfCalibrationarray using BytesSingolaVar and the LSBMSB
' byte order. Row 0 and column 0 hold axis breakpoints and header labels, and the inner cells hold
' the characteristic. A shared axis is read from another entry of OGGETTI_ARRAY, chosen by
' Bp1SharedAxes_Index or Bp2SharedAxes_Index, and raw values are scaled by the descriptor rows:
' riga(2) for values, riga(3) for the first axis and riga(4) for the second.
Imports System.Math
Imports GallaNor.EvneZa
Imports GallaNor.ECTCalibrationCommonModule
Imports LandaVik.StringModule
Imports GallaNor.ECUIdentificationModule


Partial Public Module ECTCalibrationMethods


#Region "Lettura Calibrazione: Matrice dei valori"
    'QUESTO METODO SERVE AL FORM CHE VISUALIZZA LA CALIBRAZIONE IN FORMATO MATRICIALE,
    'E AL METODO SaveIngCharacteristicToCsvFile
    Public Sub GetIngMatrixOfCalibrationArray(ArrayDescriptorObject As OggettoDescrittoreClassFromDatabase, _
                                              OGGETTI_ARRAY As OggettoDescrittoreClassFromDatabase(), _
                                              ByVal CalibrationContent As Byte(), _
                                              ByVal LSBMSB As Boolean, _
                                              ByRef ValuesMatrix As Double(,), _
                                              ByRef FormattedStringValuesMatrix As String(,), _
                                              ByRef BinaryValuesMatrix As Long(,))


        ' The three output arrays are ByRef and are re-dimensioned without Preserve in every
        ' handled case, so whatever the caller passed is discarded there. For tipo 6, 66, 69, 70,
        ' 71 and any value not listed, nothing is assigned and the caller's arrays come back
        ' exactly as they were passed in.
        With ArrayDescriptorObject
            Dim str As String, VarNameHorizontal As String, VarNameVertical As String
            ' OffsetC counts how much of the object precedes its characteristic values, that is,
            ' the room taken by its own stored axes. Byte-wise cases count it in bytes and
            ' element-wise cases in elements. It is 0 on entry, so branches that never set it read
            ' values from byte_inizio.
            Dim index As Integer, OffsetC As Integer, InternIndex As Integer, c As Integer
            ' valore_binario is reused for every read. In the byte-wise cases it receives a single
            ' Byte of CalibrationContent, and in the element-wise cases it receives the whole
            ' element assembled by GetBinValueOfCalibrationarray.
            Dim valore_binario As ULong, valore_ing As Double

            Select Case .tipo
                Case 60, 61
                    ' Single-axis layouts use two rows and Bp1Count + 1 columns. Column 0 holds
                    ' labels and columns 1 to Bp1Count hold one point each. Row 0 is the axis and
                    ' row 1 is the value.
                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    'PRIMA RIGA
                    'LA CELLA IN  (0,0) E' VUOTA e NON CI SONO VALORI NUMERICI, MENTRE TUTTE LE ALTRE CELLE POSSONO AVERE ANCHE VALORI NUMERICI
                    str = ""
                    ' Cell (0,0) is an empty label and cell (1,0) carries the value name. The
                    ' spaces added around VarName are trimmed away at once, so the cell holds the
                    ' bare name.
                    FormattedStringValuesMatrix(0, 0) = str
                    VarNameHorizontal = " " & Trim(.riga(3).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(VarNameHorizontal)
                    ' This layout has no stored axis, so element index starts at byte_inizio +
                    ' index * BytesSingolaVar with no offset. For example, with 2-byte elements,
                    ' index 3 is read from byte_inizio + 6.
                    For index = 0 To .Bp1Count - 1
                        ' With no breakpoints, row 0 gets the 1-based position of each element in
                        ' all three matrices. The string cell receives that integer through
                        ' implicit conversion.
                        ValuesMatrix(0, index + 1) = index + 1
                        FormattedStringValuesMatrix(0, index + 1) = index + 1
                        BinaryValuesMatrix(0, index + 1) = index + 1
                        GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                        ' Values of this type are scaled with riga(3), unlike the curve and map
                        ' cases, which scale their values with riga(2).
                        valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, index + 1) = valore_ing
                        FormattedStringValuesMatrix(1, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                        BinaryValuesMatrix(1, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                    Next
                ' These curves are stored one byte per element. CalibrationContent is indexed byte
                ' by byte, so BytesSingolaVar is not used as a stride, LSBMSB plays no part, and
                ' the value bytes directly follow any axis bytes the object owns.
                Case 2, 62, 72
                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    Dim condition As String
                    'CONTROLLO A PRIORI SE BP E' COND O NO
                    If .ArrayConAssiCondivisi Then
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            ' The loop count comes from the shared object, while the row was sized
                            ' from this object's Bp1Count. The shared axis therefore must not be
                            ' longer than this curve, or the column index would exceed the array
                            ' bounds.
                            For index = 0 To .Bp1Count - 1
                                valore_binario = CalibrationContent(.byte_inizio.QByte + (index))
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                ' The binary cell is marked through SegnaBinario with the curve's
                                ' own descriptor, not the shared one, even though the byte came
                                ' from the shared axis.
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                            VarNameHorizontal = " " & Trim(.riga(3).VarName) & " "
                            FormattedStringValuesMatrix(0, 0) = Trim(VarNameHorizontal)
                            VarNameVertical = " " & Trim(ArrayDescriptorObject.riga(2).VarName) & " "
                            FormattedStringValuesMatrix(1, 0) = Trim(VarNameVertical)
                        End With
                    Else
                        ' When breakpoints are virtual, the axis label becomes "#" (Trim removes
                        ' the padding). Otherwise the label is the axis name from riga(3).
                        If .BpVirtuali Then
                            condition = " # "
                        Else
                            condition = " " & Trim(.riga(3).VarName) & " "
                        End If
                        FormattedStringValuesMatrix(0, 0) = Trim(condition)
                        VarNameVertical = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(VarNameVertical)

                        ' RangeCorrectionModeForEquiSpacedBP decides whether the axis is stored in
                        ' the calibration (Nocorrection) or synthesized from the full 0..255 range
                        ' of the riga(3) scaling. A synthesized axis takes no bytes.
                        Select Case .RangeCorrectionModeForEquiSpacedBP
                            Case ArrayCalibrationClass.rangeCorrectionMode.Nocorrection
                                For index = 0 To .Bp1Count - 1
                                    'FORMATTO LE ASCISSE CHE CI SONO CERTAMENTE ING. ED E' IL PRIMO CASO IN CUI QUESTO ACCADE CON 
                                    'QUESTO METODO
                                    If .BpVirtuali Then
                                        ' Virtual breakpoints are just the positions 1 to
                                        ' Bp1Count. They are written as number, string and Long,
                                        ' and no byte is consumed for them.
                                        valore_ing = index + 1
                                        ValuesMatrix(0, index + 1) = valore_ing
                                        FormattedStringValuesMatrix(0, index + 1) = CStr(valore_ing)
                                        BinaryValuesMatrix(0, index + 1) = CLng(valore_ing)
                                    Else
                                        valore_binario = CalibrationContent(.byte_inizio.QByte + index)
                                        valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                        ValuesMatrix(0, index + 1) = valore_ing
                                        FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                        BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                                    End If
                                Next
                                ' The stored axis occupies Bp1Count bytes, so the values start
                                ' right after it. This is also set when breakpoints are virtual,
                                ' and the reset below clears it in that case.
                                OffsetC = .Bp1Count
                            Case ArrayCalibrationClass.rangeCorrectionMode.MinToMaxEquispaced
                                With .riga(3)
                                    Dim eqStepnIngCB As Double
                                    'IN QUESTO CASO OFFSET COMPENSATIVO E L'INDICE CORRETTIVO
                                    eqStepnIngCB = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False)) / (ArrayDescriptorObject.Bp1Count)
                                    ' The axis starts one step above the minimum, so the last
                                    ' point lands exactly on the engineering value of 255. In the
                                    ' example above, the axis is 51, 102, 153, 204, 255.
                                    valore_ing = .Scaling.BintoingDouble_X(0, 1, False) + eqStepnIngCB
                                    For index = 0 To ArrayDescriptorObject.Bp1Count - 1
                                        ValuesMatrix(0, index + 1) = valore_ing
                                        FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .Format)
                                        ' No stored byte exists for a synthesized breakpoint, so
                                        ' its binary form is obtained by converting the
                                        ' engineering value back with Ingtobin_X as a 1-byte
                                        ' unsigned quantity.
                                        BinaryValuesMatrix(0, index + 1) = SegnaBinario(.Scaling.Ingtobin_X(valore_ing, 1, False, False), ArrayDescriptorObject)
                                        valore_ing += eqStepnIngCB
                                    Next
                                    ' The synthesized axis takes no room in the calibration, so
                                    ' the values begin at byte_inizio.
                                    OffsetC = 0
                                End With
                            Case ArrayCalibrationClass.rangeCorrectionMode.MinToMaxEquispacedTruncated
                                With .riga(3)
                                    Dim eqStepnIng As Double
                                    ' This uses the same step as MinToMaxEquispaced, but the axis
                                    ' starts at the minimum, so the maximum itself is never
                                    ' reached. With identity scaling and Bp1Count = 5, the axis is
                                    ' 0, 51, 102, 153, 204.
                                    eqStepnIng = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False)) / (ArrayDescriptorObject.Bp1Count)
                                    valore_ing = .Scaling.BintoingDouble_X(0, 1, False)
                                    For index = 0 To ArrayDescriptorObject.Bp1Count - 1
                                        ValuesMatrix(0, index + 1) = valore_ing
                                        FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .Format)
                                        BinaryValuesMatrix(0, index + 1) = SegnaBinario(.Scaling.Ingtobin_X(valore_ing, 1, False, False), ArrayDescriptorObject)
                                        valore_ing += eqStepnIng
                                    Next
                                    OffsetC = 0
                                End With
                            Case ArrayCalibrationClass.rangeCorrectionMode.EquispacedTruncatedUsingStepAndMinimum
                                With .riga(3)
                                    Dim eqStepnIng As Double
                                    ' Dividing by Bp1Count - 1 puts both ends of the range on the
                                    ' axis. With identity scaling and Bp1Count = 5, the step is
                                    ' 63.75 and the axis is 0, 63.75, 127.5, 191.25, 255.
                                    eqStepnIng = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False)) / (ArrayDescriptorObject.Bp1Count - 1)
                                    valore_ing = .Scaling.BintoingDouble_X(0, 1, False)
                                    For index = 0 To ArrayDescriptorObject.Bp1Count - 1
                                        ValuesMatrix(0, index + 1) = valore_ing
                                        FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .Format)
                                        BinaryValuesMatrix(0, index + 1) = SegnaBinario(.Scaling.Ingtobin_X(valore_ing, 1, False, False), ArrayDescriptorObject)
                                        valore_ing += eqStepnIng
                                    Next
                                    OffsetC = 0
                                End With
                        End Select
                    End If
                    ' Virtual breakpoints never occupy bytes, so any offset set while building the
                    ' axis is cancelled and the values are read from byte_inizio.
                    If .BpVirtuali Then
                        OffsetC = 0
                    End If
                    ' Values are scaled with riga(2). Each one is read at byte_inizio + OffsetC +
                    ' index, for example the third value of a 4-point curve with a stored axis
                    ' comes from byte_inizio + 6.
                    For index = 0 To .Bp1Count - 1
                        valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                        valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, index + 1) = valore_ing
                        FormattedStringValuesMatrix(1, index + 1) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                        BinaryValuesMatrix(1, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                    Next
                ' This is a byte-wise curve like the previous case, but without virtual
                ' breakpoints or range correction. The axis is always read from bytes, either the
                ' curve's own or those of the shared object.
                Case 7, 67
                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    'CONTROLLO A PRIORI SE BP E' COND O NO
                    If .ArrayConAssiCondivisi Then
                        ' The shared axis is read from the other object's byte_inizio and scaled
                        ' with that object's riga(3). The vertical label still comes from this
                        ' curve's riga(2).
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            For index = 0 To .Bp1Count - 1
                                valore_binario = CalibrationContent(.byte_inizio.QByte + (index))
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                            VarNameHorizontal = " " & Trim(.riga(3).VarName) & " "
                            FormattedStringValuesMatrix(0, 0) = Trim(VarNameHorizontal)
                            VarNameVertical = " " & Trim(ArrayDescriptorObject.riga(2).VarName) & " "
                            FormattedStringValuesMatrix(1, 0) = Trim(VarNameVertical)
                        End With
                    Else
                        ' For a curve that owns its axis, the horizontal label is the axis name
                        ' and the vertical label is the value name, both taken from this
                        ' descriptor.
                        VarNameHorizontal = " " & Trim(.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(VarNameHorizontal)
                        VarNameVertical = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(VarNameVertical)
                        'NON CONDIVISO IMPOSSIBILE CHE SIA ALTRO
                        For index = 0 To .Bp1Count - 1
                            valore_binario = CalibrationContent(.byte_inizio.QByte + index)
                            valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(0, index + 1) = valore_ing
                            FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                            BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                    End If
                    ' The values follow this object's own Bp1Count axis bytes; with a shared
                    ' axis (type 67) they start at byte_inizio.
                    OffsetC = If(.ArrayConAssiCondivisi, 0, .Bp1Count)
                    ' With its own axis, the values of a 4-point curve are read from byte_inizio +
                    ' 4 to byte_inizio + 7. With a shared axis, they are read from byte_inizio + 0
                    ' to byte_inizio + 3.
                    For index = 0 To .Bp1Count - 1
                        valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                        valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, index + 1) = valore_ing
                        FormattedStringValuesMatrix(1, index + 1) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                        BinaryValuesMatrix(1, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                    Next
                ' These curves store elements of BytesSingolaVar bytes each, assembled in LSBMSB
                ' order by GetBinValueOfCalibrationarray. Offsets are counted in elements and
                ' multiplied by the element size when the address is formed.
                Case 4, 64, 74
                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    Dim condition As String

                    ' The header labels are set the same way as in the byte-wise curve with range
                    ' correction: "#" for virtual breakpoints, otherwise the axis name, with the
                    ' value name below.
                    If .BpVirtuali Then
                        condition = " # "
                    Else
                        condition = " " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = Trim(condition)
                    VarNameVertical = " " & Trim(.riga(2).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(VarNameVertical)

                    If .ArrayConAssiCondivisi Then
                        'Caso byte a byte, identico al caso generico

                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            For index = 0 To .Bp1Count - 1
                                ' The shared descriptor itself is passed to
                                ' GetBinValueOfCalibrationarray, so the shared object's element
                                ' size and address are used for its breakpoints.
                                GetBinValueOfCalibrationarray(OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index), CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                        End With
                    Else
                        For index = 0 To .Bp1Count - 1
                            ' Virtual breakpoints are the positions 1 to Bp1Count and read nothing
                            ' from the calibration.
                            If .BpVirtuali Then
                                valore_ing = index + 1
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = CStr(valore_ing)
                                BinaryValuesMatrix(0, index + 1) = CLng(valore_ing)
                            Else
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            End If
                        Next
                        ' OffsetC is set in elements here, not in bytes. In the shared branch it
                        ' stays 0 because the axis lives in another object.
                        OffsetC = .Bp1Count
                    End If
                    If .BpVirtuali Then
                        OffsetC = 0
                    End If
                    For index = 0 To .Bp1Count - 1
                        ' With Bp1Count = 4 and 2-byte elements on an own axis, OffsetC is 4.
                        ' Value 0 is therefore read at byte_inizio + 8 and value 3 at byte_inizio
                        ' + 14.
                        GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + ((index + OffsetC) * .BytesSingolaVar), LSBMSB, valore_binario)
                        valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, index + 1) = valore_ing
                        FormattedStringValuesMatrix(1, index + 1) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                        BinaryValuesMatrix(1, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                    Next
                ' This case handles byte-wise maps with two axes, BP1 along the columns and BP2
                ' along the rows.
                Case 3, 63, 73
                    'N.B. Supporto Rimosso per MATRICI CON BP1 O BP2 VIRTUALI.
                    'COMUNQUE, in una vidimazione Nessun costruttore ha accettato dati di taratura con BP1 O BP2 virtuali e tabelle matriciali,
                    'quelle in cui era possibile auspicabilmente inserire l'array di bp.
                    ReDim ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    'nota: qui NON c'entra un'eventuale proprieta' equiSpacedFunctionLaw prevista per
                    'l'adattamento costante di Vg, in quanto per adesso voluta ed implementata SOLO PER
                    'LE CURVE DIPENDENTI IN ASCISSA. Nessun obbligo previsto sul fronte matriciale.
                    If Not .Equispaziato Then
                        OffsetC = 0
                        If .ArrayConAssiCondivisi Then
                            ' The shared BP1 axis is read at the other object's byte_inizio.
                            ' OffsetC is 0 here and is not advanced, because no axis bytes belong
                            ' to this map.
                            With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                                For index = 0 To .Bp1Count - 1
                                    valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                    valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(0, index + 1) = valore_ing
                                    FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                    BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                                Next
                            End With
                        Else
                            For index = 0 To .Bp1Count - 1
                                ' Virtual BP1 breakpoints are the positions 1 to Bp1Count. OffsetC
                                ' still advances by Bp1Count after this loop, and that is undone
                                ' before the values are read.
                                If .BpVirtuali Then
                                    valore_ing = index + 1
                                    ValuesMatrix(0, index + 1) = valore_ing
                                    FormattedStringValuesMatrix(0, index + 1) = CStr(valore_ing)
                                    BinaryValuesMatrix(0, index + 1) = CLng(valore_ing)
                                Else
                                    valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                    valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(0, index + 1) = valore_ing
                                    FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                    BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                                End If
                            Next
                            ' The own BP1 bytes come first, so the BP2 bytes start Bp1Count bytes
                            ' after byte_inizio.
                            OffsetC += .Bp1Count
                        End If
                        If .ArrayConAssiCondivisi Then
                            ' The shared BP2 axis is held as the first axis of another object, so
                            ' that object's Bp1Count and riga(3) describe it. OffsetC is still 0
                            ' in the shared case, so the read starts at that object's byte_inizio.
                            With OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                                For index = 0 To .Bp1Count - 1
                                    valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                    valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(index + 1, 0) = valore_ing
                                    FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                    BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                                Next
                            End With
                        Else
                            ' The own BP2 axis follows the BP1 bytes and is scaled with riga(4).
                            ' After this loop, OffsetC covers both axes, Bp1Count + Bp2Count
                            ' bytes.
                            For index = 0 To .Bp2Count - 1
                                If .BpVirtuali Then
                                    valore_ing = index + 1
                                    ValuesMatrix(index + 1, 0) = valore_ing
                                    FormattedStringValuesMatrix(index + 1, 0) = CStr(valore_ing)
                                    BinaryValuesMatrix(index + 1, 0) = CLng(valore_ing)
                                Else
                                    valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                    valore_ing = .riga(4).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(index + 1, 0) = valore_ing
                                    FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(4).Format)
                                    BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                                End If
                            Next
                            OffsetC += .Bp2Count
                        End If
                    Else
                        OffsetC = 0
                        With .riga(3)
                            Dim eqStepBp1nIng As Double
                            ' CInt rounds the engineering span to an integer, using banker's
                            ' rounding, before the division. With identity scaling and Bp1Count =
                            ' 6, the result is 255 / 5 = 51 and the axis is 0, 51, 102, 153, 204,
                            ' 255.
                            eqStepBp1nIng = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False)) / (ArrayDescriptorObject.Bp1Count - 1)

                            valore_ing = .Scaling.BintoingDouble_X(0, 1, False)
                            For index = 0 To ArrayDescriptorObject.Bp1Count - 1
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(.Scaling.Ingtobin_X(valore_ing, 1, False, False), ArrayDescriptorObject)
                                valore_ing += eqStepBp1nIng
                            Next
                        End With
                        ' The BP2 axis is synthesized the same way from riga(4) and Bp2Count. The
                        ' step variable is a fresh local scoped to this With block.
                        With .riga(4)
                            Dim eqStepBp1nIng As Double
                            eqStepBp1nIng = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False)) / (ArrayDescriptorObject.Bp2Count - 1)

                            valore_ing = .Scaling.BintoingDouble_X(0, 1, False)
                            For index = 0 To ArrayDescriptorObject.Bp2Count - 1
                                ValuesMatrix(index + 1, 0) = valore_ing
                                FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .Format)
                                BinaryValuesMatrix(index + 1, 0) = SegnaBinario(.Scaling.Ingtobin_X(valore_ing, 1, False, False), ArrayDescriptorObject)
                                valore_ing += eqStepBp1nIng
                            Next
                        End With

                        'qua NON serve aggiungere niente
                    End If
                    ' Virtual axes occupy no bytes, so the offset accumulated while writing the
                    ' positions 1 to N is cleared before the values are read.
                    If .BpVirtuali Then
                        OffsetC = 0
                    End If
                    ' Values are stored row by row, BP1 varying fastest. With Bp1Count = 3,
                    ' Bp2Count = 2 and both axes stored (OffsetC = 5), cell (2, 3) is read at
                    ' byte_inizio + 5 + 3 + 2 = byte_inizio + 10.
                    For InternIndex = 1 To .Bp2Count
                        For c = 1 To .Bp1Count
                            index = .byte_inizio.QByte + OffsetC
                            index += (InternIndex - 1) * .Bp1Count
                            index += (c - 1)
                            valore_binario = CalibrationContent(index)
                            valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(InternIndex, c) = valore_ing
                            FormattedStringValuesMatrix(InternIndex, c) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                            BinaryValuesMatrix(InternIndex, c) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                    Next
                    ' The virtual-axis corner label keeps its surrounding spaces. The named corner
                    ' label, BP2 name then "\" then BP1 name, is also left padded rather than
                    ' trimmed.
                    If .BpVirtuali Then
                        FormattedStringValuesMatrix(0, 0) = " #\# "
                    Else
                        FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If


                ' This case handles byte-wise maps without virtual breakpoints or synthesized
                ' axes. Each axis is either stored at the start of this map or read from a shared
                ' object.
                Case 8, 68
                    'POSSO AVERE SIA ASSI CHE MATRICE CONDIVISI CHE SIANO MATRICI, CHE NON
                    'MATRICI
                    'N.B. Supporto Rimosso per MATRICI CON BP1 O BP2 VIRTUALI.
                    'COMUNQUE, in una vidimazione Nessun costruttore ha accettato dati di taratura con BP1 O BP2 virtuali e tabelle matriciali,
                    'quelle in cui era possibile auspicabilmente inserire l'array di bp.
                    ReDim ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    OffsetC = 0


                    If .ArrayConAssiCondivisi Then
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            For index = 0 To .Bp1Count - 1
                                ' The shared BP1 axis is read from the other object at its
                                ' byte_inizio, since OffsetC is 0 at this point.
                                valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                        End With
                    Else
                        For index = 0 To .Bp1Count - 1
                            valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                            valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(0, index + 1) = valore_ing
                            ' Own BP1 labels are trimmed after formatting, which the other
                            ' branches and the BP2 labels do not do.
                            FormattedStringValuesMatrix(0, index + 1) = Trim(FORMATTA_VALORE(valore_ing, .riga(3).Format))
                            BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                        OffsetC += .Bp1Count
                    End If
                    If .ArrayConAssiCondivisi Then
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                            For index = 0 To .Bp1Count - 1
                                ' The shared BP2 axis is read as the first axis of its own object,
                                ' so that object's Bp1Count bounds the loop. OffsetC stays 0
                                ' because no axis was stored in this map.
                                valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(index + 1, 0) = valore_ing
                                FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                        End With
                    Else
                        For index = 0 To .Bp2Count - 1
                            valore_binario = CalibrationContent(.byte_inizio.QByte + index + OffsetC)
                            valore_ing = .riga(4).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(index + 1, 0) = valore_ing
                            ' Own BP2 labels carry a trailing "\" in the string matrix only. The
                            ' numeric and binary matrices are unaffected.
                            FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(4).Format) & "\"
                            BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                        OffsetC = OffsetC + .Bp2Count
                    End If

                    ' The value layout is the same row-by-row layout as the byte-wise map above.
                    ' OffsetC is 0 with shared axes and Bp1Count + Bp2Count with own axes.
                    For InternIndex = 1 To .Bp2Count
                        For c = 1 To .Bp1Count
                            index = .byte_inizio.QByte + OffsetC
                            index += (InternIndex - 1) * .Bp1Count
                            index += (c - 1)
                            valore_binario = CalibrationContent(index)
                            valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(InternIndex, c) = valore_ing
                            FormattedStringValuesMatrix(InternIndex, c) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                            BinaryValuesMatrix(InternIndex, c) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                    Next
                    'SOTTO: I VALORI DEGLI ASSI BP2 E BP1 SONO PRECEDENTI A QUELLO DELLA ECT
                    FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                ' This case handles element-wise maps, with every axis and value element being
                ' BytesSingolaVar bytes read through GetBinValueOfCalibrationarray in LSBMSB
                ' order. All offsets are counted in elements.
                Case 5, 65, 75
                    'N.B. Supporto Rimosso per MATRICI CON BP1 O BP2 VIRTUALI.
                    'COMUNQUE, in una vidimazione Nessun costruttore ha accettato dati di taratura con BP1 O BP2 virtuali e tabelle matriciali,
                    'quelle in cui era possibile auspicabilmente inserire l'array di bp.
                    ReDim ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    OffsetC = 0
                    If .ArrayConAssiCondivisi Then
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            'OFFSET USATO PER BP2*
                            For index = 0 To .Bp1Count - 1
                                ' The shared descriptor supplies both the element size and the
                                ' start address. This map's OffsetC does not apply, because the
                                ' breakpoints live in the other object.
                                GetBinValueOfCalibrationarray(OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index), CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                        End With
                    Else
                        'Qui non devo fare controlli per vedere se l'asse sia equispaziato o meno!!! 08/01/2009
                        For index = 0 To .Bp1Count - 1
                            If .BpVirtuali Then
                                valore_ing = index + 1
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = CStr(valore_ing)
                                BinaryValuesMatrix(0, index + 1) = CLng(valore_ing)
                            Else
                                ' OffsetC is still 0 here, so BP1 element index is read at
                                ' byte_inizio + index * BytesSingolaVar.
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + ((index + OffsetC) * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, index + 1) = valore_ing
                                FormattedStringValuesMatrix(0, index + 1) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(0, index + 1) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            End If
                        Next
                        OffsetC += .Bp1Count
                    End If
                    If .ArrayConAssiCondivisi Then
                        With OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                            For index = 0 To .Bp1Count - 1
                                ' The shared BP2 axis is held as the first axis of its object, so
                                ' that object's Bp1Count bounds the loop and its riga(3) scales
                                ' the values.
                                GetBinValueOfCalibrationarray(OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index), CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(3).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(index + 1, 0) = valore_ing
                                FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(3).Format)
                                BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            Next
                        End With
                    Else
                        For index = 0 To .Bp2Count - 1
                            If .BpVirtuali Then
                                valore_ing = index + 1
                                ValuesMatrix(index + 1, 0) = valore_ing
                                FormattedStringValuesMatrix(index + 1, 0) = CStr(valore_ing)
                                BinaryValuesMatrix(index + 1, 0) = CLng(valore_ing)
                            Else
                                ' The own BP2 elements follow the BP1 elements. With Bp1Count = 3
                                ' and 2-byte elements, BP2 element 0 is read at byte_inizio + 6.
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + ((index + OffsetC) * .BytesSingolaVar), LSBMSB, valore_binario)
                                valore_ing = .riga(4).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                                ValuesMatrix(index + 1, 0) = valore_ing
                                FormattedStringValuesMatrix(index + 1, 0) = FORMATTA_VALORE(valore_ing, .riga(4).Format)
                                BinaryValuesMatrix(index + 1, 0) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                            End If
                        Next
                        OffsetC += .Bp2Count
                    End If
                    ' Virtual axes take no elements, so the values start at the first element of
                    ' the object.
                    If .BpVirtuali Then
                        OffsetC = 0
                    End If
                    For InternIndex = 1 To .Bp2Count
                        For c = 1 To .Bp1Count
                            ' The element number is OffsetC + (row - 1) * Bp1Count + (column - 1),
                            ' and it is turned into a byte address only in the call below. With
                            ' Bp1Count = 3, Bp2Count = 2, own axes and 2-byte elements, cell (2,
                            ' 3) is element 5 + 3 + 2 = 10, read at byte_inizio + 20.
                            index = OffsetC
                            index += (InternIndex - 1) * .Bp1Count
                            index += (c - 1)
                            GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, .byte_inizio.QByte + (index * .BytesSingolaVar), LSBMSB, valore_binario)
                            valore_ing = .riga(2).Scaling.BintoingDouble_X(valore_binario, .BytesSingolaVar, .Signed)
                            ValuesMatrix(InternIndex, c) = valore_ing
                            FormattedStringValuesMatrix(InternIndex, c) = FORMATTA_VALORE(valore_ing, .riga(2).Format)
                            BinaryValuesMatrix(InternIndex, c) = SegnaBinario(valore_binario, ArrayDescriptorObject)
                        Next
                    Next
                    ' The corner label follows the same rule as in the byte-wise map: "#\#" for
                    ' virtual axes, otherwise the BP2 name and the BP1 name separated by "\".
                    If .BpVirtuali Then
                        FormattedStringValuesMatrix(0, 0) = " #\# "
                    Else
                        FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If
                ' These types have no branch body, so none of the output matrices is
                ' re-dimensioned or written. The caller receives its arrays back unchanged.
                Case 6
                Case 66
                Case 69
                Case 70
                Case 71
            End Select
        End With
    End Sub
#End Region

End Module
