' Converts one calibration object's engineering values into raw bytes inside a calibration image
' and rebuilds the display matrices that go with them. The routine reads ValuesMatrix, where row 0
' holds the X breakpoints, column 0 the Y breakpoints of 2D maps and the other cells the data. It
' converts each value through the Scaling of the descriptor's rows and stores the result at
' offsets from byte_inizio.QByte in CalibrationContent. The descriptor's tipo chooses the layout
' and byte width, and shared axes are written into the owning descriptor taken from OGGETTI_ARRAY
' instead of this object's area. Within each case axes are handled before data, because the
' running OffsetAssi, the number of axis elements stored ahead of the data, decides where the data
' begins. Option Strict Off lets ULong results drop into single bytes and numbers turn into text
' without explicit conversions.
Option Strict Off
Option Explicit On

Imports LandaVik.StringModule
Imports EcTSCLibrary.ECTSCLibrary

Partial Public Module ECTCalibrationMethods

#Region "GET/SET VALORI TABELLA ARRAY DIRETTAMENTE SULL'OGGETTO DALLA STRUTTURA MATRICIALE"

    ''' <summary>
    ''' Writes one array descriptor back into CalibrationContent from the engineering values the
    ''' caller holds in ValuesMatrix. riga(2) supplies the scaling, format and name of the data,
    ''' riga(3) those of the X axis and riga(4) those of the Y axis; only in the ASCII and bitfield
    ''' case does riga(3) scale the data. ValuesMatrix is ByRef because virtual and equispaced axes
    ''' are generated here and written back into it. LSBMSB True keeps multi-byte values least
    ''' significant byte first, and False reverses them. CalibrationContent must be long enough for
    ''' every address computed, or the byte writes and ConstrainedCopy calls throw.
    ''' </summary>
    Public Sub SetIngMatrixOfCalibrationArray(ByVal ArrayDescriptorObject As OggettoDescrittoreClassFromDatabase, ByVal OGGETTI_ARRAY() As OggettoDescrittoreClassFromDatabase, ByRef CalibrationContent() As Byte, ByVal LSBMSB As Boolean, ByRef ValuesMatrix(,) As Double, ByRef FormattedStringValuesMatrix(,) As String, ByRef BinaryValuesMatrix(,) As Long)

        ' Number of elements, not bytes, between QByte and the first data element in this object's
        ' own area. As an Integer local it starts at 0, so any path that never assigns it, such as
        ' shared axes in the one-byte and word 1D cases or an unknown range correction mode, puts
        ' the data at QByte.
        Dim OffsetAssi As Integer

        With ArrayDescriptorObject
            ' tipo selects the memory layout and element width. The codes handled at the end do
            ' nothing, and a code not listed also falls through without touching
            ' CalibrationContent or any matrix.
            Select Case .tipo
                Case 60, 61 'ASCII,BITFIELD
                    ' Preserve keeps the caller's values, which are the source of every write
                    ' below, and makes room for Bp1Count columns after the header column. VB lets
                    ' Preserve change only the last dimension, so an existing ValuesMatrix must
                    ' already have exactly two rows.
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ' The text and binary matrices are recreated without Preserve, so earlier
                    ' content is dropped and only the cells filled below hold values.
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    ' These types have no axis label, so the corner cell stays empty and row 1 is
                    ' labelled with the name from riga(3).
                    Dim ValoreAssolutoSuPrecedente As String = ""
                    FormattedStringValuesMatrix(0, 0) = ValoreAssolutoSuPrecedente
                    Dim nomeVar As String = " " & Trim(.riga(3).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)
                    Dim binario() As Byte
                    Dim ValoreReale As Double
                    ' Row 0 receives the 1-based position of each element in all three matrices,
                    ' since these arrays store no axis in memory; because ValuesMatrix is ByRef,
                    ' the caller sees those positions too.
                    For nColonna As Integer = 0 To .Bp1Count - 1
                        ValuesMatrix(0, nColonna + 1) = nColonna + 1
                        FormattedStringValuesMatrix(0, nColonna + 1) = nColonna + 1
                        BinaryValuesMatrix(0, nColonna + 1) = nColonna + 1
                        ValoreReale = ValuesMatrix(1, nColonna + 1)

                        ' riga(3) scales the stored data in this case, using the object's own byte
                        ' width and signedness.
                        Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                        ' BitConverter.GetBytes returns eight bytes in host order, least
                        ' significant first on little-endian hosts. Resize keeps the first
                        ' BytesSingolaVar of them, and Reverse makes them most significant first
                        ' when LSBMSB is False. For 0x1234 in two bytes, 34 12 is kept and then
                        ' reversed to 12 34.
                        binario = BitConverter.GetBytes(ValoreBIN)
                        Array.Resize(binario, .BytesSingolaVar)
                        If Not LSBMSB Then Array.Reverse(binario)
                        ' Element n lands at QByte + n * BytesSingolaVar; with QByte 100 and
                        ' 2-byte elements, element 3 occupies bytes 106 and 107.
                        Array.ConstrainedCopy(binario, 0, CalibrationContent, .byte_inizio.QByte + (nColonna * .BytesSingolaVar), .BytesSingolaVar)

                        FormattedStringValuesMatrix(1, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                        BinaryValuesMatrix(1, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                    Next
                ' One-byte 1D arrays: each axis point and data element takes exactly one byte, so
                ' addresses advance by one per element and byte order does not apply.
                Case 2, 62, 72 'TESTO DRIVER,UBYTE,SBYTE
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    ' With a shared axis the X breakpoints belong to another descriptor and go
                    ' into that descriptor's area. OffsetAssi stays 0 on this path, so this
                    ' object's data starts at QByte.
                    If .ArrayConAssiCondivisi Then

                        ' Bp1SharedAxes_Index picks the descriptor that owns the X axis inside
                        ' OGGETTI_ARRAY.
                        Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)

                        ' The loop runs over the shared descriptor's count, while ValuesMatrix was
                        ' sized with this object's Bp1Count, so the shared count must not exceed
                        ' it.
                        For nColonna As Integer = 0 To AS1.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            ' The owning descriptor's riga(3), width and signedness convert the
                            ' breakpoint, so it is stored in the shared axis's own scaling.
                            Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                            ' Option Strict Off lets the ULong be narrowed into one byte
                            ' implicitly; a converted value outside 0 to 255 does not fit.
                            CalibrationContent(AS1.byte_inizio.QByte + nColonna) = ValoreBIN
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next

                        ' The corner label comes from the shared descriptor's axis name, while row
                        ' 1 keeps this object's data name.
                        Dim ValoreAssolutoSuPrecedente As String = " " & Trim(AS1.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreAssolutoSuPrecedente)
                        Dim nomeVar As String = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)

                    Else

                        Dim ValoreAssolutoSuPrecedente As String
                        ' Virtual breakpoints have neither a name nor memory, so the corner shows
                        ' '#'.
                        If .BpVirtuali Then
                            ValoreAssolutoSuPrecedente = " # "
                        Else
                            ValoreAssolutoSuPrecedente = " " & Trim(.riga(3).VarName) & " "
                        End If
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreAssolutoSuPrecedente)
                        Dim nomeVar As String = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)


                        ' The mode decides where the X breakpoints come from. Mode 0 reads them
                        ' from row 0 and stores them, and modes 1 to 3 generate them from the axis
                        ' scaling without storing them. Any other value leaves row 0 as the caller
                        ' supplied it and OffsetAssi at 0.
                        Select Case .RangeCorrectionModeForEquiSpacedBP
                            Case 0
                                For nColonna As Integer = 0 To .Bp1Count - 1
                                    ' Virtual breakpoints are only the positions 1..Bp1Count in
                                    ' every matrix, and nothing is written to memory for them.
                                    If .BpVirtuali Then
                                        Dim ValoreRealeVirtuale As Double = nColonna + 1
                                        ValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                        FormattedStringValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                        BinaryValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                    Else
                                        Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                                        Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                        ' Stored breakpoints take bytes QByte to QByte + Bp1Count
                                        ' - 1, ahead of the data.
                                        CalibrationContent(.byte_inizio.QByte + nColonna) = ValoreBIN
                                        FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                                        BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                                    End If
                                Next
                                ' The data follows the Bp1Count axis bytes; the virtual check
                                ' further down resets this to 0 when no axis was stored.
                                OffsetAssi = .Bp1Count

                            ' Mode 1: the step is the engineering span of one raw byte (raw 0 to
                            ' raw 255) divided by Bp1Count. The first breakpoint is one step above
                            ' the raw-0 value, so the last lands on the raw-255 value. If raw 0
                            ' maps to 0 and raw 255 to 100 with four points, the axis is 25, 50,
                            ' 75, 100.
                            Case 1
                                Dim AxisPointsInfo As RigaClassFromDatabase = .riga(3)

                                ' The span is always taken over a single unsigned byte, whatever
                                ' BytesSingolaVar is.
                                Dim bpstep_Ing As Double = (AxisPointsInfo.Scaling.BintoingDouble_X(255, 1, Nothing) - AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)) / ArrayDescriptorObject.Bp1Count
                                Dim ValoreReale As Double = AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing) + bpstep_Ing
                                For nColonna As Integer = 0 To ArrayDescriptorObject.Bp1Count - 1
                                    ValuesMatrix(0, nColonna + 1) = ValoreReale
                                    FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AxisPointsInfo.Format)
                                    ' The binary row shows the raw byte the generated breakpoint
                                    ' would have, converted as one unsigned byte; nothing is
                                    ' written to CalibrationContent for it.
                                    BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(CLng(AxisPointsInfo.Scaling.Ingtobin_X(ValoreReale, 1, False, Nothing)), ArrayDescriptorObject)
                                    ValoreReale += bpstep_Ing
                                Next

                                ' Generated axes take no memory, so the data begins at QByte.
                                OffsetAssi = 0

                            ' Mode 2 uses the same step as mode 1 but starts at the raw-0 value,
                            ' so with the same numbers the axis is 0, 25, 50, 75 and never reaches
                            ' the raw-255 value.
                            Case 2
                                Dim AxisPointsInfo As RigaClassFromDatabase = .riga(3)

                                Dim bpstep_Ing As Double = (AxisPointsInfo.Scaling.BintoingDouble_X(255, 1, Nothing) - AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)) / ArrayDescriptorObject.Bp1Count
                                Dim ValoreReale As Double = AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)
                                For nColonna As Integer = 0 To ArrayDescriptorObject.Bp1Count - 1
                                    ValuesMatrix(0, nColonna + 1) = ValoreReale
                                    FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AxisPointsInfo.Format)
                                    BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(CLng(AxisPointsInfo.Scaling.Ingtobin_X(ValoreReale, 1, False, Nothing)), ArrayDescriptorObject)
                                    ValoreReale += bpstep_Ing
                                Next
                                OffsetAssi = 0

                            ' Mode 3 divides the span by Bp1Count - 1 so that both ends are
                            ' reached: 0, 33.33, 66.67, 100 for four points between 0 and 100.
                            Case 3
                                Dim AxisPointsInfo As RigaClassFromDatabase = .riga(3)

                                ' With a single breakpoint the divisor is zero, but the loop
                                ' stores the raw-0 value before the step is ever added, so the
                                ' axis holds just that value.
                                Dim bpstep_Ing As Double = (AxisPointsInfo.Scaling.BintoingDouble_X(255, 1, Nothing) - AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)) / (ArrayDescriptorObject.Bp1Count - 1)
                                Dim ValoreReale As Double = AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)
                                For nColonna As Integer = 0 To ArrayDescriptorObject.Bp1Count - 1
                                    ValuesMatrix(0, nColonna + 1) = ValoreReale
                                    FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AxisPointsInfo.Format)
                                    BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(CLng(AxisPointsInfo.Scaling.Ingtobin_X(ValoreReale, 1, False, Nothing)), ArrayDescriptorObject)
                                    ValoreReale += bpstep_Ing
                                Next
                                OffsetAssi = 0

                        End Select

                    End If

                    ' Virtual breakpoints never occupy memory, so whichever branch ran, the data
                    ' then starts at QByte.
                    If .BpVirtuali Then OffsetAssi = 0

                    ' Data elements come from row 1 and are scaled with riga(2) and this object's
                    ' width and signedness.
                    For nColonna As Integer = 0 To .Bp1Count - 1
                        Dim ValoreReale As Double = ValuesMatrix(1, nColonna + 1)
                        Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                        ' With QByte 100, four stored breakpoints and element 2, the byte goes to
                        ' 100 + 2 + 4 = 106.
                        CalibrationContent(.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                        FormattedStringValuesMatrix(1, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                        BinaryValuesMatrix(1, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                    Next
                ' One-byte 1D arrays of the Intel group use the same single-byte layout, but
                ' without virtual breakpoints or generated axes, so row 0 is always converted and
                ' stored.
                Case 7, 67 'SBYTE INTEL,UBYTE INTEL
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' As in the previous case, a shared X axis is written into the owning
                    ' descriptor's area with that descriptor's scaling, and its name labels the
                    ' corner.
                    If .ArrayConAssiCondivisi Then

                        Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)

                        For nColonna As Integer = 0 To AS1.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                            CalibrationContent(AS1.byte_inizio.QByte + nColonna) = ValoreBIN
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next

                        Dim ValoreAssolutoSuPrecedente As String = " " & Trim(AS1.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreAssolutoSuPrecedente)
                        Dim nomeVar As String = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)

                    Else

                        ' Own breakpoints are labelled with riga(3)'s name and stored one byte
                        ' each from QByte.
                        Dim ValoreAssolutoSuPrecedente As String
                        ValoreAssolutoSuPrecedente = " " & Trim(.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreAssolutoSuPrecedente)
                        Dim nomeVar As String = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)

                        For nColonna As Integer = 0 To .Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            CalibrationContent(.byte_inizio.QByte + nColonna) = ValoreBIN
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    End If
                    ' The data starts Bp1Count bytes after QByte, behind this object's own axis;
                    ' with a shared axis (type 67) it starts at QByte.
                    OffsetAssi = If(.ArrayConAssiCondivisi, 0, .Bp1Count)

                    ' Each data value is converted with riga(2) and written one byte per element
                    ' after the offset set just above.
                    For nColonna As Integer = 0 To .Bp1Count - 1
                        Dim ValoreReale As Double = ValuesMatrix(1, nColonna + 1)
                        Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                        CalibrationContent(.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                        FormattedStringValuesMatrix(1, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                        BinaryValuesMatrix(1, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                    Next

                ' Multi-byte 1D arrays: every element is BytesSingolaVar wide and is serialised
                ' through BitConverter in the byte order chosen by LSBMSB.
                Case 4, 64, 74 'TESTO DRIVER INTEL,UWORD INTEL,SWORD INTEL
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' The labels are set before the shared check, so even with a shared axis the
                    ' corner shows this object's riga(3) name, unlike the one-byte cases.
                    Dim ValoreAssolutoSuPrecedente As String
                    If .BpVirtuali Then
                        ValoreAssolutoSuPrecedente = " # "
                    Else
                        ValoreAssolutoSuPrecedente = " " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = Trim(ValoreAssolutoSuPrecedente)
                    Dim nomeVar As String = " " & Trim(.riga(2).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(nomeVar)
                    ' A shared axis is written with the owning descriptor's width and address
                    ' step; OffsetAssi is never set on this path, so the data starts at QByte.
                    If .ArrayConAssiCondivisi Then
                        Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For nColonna As Integer = 0 To AS1.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                            Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                            Array.Resize(tempVal, AS1.BytesSingolaVar)
                            If Not LSBMSB Then Array.Reverse(tempVal)
                            Array.ConstrainedCopy(tempVal, 0, CalibrationContent, AS1.byte_inizio.QByte + (nColonna * AS1.BytesSingolaVar), AS1.BytesSingolaVar)
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Else

                        For nColonna As Integer = 0 To .Bp1Count - 1
                            ' Virtual breakpoints are the positions 1..Bp1Count and take no bytes.
                            If .BpVirtuali Then
                                Dim ValoreRealeVirtuale As Double = nColonna + 1
                                ValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                FormattedStringValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                BinaryValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                            Else
                                Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                                Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                                Array.Resize(tempVal, .BytesSingolaVar)
                                If Not LSBMSB Then Array.Reverse(tempVal)
                                Array.ConstrainedCopy(tempVal, 0, CalibrationContent, .byte_inizio.QByte + (nColonna * .BytesSingolaVar), .BytesSingolaVar)
                                FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                                BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                            End If
                        Next
                        ' The offset counts elements, because the data address below multiplies (n
                        ' + OffsetAssi) by BytesSingolaVar.
                        OffsetAssi = .Bp1Count
                    End If
                    If .BpVirtuali Then OffsetAssi = 0

                    For nColonna As Integer = 0 To .Bp1Count - 1
                        Dim ValoreReale As Double = ValuesMatrix(1, nColonna + 1)
                        Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                        Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                        Array.Resize(tempVal, .BytesSingolaVar)
                        If Not LSBMSB Then Array.Reverse(tempVal)
                        ' With QByte 100, 2-byte elements and four stored breakpoints, the axis
                        ' fills bytes 100 to 107 and data element 0 goes to 100 + (0 + 4) * 2 =
                        ' 108.
                        Array.ConstrainedCopy(tempVal, 0, CalibrationContent, .byte_inizio.QByte + ((nColonna + OffsetAssi) * .BytesSingolaVar), .BytesSingolaVar)
                        FormattedStringValuesMatrix(1, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                        BinaryValuesMatrix(1, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                    Next

                ' One-byte 2D maps. Row 0 holds the X breakpoints in columns 1..Bp1Count, column 0
                ' holds the Y breakpoints in rows 1..Bp2Count, and the remaining cells hold the
                ' data. In memory the X axis, the Y axis and then the data follow one another
                ' unless the axes are shared or not stored.
                Case 3, 63, 73 'ARRAY 2D,UBYTE,SBYTE

                    ' Here Preserve requires an existing ValuesMatrix to already have Bp2Count + 2
                    ' rows, since only the last dimension may change.
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)

                    ' Non-equispaced maps take their breakpoints from the caller's matrix and
                    ' store them, while equispaced maps generate both axes instead.
                    If Not .Equispaziato Then
                        OffsetAssi = 0

                        ' Shared X breakpoints go into the owning descriptor; OffsetAssi is still
                        ' 0 here, so they start at that descriptor's QByte.
                        If .ArrayConAssiCondivisi Then
                            Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)

                            For nColonna As Integer = 0 To AS1.Bp1Count - 1
                                Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                                Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                                CalibrationContent(AS1.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                                FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                                BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                            Next
                        Else
                            For nColonna As Integer = 0 To .Bp1Count - 1
                                If .BpVirtuali Then
                                    Dim ValoreRealeVirtuale As Double = nColonna + 1
                                    ValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                    FormattedStringValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                    BinaryValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                Else
                                    Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                                    Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                    CalibrationContent(.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                                    FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                                    BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                                End If
                            Next
                            ' After the X axis, OffsetAssi points past Bp1Count bytes, where the Y
                            ' axis begins.
                            OffsetAssi = OffsetAssi + .Bp1Count
                        End If

                        ' The same ArrayConAssiCondivisi flag selects the X and the Y branch, so
                        ' either both axes are shared or neither is.
                        If .ArrayConAssiCondivisi Then
                            ' Bp2SharedAxes_Index picks the descriptor that owns the Y axis.
                            Dim AS2 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)

                            ' The Y owner's own Bp1Count is its length, so it must not exceed this
                            ' map's Bp2Count; OffsetAssi stays 0 on this path, so the map's data
                            ' begins at QByte.
                            For nRiga As Integer = 0 To AS2.Bp1Count - 1
                                Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                                Dim ValoreBIN As ULong = AS2.riga(3).Scaling.Ingtobin_X(ValoreReale, AS2.BytesSingolaVar, AS2.Signed, Nothing)
                                CalibrationContent(AS2.byte_inizio.QByte + nRiga + OffsetAssi) = ValoreBIN
                                FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, AS2.riga(3).Format)
                                BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                            Next

                        Else
                            ' Own Y breakpoints follow the X axis at QByte + Bp1Count + n and are
                            ' scaled with riga(4).
                            For nRiga As Integer = 0 To .Bp2Count - 1
                                If .BpVirtuali Then
                                    Dim ValoreRealeVirtuale As Double = nRiga + 1
                                    ValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                                    FormattedStringValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                                    BinaryValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                                Else
                                    Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                                    Dim ValoreBIN As ULong = .riga(4).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                    CalibrationContent(.byte_inizio.QByte + nRiga + OffsetAssi) = ValoreBIN
                                    FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, .riga(4).Format)
                                    BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                                End If
                            Next
                            ' OffsetAssi now equals Bp1Count + Bp2Count, the size of both stored
                            ' axes.
                            OffsetAssi = OffsetAssi + .Bp2Count
                        End If

                    Else
                        'CORREZIONE ASSI EQUISPAZIATI
                        OffsetAssi = 0
                        Dim AxisPointsInfo As RigaClassFromDatabase = .riga(3)
                        ' Equispaced axes are not stored. They are rebuilt from the span of one
                        ' raw byte under riga(3), split into Bp1Count - 1 equal steps so both ends
                        ' are reached. CInt rounds the span to the nearest whole number before
                        ' dividing; with a span of 100 and five points the axis is 0, 25, 50, 75,
                        ' 100.
                        Dim bpstep_Ing = CInt(AxisPointsInfo.Scaling.BintoingDouble_X(255, 1, Nothing) - AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)) / (ArrayDescriptorObject.Bp1Count - 1)
                        Dim ValoreReale As Double = AxisPointsInfo.Scaling.BintoingDouble_X(0, 1, Nothing)
                        For nColonna As Integer = 0 To ArrayDescriptorObject.Bp1Count - 1
                            ValuesMatrix(0, nColonna + 1) = ValoreReale
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AxisPointsInfo.Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(CLng(AxisPointsInfo.Scaling.Ingtobin_X(ValoreReale, 1, False, Nothing)), ArrayDescriptorObject)
                            ValoreReale += bpstep_Ing
                        Next

                        ' The Y axis is built the same way from riga(4), with Bp2Count - 1 steps.
                        Dim AxisPointsInfoY As RigaClassFromDatabase = .riga(4)
                        Dim bpstep_IngY = CInt(AxisPointsInfoY.Scaling.BintoingDouble_X(255, 1, Nothing) - AxisPointsInfoY.Scaling.BintoingDouble_X(0, 1, Nothing)) / (ArrayDescriptorObject.Bp2Count - 1)
                        Dim ValoreRealeY As Double = AxisPointsInfoY.Scaling.BintoingDouble_X(0, 1, Nothing)
                        For nRiga As Integer = 0 To ArrayDescriptorObject.Bp2Count - 1
                            ValuesMatrix(nRiga + 1, 0) = ValoreRealeY
                            FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreRealeY, AxisPointsInfoY.Format)
                            BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(CLng(AxisPointsInfoY.Scaling.Ingtobin_X(ValoreRealeY, 1, False, Nothing)), ArrayDescriptorObject)
                            ValoreRealeY += bpstep_IngY
                        Next

                    End If

                    ' Virtual axes take no memory either, so the data then starts at QByte.
                    If .BpVirtuali Then
                        OffsetAssi = 0
                    End If

                    ' Data is stored row by row: cell (r, c) goes to QByte + OffsetAssi + (r - 1)
                    ' * Bp1Count + (c - 1). With QByte 200 and three X and two Y breakpoints
                    ' stored, OffsetAssi is 5 and cell (2, 3) lands at 200 + 5 + 3 + 2 = 210, the
                    ' last of bytes 205 to 210.
                    For nRiga As Integer = 1 To .Bp2Count
                        For nColonna As Integer = 1 To .Bp1Count
                            Dim newbyte As Integer = .byte_inizio.QByte + OffsetAssi
                            newbyte += ((nRiga - 1) * .Bp1Count)
                            newbyte += (nColonna - 1)

                            Dim ValoreReale As Double = ValuesMatrix(nRiga, nColonna)
                            Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            CalibrationContent(newbyte) = ValoreBIN
                            FormattedStringValuesMatrix(nRiga, nColonna) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                            BinaryValuesMatrix(nRiga, nColonna) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Next

                    ' The corner label reads 'Y name \ X name', or '#\#' when the axes are
                    ' virtual.
                    If .BpVirtuali Then
                        FormattedStringValuesMatrix(0, 0) = " #\# "
                    Else
                        FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If


                ' Inverted one-byte 2D maps: the memory layout and cell addresses are computed
                ' exactly as in the previous case. Virtual and equispaced axes are not handled, so
                ' both axes always come from the caller's matrix.
                Case 8, 68 'ARRAY 2D INVERTITO,UBYTE INVERTITO
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    OffsetAssi = 0

                    If .ArrayConAssiCondivisi Then
                        Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For nColonna As Integer = 0 To AS1.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                            CalibrationContent(AS1.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Else
                        For nColonna As Integer = 0 To .Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            CalibrationContent(.byte_inizio.QByte + nColonna + OffsetAssi) = ValoreBIN
                            FormattedStringValuesMatrix(0, nColonna + 1) = Trim(FORMATTA_VALORE(ValoreReale, .riga(3).Format))
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                        OffsetAssi = OffsetAssi + .Bp1Count
                    End If


                    If .ArrayConAssiCondivisi Then
                        Dim AS2 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For nRiga As Integer = 0 To AS2.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                            Dim ValoreBIN As ULong = AS2.riga(3).Scaling.Ingtobin_X(ValoreReale, AS2.BytesSingolaVar, AS2.Signed, Nothing)
                            CalibrationContent(AS2.byte_inizio.QByte + nRiga + OffsetAssi) = ValoreBIN
                            FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, AS2.riga(3).Format)
                            BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next

                    Else
                        For nRiga As Integer = 0 To .Bp2Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                            Dim ValoreBIN As ULong = .riga(4).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            CalibrationContent(.byte_inizio.QByte + nRiga + OffsetAssi) = ValoreBIN
                            ' Own Y breakpoints get a trailing backslash appended to their
                            ' formatted text, which the shared path does not add.
                            FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, .riga(4).Format) & "\"
                            BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                        OffsetAssi = OffsetAssi + .Bp2Count
                    End If


                    For nRiga As Integer = 1 To .Bp2Count
                        For nColonna As Integer = 1 To .Bp1Count
                            Dim newbyte As Integer = .byte_inizio.QByte + OffsetAssi
                            newbyte += ((nRiga - 1) * .Bp1Count)
                            newbyte += (nColonna - 1)

                            Dim ValoreReale As Double = ValuesMatrix(nRiga, nColonna)
                            Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            CalibrationContent(newbyte) = ValoreBIN
                            FormattedStringValuesMatrix(nRiga, nColonna) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                            BinaryValuesMatrix(nRiga, nColonna) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Next

                    ' The corner always names both axes here, since this case has no virtual
                    ' breakpoints.
                    FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                ' Multi-byte 2D maps: the matrix layout is the same as for the one-byte maps, but
                ' every axis point and cell is BytesSingolaVar wide and serialised in the byte
                ' order chosen by LSBMSB.
                Case 5, 65, 75 'AR2DIM INTEL,UBYTE INVERTITO INVERTITO INTEL,SBYTE INVERTITO INVERTITO INTEL
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    OffsetAssi = 0


                    If .ArrayConAssiCondivisi Then
                        Dim AS1 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For nColonna As Integer = 0 To AS1.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                            Dim ValoreBIN As ULong = AS1.riga(3).Scaling.Ingtobin_X(ValoreReale, AS1.BytesSingolaVar, AS1.Signed, Nothing)
                            Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                            Array.Resize(tempVal, AS1.BytesSingolaVar)
                            If Not LSBMSB Then Array.Reverse(tempVal)
                            ' Shared X breakpoints advance by the owning descriptor's own width
                            ' from its QByte.
                            Array.ConstrainedCopy(tempVal, 0, CalibrationContent, AS1.byte_inizio.QByte + (nColonna * AS1.BytesSingolaVar), AS1.BytesSingolaVar)
                            FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, AS1.riga(3).Format)
                            BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Else
                        For nColonna As Integer = 0 To .Bp1Count - 1
                            If .BpVirtuali Then
                                Dim ValoreRealeVirtuale As Double = nColonna + 1
                                ValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                FormattedStringValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                                BinaryValuesMatrix(0, nColonna + 1) = ValoreRealeVirtuale
                            Else
                                Dim ValoreReale As Double = ValuesMatrix(0, nColonna + 1)
                                Dim ValoreBIN As ULong = .riga(3).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                                Array.Resize(tempVal, .BytesSingolaVar)
                                If Not LSBMSB Then Array.Reverse(tempVal)
                                ' OffsetAssi is 0 at this point, so the X axis takes the first
                                ' Bp1Count elements of this object's area.
                                Array.ConstrainedCopy(tempVal, 0, CalibrationContent, .byte_inizio.QByte + ((nColonna + OffsetAssi) * .BytesSingolaVar), .BytesSingolaVar)
                                FormattedStringValuesMatrix(0, nColonna + 1) = FORMATTA_VALORE(ValoreReale, .riga(3).Format)
                                BinaryValuesMatrix(0, nColonna + 1) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                            End If
                        Next
                        OffsetAssi = OffsetAssi + .Bp1Count
                    End If




                    If .ArrayConAssiCondivisi Then
                        Dim AS2 As OggettoDescrittoreClassFromDatabase = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For nRiga As Integer = 0 To AS2.Bp1Count - 1
                            Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                            Dim ValoreBIN As ULong = AS2.riga(3).Scaling.Ingtobin_X(ValoreReale, AS2.BytesSingolaVar, AS2.Signed, Nothing)
                            Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                            Array.Resize(tempVal, AS2.BytesSingolaVar)
                            If Not LSBMSB Then Array.Reverse(tempVal)
                            ' Shared Y breakpoints are written at the Y owner's address with its
                            ' width; OffsetAssi stays 0 on this path, so the data starts at QByte.
                            Array.ConstrainedCopy(tempVal, 0, CalibrationContent, AS2.byte_inizio.QByte + (nRiga * AS2.BytesSingolaVar), AS2.BytesSingolaVar)
                            FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, AS2.riga(3).Format)
                            BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Else
                        For nRiga As Integer = 0 To .Bp2Count - 1
                            If .BpVirtuali Then
                                Dim ValoreRealeVirtuale As Double = nRiga + 1
                                ValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                                FormattedStringValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                                BinaryValuesMatrix(nRiga + 1, 0) = ValoreRealeVirtuale
                            Else
                                Dim ValoreReale As Double = ValuesMatrix(nRiga + 1, 0)
                                Dim ValoreBIN As ULong = .riga(4).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                                Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                                Array.Resize(tempVal, .BytesSingolaVar)
                                If Not LSBMSB Then Array.Reverse(tempVal)
                                ' Own Y breakpoints come right after the Bp1Count X elements.
                                Array.ConstrainedCopy(tempVal, 0, CalibrationContent, .byte_inizio.QByte + ((nRiga + OffsetAssi) * .BytesSingolaVar), .BytesSingolaVar)
                                FormattedStringValuesMatrix(nRiga + 1, 0) = FORMATTA_VALORE(ValoreReale, .riga(4).Format)
                                BinaryValuesMatrix(nRiga + 1, 0) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                            End If
                        Next
                        OffsetAssi = OffsetAssi + .Bp2Count
                    End If

                    If .BpVirtuali Then
                        OffsetAssi = 0
                    End If

                    For nRiga As Integer = 1 To .Bp2Count
                        For nColonna As Integer = 1 To .Bp1Count
                            ' newbyte is an element index, not an address, and the byte address
                            ' multiplies it by BytesSingolaVar. With QByte 300, 2-byte elements
                            ' and three X and two Y breakpoints stored, cell (1, 1) is element 5
                            ' at byte 310 and cell (2, 3) is element 10 at byte 320.
                            Dim newbyte As Integer = OffsetAssi
                            newbyte += ((nRiga - 1) * .Bp1Count)
                            newbyte += (nColonna - 1)

                            Dim ValoreReale As Double = ValuesMatrix(nRiga, nColonna)
                            Dim ValoreBIN As ULong = .riga(2).Scaling.Ingtobin_X(ValoreReale, .BytesSingolaVar, .Signed, Nothing)
                            Dim tempVal() As Byte = BitConverter.GetBytes(ValoreBIN)
                            Array.Resize(tempVal, .BytesSingolaVar)
                            If Not LSBMSB Then Array.Reverse(tempVal)
                            Array.ConstrainedCopy(tempVal, 0, CalibrationContent, .byte_inizio.QByte + (newbyte * .BytesSingolaVar), .BytesSingolaVar)
                            FormattedStringValuesMatrix(nRiga, nColonna) = FORMATTA_VALORE(ValoreReale, .riga(2).Format)
                            BinaryValuesMatrix(nRiga, nColonna) = SegnaBinario(ValoreBIN, ArrayDescriptorObject)
                        Next
                    Next
                    If .BpVirtuali Then
                        FormattedStringValuesMatrix(0, 0) = " #\# "
                    Else
                        FormattedStringValuesMatrix(0, 0) = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If

                ' Identification, address, bit, raw signed and firmware array types are not
                ' written by this routine, so CalibrationContent and all three matrices keep their
                ' previous contents.
                Case 6 'ECU IDENTIFICATION
                    '"ECUIDENT"
                Case 66 'ECU ADDRESS
                    '"ECUADDRESS"
                Case 69 'BIT
                    '"BIT"
                Case 70 'RAW_SIGNED
                    'RAW_SIGNED
                Case 71 'FW_ARRAY
                    'GESTITO A PARTE
            End Select
        End With

    End Sub

#End Region

End Module
