' Decides whether one calibration object can be accepted as compatible with a counterpart object
' in another loaded calibration, and returns True or False. The single function first stops when
' calibration 1's compare window or member-compare mode is off. It then requires the two objects
' to have matching layout descriptors. Objects whose encoding and all four row scalings are
' identical pass at once. Otherwise every stored value of object 1 is read, scaled with object 1's
' own row scaling, and checked against object 2's MinEdit and MaxEdit for the same row. Object 1's
' tipo chooses which byte layout is walked, and all data comes from the shared
' ApplicationState.Calibrations collection.
Imports App.State
Imports CalibrationEditorCore
Imports CalibrationGrid2
Imports GallaNor

Namespace Calibration.Conversion
    Partial Module ComparisonModule


        ''' <summary>
        ''' IdTabella1 and IdTabella2 index ApplicationState.Calibrations, and BASEOGG1 and BASEOGG2
        ''' index each calibration's OGGETTI_ARRAY. Values are always read from calibration 1's
        ''' object, while limits always come from calibration 2's object. The row index is kept the
        ''' same on both sides: riga(2) for the main values, riga(3) for the first breakpoint block,
        ''' riga(4) for the second and riga(1) for a single leading value. The function returns
        ''' False at the first failing check and True only when it gets through to the end.
        ''' </summary>
        Public Function uguaglianzaLeggiTipoCurva(ByVal IdTabella1 As Integer, ByVal IdTabella2 As Integer, ByVal BASEOGG1 As Integer, ByVal BASEOGG2 As Integer) As Boolean
            ' Number of elements between the object's start and its first value for tipo 2; it is
            ' non-zero only when the breakpoint axis is stored (mode 0).
            Dim bp1offset As Integer
            ' switchOffset is not assigned anywhere in this method, so it keeps Integer's default
            ' of 0 where tipo 72 adds it.
            Dim switchOffset As Integer

            ' The Then branch is empty: the method continues only when calibration 1 has
            ' finestra_confronto of 0 or more and a non-zero memberCompareMode, and returns False
            ' otherwise. For example, finestra_confronto = -1 gives False, and finestra_confronto
            ' = 0 with memberCompareMode = 1 continues. Both operands are evaluated because And
            ' does not short-circuit. Only calibration 1's settings are consulted here.
            If (Not (ApplicationState.Calibrations(IdTabella1).finestra_confronto <= -1)) And (ApplicationState.Calibrations(IdTabella1).memberCompareMode <> 0) Then

            Else
                Return False
            End If

            ' When member compare is enabled for calibration 1, any difference in total length
            ' (QByte and QBit) or in bytes per element rejects the pair outright. When it is not
            ' enabled, such a difference does not fail here, but it makes varx False below, which
            ' sends the pair to the value range checks instead.
            If (IsMemberCompareEnabled(IdTabella1) = True) Then
                If (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).lunghezza_in_bytes.QByte <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).lunghezza_in_bytes.QByte) Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).lunghezza_in_bytes.QBit <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).lunghezza_in_bytes.QBit) Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).BytesSingolaVar <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).BytesSingolaVar) Then
                    Return False
                End If
            End If
            ' Dimension type and breakpoint type must match for every tipo, including those
            ' accepted early below.
            If (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).tipondim <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).tipondim) Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).tipoBP <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).tipoBP) Then
                Return False
            End If
            ' The equispaced and ThreeD flags must also match. The tipo 3 and tipo 5 checks branch
            ' only on object 1's flags, so this keeps both objects on the same physical layout.
            If (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Equispaziato <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Equispaziato) _
                                Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).ThreeD_type <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).ThreeD_type) Then
                Return False
            End If

            ' These tipos are accepted as soon as the descriptor checks pass, and no data is read.
            ' The tipo is taken from object 1 only, so object 2's tipo is not compared on this
            ' path. For example, a tipo 14 pair with matching descriptors returns True even if
            ' object 2 has another tipo.
            Select Case ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).tipo
                Case 6, 10, 12 To 20, 22 To 30, 50 To 52
                    Return True
            End Select

            ' varx records whether both objects share an identical encoding; it starts True and
            ' any mismatch below clears it.
            Dim varx As Boolean = True
            ' Total length, element width, tipo and float flag must all match for the encodings to
            ' count as identical. These are compared here whether or not member compare is
            ' enabled.
            If (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).lunghezza_in_bytes.QByte <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).lunghezza_in_bytes.QByte) Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).lunghezza_in_bytes.QBit <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).lunghezza_in_bytes.QBit) _
                        Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).BytesSingolaVar <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).BytesSingolaVar) _
                         Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).tipo <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).tipo) _
                               Or (ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).FloatValue <> ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).FloatValue) Then
                varx = False
            End If

            ' The scalings of rows 1 through 4 are compared with IsEqual, and the loop stops at
            ' the first row that differs, since one mismatch is enough.
            If varx = True Then
                For step1 As Integer = 1 To 4
                    If ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).riga(step1).Scaling.IsEqual(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(step1).Scaling) = False Then
                        varx = False
                        Exit For
                    End If
                Next
            End If

            ' With identical encodings the stored bytes mean the same thing on both sides, so the
            ' method skips straight to Return True. Only differing encodings get the
            ' value-by-value check.
            If varx = False Then

                ' The layout walked is chosen by object 1's tipo. A tipo with no Case here is not
                ' checked at all and ends in Return True.
                Select Case ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).tipo

                    ' tipo 9 holds a single bit-sized value. It is read through the calibration's
                    ' single-value reader, and only its first byte is decoded.
                    Case 9
                        Dim buff(3) As Byte
                        Dim valuechar As UInt32
                        Dim valuechardouble As Double
                        Dim lowByteFirst As Boolean = True

                        ' This call fills buff with the object's raw bytes, given the session's
                        ' online flag, the device name and the selected table's start address.
                        ApplicationState.Calibrations(IdTabella1).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), buff, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, lowByteFirst)
                        ' Only buff(0) is used, so the value is taken from the first buffer byte
                        ' alone.
                        valuechar = buff(0)
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' The value is decoded with row 2's bit-level converter, using the
                            ' object's bit length and sign. The result is then compared against
                            ' object 2's row 2 editing limits.
                            valuechardouble = .riga(2).Scaling.Bintoing_edit_bit(valuechar, .lunghezza_in_bytes.QBit, .Signed)
                            If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                Return False
                            End If
                        End With


                    ' tipo 1 is a single scalar value, decoded either as a float or as an integer
                    ' depending on the object's flags.
                    Case 1
                        Dim buff(3) As Byte
                        Dim valueint As UInt32
                        Dim valueintdouble As Double
                        Dim valueintdoubleChar As Byte
                        Dim lowByteFirst As Boolean = True

                        ' buff is sized for four bytes, which covers the largest element handled
                        ' in this branch (a 4-byte float or a UInt32).
                        ApplicationState.Calibrations(IdTabella1).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), buff, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, lowByteFirst)
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' Comparison binds tighter than And, so this reads as FloatValue And
                            ' (BytesSingolaVar = 4). Only 4-byte float objects are decoded as
                            ' Single from the four buffer bytes in the machine's byte order, and
                            ' then rescaled from the original engineering value.
                            If .FloatValue And .BytesSingolaVar = 4 Then
                                valueintdouble = BitConverter.ToSingle(buff, 0)
                                valueintdouble = .riga(2).Scaling.IngOrigToScaledIng_X_Double(valueintdouble)
                            Else
                                ' Integer objects take all four buffer bytes as a UInt32 in the
                                ' machine's byte order; the element width then decides how much of
                                ' it is scaled.
                                valueint = BitConverter.ToUInt32(buff, 0)
                                ' Objects of two or more bytes pass the full UInt32 to the
                                ' converter with their width and sign.
                                If .BytesSingolaVar >= 2 Then
                                    valueintdouble = .riga(2).Scaling.BintoingDouble_X(CType(valueint, UInt64), .BytesSingolaVar, .Signed)
                                Else
                                    ' One-byte objects convert the value to Byte first, so the
                                    ' converter sees a one-byte quantity.
                                    valueintdoubleChar = valueint
                                    valueintdouble = .riga(2).Scaling.BintoingDouble_X(CType(valueintdoubleChar, UInt64), .BytesSingolaVar, .Signed)
                                End If
                            End If
                            ' A scalar outside object 2's row 2 limits rejects the pair.
                            If valueintdouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valueintdouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                Return False
                            End If
                        End With


                    ' tipo 2 is a curve with one breakpoint axis, indexed one byte per element.
                    ' The axis is either stored ahead of the values or computed, depending on the
                    ' object's range correction mode.
                    Case 2
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' Mode 0 means the breakpoints are stored in the object's bytes. Modes
                            ' 1 to 3 compute equally spaced breakpoints instead. Any other mode
                            ' checks no axis and leaves bp1offset at 0.
                            Select Case .RangeCorrectionModeForEquiSpacedBP
                                Case 0
                                    ' Mode 0: the Bp1Count stored breakpoints sit at the start of
                                    ' the object, one array index each, whatever BytesSingolaVar
                                    ' is.
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        Dim valuechardouble As Double
                                        Dim valuechar As Byte

                                        ' The element index is the object's start byte plus the
                                        ' step, read from calibration 1's zero-based byte array.
                                        valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1)
                                        ' Breakpoints are scaled with row 3 and checked against
                                        ' object 2's row 3 limits.
                                        valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(3), .BytesSingolaVar, .Signed)
                                        If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                    Next
                                    'offset solo su bp!
                                    bp1offset = .Bp1Count

                                ' Mode 1 computes points without reading any bytes. The step is
                                ' row 3's span over one unsigned byte (raw 0 to raw 255) divided
                                ' by Bp1Count, and the first point is one step above raw 0. If row
                                ' 3 maps raw 0 to 0 and raw 255 to 255, then Bp1Count 4 gives a
                                ' step of 63.75 and points 63.75, 127.5, 191.25 and 255.
                                Case 1
                                    Dim dvalue1, dvalueFS, stepscalingForByte, dvaluestepped As Double
                                    dvalue1 = .riga(3).Scaling.BintoingDouble_X(CType(2, UInt64), .BytesSingolaVar, .Signed) - .riga(3).Scaling.BintoingDouble_X(CType(1, UInt64), .BytesSingolaVar, .Signed)
                                    ' dvalueFS is raw 255 scaled with the object's own width and
                                    ' sign; computed points above it are clamped down to it before
                                    ' they are checked.
                                    dvalueFS = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), .BytesSingolaVar, .Signed)
                                    ' This span is taken over a single unsigned byte, independent
                                    ' of the object's element width.
                                    stepscalingForByte = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), 1, False) - .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                    stepscalingForByte = stepscalingForByte / .Bp1Count
                                    dvaluestepped = .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False) + stepscalingForByte
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        If dvaluestepped > dvalueFS Then dvaluestepped = dvalueFS
                                        If dvaluestepped < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or dvaluestepped > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                        dvaluestepped = dvaluestepped + stepscalingForByte
                                    Next
                                    ' Computed breakpoints occupy no bytes, so the values begin at
                                    ' the object's first byte.
                                    bp1offset = 0


                                ' Mode 2 uses the same step as mode 1 but starts at raw 0. Under
                                ' the same 0-to-255 scaling, Bp1Count 4 gives points 0, 63.75,
                                ' 127.5 and 191.25, so the last point falls one step short of the
                                ' top.
                                Case 2
                                    Dim dvalue1, dvalueFS, stepscalingForByte, dvaluestepped As Double
                                    dvalue1 = .riga(3).Scaling.BintoingDouble_X(CType(2, UInt64), .BytesSingolaVar, .Signed) - .riga(3).Scaling.BintoingDouble_X(CType(1, UInt64), .BytesSingolaVar, .Signed)
                                    dvalueFS = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), .BytesSingolaVar, .Signed)
                                    stepscalingForByte = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), 1, False) - .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                    stepscalingForByte = stepscalingForByte / .Bp1Count
                                    ' The start is the scaled raw 0, with no step added, which is
                                    ' the only difference from mode 1.
                                    dvaluestepped = .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        If dvaluestepped > dvalueFS Then dvaluestepped = dvalueFS
                                        If dvaluestepped < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or dvaluestepped > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                        dvaluestepped = dvaluestepped + stepscalingForByte
                                    Next
                                    ' As in mode 1, no axis bytes are stored, so the values start
                                    ' at offset 0.
                                    bp1offset = 0

                                ' Mode 3 divides the span by Bp1Count - 1, so the points run from
                                ' raw 0 up to raw 255 inclusive. Under a 0-to-255 scaling,
                                ' Bp1Count 4 gives a step of 85 and points 0, 85, 170 and 255.
                                Case 3
                                    Dim dvalue1, dvalueFS, stepscalingForByte, dvaluestepped As Double
                                    dvalue1 = .riga(3).Scaling.BintoingDouble_X(CType(2, UInt64), .BytesSingolaVar, .Signed) - .riga(3).Scaling.BintoingDouble_X(CType(1, UInt64), .BytesSingolaVar, .Signed)
                                    dvalueFS = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), .BytesSingolaVar, .Signed)
                                    stepscalingForByte = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), 1, False) - .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                    ' With Bp1Count 1 the divisor is zero. Double division then
                                    ' gives infinity or NaN rather than an exception, and only the
                                    ' starting point is checked before the step is added.
                                    stepscalingForByte = stepscalingForByte / (.Bp1Count - 1)
                                    dvaluestepped = .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        If dvaluestepped > dvalueFS Then dvaluestepped = dvalueFS
                                        If dvaluestepped < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or dvaluestepped > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                        dvaluestepped = dvaluestepped + stepscalingForByte

                                    Next
                                    ' Computed axis again, so no byte offset precedes the values.
                                    bp1offset = 0
                            End Select


                            ' After the axis handling, Bp1Count curve values follow, one index
                            ' each, scaled with row 2. In mode 0 with Bp1Count 4 the axis uses
                            ' indexes 0 to 3 from the start and the values use 4 to 7. In modes 1
                            ' to 3 the values use 0 to 3.
                            For step1 As Integer = 0 To .Bp1Count - 1
                                Dim valuechardouble As Double
                                Dim valuechar As Byte

                                ' bp1offset skips the stored axis only in mode 0.
                                valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + bp1offset)
                                valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 72 stores only Bp1Count values, one index each, with no axis bytes, and
                    ' checks them against row 2.
                    Case 72
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step1 As Integer = 0 To .Bp1Count - 1
                                Dim valuechardouble As Double
                                Dim valuechar As Byte

                                ' With switchOffset at 0, the values are read from the object's
                                ' first byte onward.
                                valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + switchOffset)
                                valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 3 is a two-axis map with one index per element. The axes are either
                    ' stored ahead of the map or computed when the object is equispaced.
                    ' dataOffset ends up as the number of elements that come before the map cells.
                    Case 3
                        Dim valuechardouble As Double
                        Dim valuechar As Byte
                        Dim dataOffset As Integer

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' Stored axes: the first axis is Bp1Count elements checked with row 3,
                            ' followed by the second axis of Bp2Count elements checked with row 4.
                            If Not .Equispaziato Then
                                ' Without the ThreeD flag, the first axis starts directly at the
                                ' object's first byte.
                                If Not .ThreeD_type Then
                                    dataOffset = 0
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                        valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(3), .BytesSingolaVar, .Signed)
                                        If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                    Next
                                    ' The second axis begins right after the Bp1Count first-axis
                                    ' elements.
                                    dataOffset = dataOffset + .Bp1Count
                                    For step1 As Integer = 0 To .Bp2Count - 1
                                        valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                        ' Second-axis elements use row 4 on both the scaling and
                                        ' the limit side.
                                        valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(4), .BytesSingolaVar, .Signed)
                                        If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MaxEdit Then
                                            Return False
                                        End If
                                    Next
                                    ' dataOffset is now Bp1Count + Bp2Count, the index where the
                                    ' map cells begin.
                                    dataOffset = dataOffset + .Bp2Count
                                Else
                                    ' With the ThreeD flag, one leading element comes before both
                                    ' axes, so the axes shift by one index.
                                    dataOffset = 1
                                    valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte)
                                    ' The leading element is scaled with row 1 and checked against
                                    ' object 2's row 1 limits.
                                    valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(1), .BytesSingolaVar, .Signed)
                                    If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(1).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(1).MaxEdit Then
                                        Return False
                                    End If
                                    For step1 As Integer = 0 To .Bp1Count - 1
                                        valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                        valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(3), .BytesSingolaVar, .Signed)
                                        If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                            Return False
                                        End If
                                    Next
                                    ' The second axis starts after the leading element and the
                                    ' first axis, at 1 + Bp1Count.
                                    dataOffset = dataOffset + .Bp1Count
                                    For step1 As Integer = 0 To .Bp2Count - 1
                                        valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                        valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(4), .BytesSingolaVar, .Signed)
                                        If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MaxEdit Then
                                            Return False
                                        End If
                                    Next
                                    ' The map cells then begin at 1 + Bp1Count + Bp2Count.
                                    dataOffset = dataOffset + .Bp2Count
                                End If
                            Else
                                ' Equispaced maps store no axes, so the cells start at the
                                ' object's first byte. Both axes are computed as in tipo 2's mode
                                ' 3, from raw 0 to raw 255 of a single byte in Count - 1 steps.
                                dataOffset = 0
                                Dim dvalue1, dvalueFS, stepscalingForByte, dvaluestepped As Double
                                dvalue1 = .riga(3).Scaling.BintoingDouble_X(CType(2, UInt64), .BytesSingolaVar, .Signed) - .riga(3).Scaling.BintoingDouble_X(CType(1, UInt64), .BytesSingolaVar, .Signed)
                                ' The first axis's ceiling is raw 255 scaled by row 3 with the
                                ' object's width and sign.
                                dvalueFS = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), .BytesSingolaVar, .Signed)
                                stepscalingForByte = .riga(3).Scaling.BintoingDouble_X(CType(255, UInt64), 1, False) - .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                ' With Bp1Count points, there are Bp1Count - 1 equal intervals
                                ' between raw 0 and raw 255.
                                stepscalingForByte = stepscalingForByte / (.Bp1Count - 1)
                                dvaluestepped = .riga(3).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                ' Each computed first-axis point is clamped, then checked against
                                ' object 2's row 3 limits.
                                For step1 As Integer = 0 To .Bp1Count - 1
                                    If dvaluestepped > dvalueFS Then dvaluestepped = dvalueFS
                                    If dvaluestepped < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or dvaluestepped > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                        Return False
                                    End If
                                    dvaluestepped = dvaluestepped + stepscalingForByte
                                Next

                                ' The second axis repeats the computation with row 4, dividing by
                                ' Bp2Count - 1 and checking against object 2's row 4 limits.
                                dvalue1 = .riga(4).Scaling.BintoingDouble_X(CType(2, UInt64), .BytesSingolaVar, .Signed) - .riga(4).Scaling.BintoingDouble_X(CType(1, UInt64), .BytesSingolaVar, .Signed)
                                dvalueFS = .riga(4).Scaling.BintoingDouble_X(CType(255, UInt64), .BytesSingolaVar, .Signed)
                                stepscalingForByte = .riga(4).Scaling.BintoingDouble_X(CType(255, UInt64), 1, False) - .riga(4).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                stepscalingForByte = stepscalingForByte / (.Bp2Count - 1)
                                dvaluestepped = .riga(4).Scaling.BintoingDouble_X(CType(0, UInt64), 1, False)
                                For step1 As Integer = 0 To .Bp2Count - 1
                                    If dvaluestepped > dvalueFS Then dvaluestepped = dvalueFS
                                    If dvaluestepped < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MinEdit Or dvaluestepped > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MaxEdit Then
                                        Return False
                                    End If
                                    dvaluestepped = dvaluestepped + stepscalingForByte
                                Next
                            End If

                            ' Map cells are stored row by row, with Bp1Count cells per row and
                            ' Bp2Count rows, one index per cell, and each is checked against row
                            ' 2. For Bp1Count 3 and Bp2Count 2 with stored axes and no ThreeD
                            ' flag, dataOffset is 5. Cell (step1 2, step2 2) then lands at start +
                            ' 5 + 3 + 1 = start + 9, and the last cell at start + 10.
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    ' xcalx is an absolute index into calibration 1's byte array:
                                    ' the object start plus the skipped axis elements.
                                    xcalx = .byte_inizio.QByte + dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)

                                    valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(xcalx)
                                    valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If

                                Next
                            Next
                        End With


                    ' tipo 73 is a map with no axis bytes: Bp2Count rows of Bp1Count cells
                    ' starting at the object's first byte, one index each, checked with row 2.
                    Case 73
                        Dim dataOffset As Integer = 0
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim valuechardouble As Double
                                    Dim valuechar As Byte
                                    Dim xcalx As Integer
                                    ' dataOffset stays 0, so cell (step1, step2) sits at start +
                                    ' (step2 - 1) * Bp1Count + (step1 - 1).
                                    xcalx = .byte_inizio.QByte + dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(xcalx)
                                    valuechardouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)

                                    If valuechardouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuechardouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If

                                Next
                            Next
                        End With


                    ' tipo 4 is a curve with a stored axis read through the grid module's reader
                    ' with a fixed two-byte stride. lowByteFirst is passed without being set in
                    ' this method.
                    Case 4
                        Dim valueRaw As UInt64
                        Dim valuedouble As Double
                        Dim axisCount As Integer
                        Dim lowByteFirst As Boolean

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' Axis element step1 sits at byte start + step1 * 2; the stride is
                                ' 2 whatever BytesSingolaVar is. The reader puts the raw element
                                ' into valueRaw, and row 3 scales it.
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + step1 * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            ' The values follow the Bp1Count axis elements, so their element index
                            ' is shifted by the axis length.
                            axisCount = .Bp1Count
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' Value element step1 sits at byte start + (step1 + Bp1Count) * 2.
                                ' With Bp1Count 4 the axis takes bytes 0 to 7 from the start and
                                ' the values take bytes 8, 10, 12 and 14.
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + axisCount) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 74 stores only Bp1Count two-byte values, starting at the object's first
                    ' byte, checked with row 2.
                    Case 74
                        Dim valueRaw As UInt64
                        Dim valuedouble As Double
                        Dim dataOffset As Integer
                        Dim lowByteFirst As Boolean

                        dataOffset = 0
                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step1 As Integer = 0 To .Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + dataOffset) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 5 is a two-axis map read through the grid module's reader with a
                    ' two-byte stride. It may have a leading element, then the first axis, then
                    ' the second axis, then the cells. dataOffset counts elements, not bytes.
                    Case 5
                        Dim valueRaw As UInt64
                        Dim valuedouble As Double
                        Dim dataOffset As Integer
                        Dim lowByteFirst As Boolean

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            ' With the ThreeD flag, the leading element is read at the object's
                            ' first byte and checked against row 1. Every later element then
                            ' shifts by one.
                            If .ThreeD_type Then
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(1), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(1).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(1).MaxEdit Then
                                    Return False
                                End If
                                dataOffset = 1
                            End If
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' The first axis runs from element dataOffset upward, at byte
                                ' start + element * 2, and is scaled with row 3.
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + dataOffset) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            ' The second axis starts right after the first, and its Bp2Count
                            ' elements are checked with row 4.
                            dataOffset = dataOffset + .Bp1Count
                            For step1 As Integer = 0 To .Bp2Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + dataOffset) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(4), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MaxEdit Then
                                    Return False
                                End If
                            Next
                            ' dataOffset now counts every element before the cells: the optional
                            ' leading element plus both axes.
                            dataOffset = dataOffset + .Bp2Count
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    ' Here xcalx is an element index relative to the object, not
                                    ' an absolute byte. It is turned into a byte position by start
                                    ' + xcalx * 2 below. With the ThreeD flag, Bp1Count 2 and
                                    ' Bp2Count 2, dataOffset is 5, so the cells are elements 5 to
                                    ' 8 at byte offsets 10 to 16.
                                    xcalx = dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + xcalx * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With


                    ' tipo 75 is a map with no axes: Bp2Count rows of Bp1Count two-byte cells from
                    ' the object's first byte, checked with row 2.
                    Case 75
                        Dim valueRaw As UInt64
                        Dim valuedouble As Double
                        Dim dataOffset As Integer = 0
                        Dim lowByteFirst As Boolean

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    xcalx = dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + xcalx * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With


                    ' tipo 7 is the one-index-per-element form of a curve with a stored axis.
                    ' Bp1Count breakpoints are checked with row 3, and the same number of values
                    ' follow, checked with row 2.
                    Case 7
                        Dim valuedouble As Double
                        Dim valueRaw As UInt64
                        Dim axisCount As Integer

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' Each element is the raw array byte at the object's start plus
                                ' the step, widened into a UInt64 for the scaler.
                                valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            axisCount = .Bp1Count
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' The values start Bp1Count indexes after the object's start,
                                ' right after the axis.
                                valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + axisCount)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 8 is a two-axis map with one index per element, laid out as first axis,
                    ' second axis, then cells. It has no leading element and no computed-axis
                    ' form.
                    Case 8
                        Dim valuedouble As Double
                        Dim valueRaw As UInt64
                        Dim dataOffset As Integer

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To .Bp1Count - 1
                                valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            ' The second axis starts right after the Bp1Count first-axis elements
                            ' and is checked with row 4.
                            dataOffset = dataOffset + .Bp1Count
                            For step1 As Integer = 0 To .Bp2Count - 1
                                valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(4), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(4).MaxEdit Then
                                    Return False
                                End If
                            Next
                            ' Cells start after Bp1Count + Bp2Count axis elements.
                            dataOffset = dataOffset + .Bp2Count
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    ' Cells are row-major, with Bp1Count per row, and each is
                                    ' checked against row 2.
                                    xcalx = .byte_inizio.QByte + dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(xcalx)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With


                    ' tipo 60 is a stand-alone breakpoint axis of Bp1Count one-byte elements,
                    ' checked against row 3 only.
                    Case 60
                        Dim valuedouble As Double
                        Dim valueRaw As UInt64
                        Dim dataOffset As Integer

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To .Bp1Count - 1
                                valueRaw = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 61 is a stand-alone breakpoint axis read through the grid module's
                    ' reader with a two-byte stride and checked against row 3.
                    Case 61
                        Dim valuedouble As Double
                        Dim valueRaw As UInt64
                        Dim dataOffset As Integer
                        Dim lowByteFirst As Boolean

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To .Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + dataOffset) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(3), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 62 is a curve whose axis lives in another object of the same
                    ' calibration. That shared axis is checked first, then the curve's own
                    ' one-index values.
                    Case 62
                        Dim valuedouble As Double
                        Dim valuechar As UInt64
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim lowByteFirst As Boolean

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' The shared axis is looked up in calibration 1 through object 1's
                            ' Bp1SharedAxes_Index.
                            Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                            ' The axis limits come from the shared axis object of calibration 2,
                            ' found through object 2's own index, not from object 2 itself.
                            Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)
                            dataOffset = 0
                            ' The shared axis uses its own count, element width as stride, row 3
                            ' scaling and sign, all read from the axis object rather than the
                            ' curve.
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            ' The curve stores only its values, one index each from its first
                            ' byte, and they are checked against object 2's row 2 limits.
                            For step1 As Integer = 0 To .Bp1Count - 1
                                valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 63 is a map whose two axes both live in other objects of calibration 1.
                    ' Each shared axis is checked against its counterpart in calibration 2, then
                    ' the map's one-index cells are checked.
                    Case 63
                        Dim valuedouble As Double
                        Dim valuechar As UInt64
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim valueAxis2 As UInt64
                        Dim lowByteFirst As Boolean
                        ' Both axes are resolved through object 1's shared axis indexes, and both
                        ' limit objects through object 2's.
                        Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                        Dim axis2 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp2SharedAxes_Index)
                        Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)
                        Dim axis2Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp2SharedAxes_Index)

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            ' The second shared axis is iterated by its own Bp1Count, since each
                            ' axis object holds its length in that field.
                            For step1 As Integer = 0 To axis2.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis2, axis2.byte_inizio.QByte + step1 * axis2.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis2, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis2, axis2.riga(3), axis2.BytesSingolaVar, axis2.Signed)
                                If valuedouble < axis2Limits.riga(3).MinEdit Or valuedouble > axis2Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            ' The map holds only its cells: Bp2Count rows of Bp1Count, one index
                            ' each, starting at the object's first byte, checked with row 2.
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    xcalx = .byte_inizio.QByte + dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(xcalx)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With


                    ' tipo 64 is a curve with a shared axis whose own values are read through the
                    ' grid module's reader with a two-byte stride.
                    Case 64
                        Dim valuedouble As Double
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim valueRaw As UInt64
                        Dim lowByteFirst As Boolean
                        Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                        Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                ' The axis elements are read with the axis object's width as
                                ' stride and checked against the counterpart axis's row 3 limits.
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            For step1 As Integer = 0 To .Bp1Count - 1
                                ' With dataOffset 0, value step1 sits at byte start + step1 * 2,
                                ' because the axis occupies no bytes of this object.
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + (step1 + dataOffset) * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 65 is a map with two shared axes whose own cells are two-byte elements
                    ' read through the grid module's reader.
                    Case 65
                        Dim valuedouble As Double
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim valueAxis2 As UInt64
                        Dim valueRaw As UInt64
                        Dim lowByteFirst As Boolean
                        Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                        Dim axis2 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp2SharedAxes_Index)
                        Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)
                        Dim axis2Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp2SharedAxes_Index)

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            ' The second axis is read from its own object with its own stride,
                            ' scaling and sign, and checked against calibration 2's second shared
                            ' axis.
                            For step1 As Integer = 0 To axis2.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis2, axis2.byte_inizio.QByte + step1 * axis2.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis2, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis2, axis2.riga(3), axis2.BytesSingolaVar, axis2.Signed)
                                If valuedouble < axis2Limits.riga(3).MinEdit Or valuedouble > axis2Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    ' xcalx is the cell's element index relative to the object.
                                    ' With Bp1Count 3, cell (step1 2, step2 2) is element 4, at
                                    ' byte start + 8.
                                    xcalx = dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    CalibrationGridModule.ReadValueFromBytes(IdTabella1, ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1), .byte_inizio.QByte + xcalx * 2, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueRaw, lowByteFirst)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valueRaw, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With


                    ' tipo 67 runs the same checks as tipo 62: the shared axis against its
                    ' counterpart's row 3 limits, then one-index curve values against row 2.
                    Case 67
                        Dim valuedouble As Double
                        Dim valuechar As UInt64
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim lowByteFirst As Boolean
                        Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                        Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            ' The loop runs over the shared axis's own Bp1Count, not the curve's.
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            For step1 As Integer = 0 To .Bp1Count - 1
                                valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(.byte_inizio.QByte + step1 + dataOffset)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                    Return False
                                End If
                            Next
                        End With


                    ' tipo 68 runs the same checks as tipo 63: two shared axes against their
                    ' counterparts' row 3 limits, then one-index map cells against row 2.
                    Case 68
                        Dim valuedouble As Double
                        Dim valuechar As UInt64
                        Dim dataOffset As Integer
                        Dim valueAxis1 As UInt64
                        Dim valueAxis2 As UInt64
                        Dim lowByteFirst As Boolean
                        Dim axis1 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp1SharedAxes_Index)
                        Dim axis2 As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1).Bp2SharedAxes_Index)
                        Dim axis1Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp1SharedAxes_Index)
                        Dim axis2Limits As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).Bp2SharedAxes_Index)

                        With ApplicationState.Calibrations(IdTabella1).OGGETTI_ARRAY(BASEOGG1)
                            dataOffset = 0
                            For step1 As Integer = 0 To axis1.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis1, axis1.byte_inizio.QByte + step1 * axis1.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis1, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis1, axis1.riga(3), axis1.BytesSingolaVar, axis1.Signed)
                                If valuedouble < axis1Limits.riga(3).MinEdit Or valuedouble > axis1Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            For step1 As Integer = 0 To axis2.Bp1Count - 1
                                CalibrationGridModule.ReadValueFromBytes(IdTabella1, axis2, axis2.byte_inizio.QByte + step1 * axis2.BytesSingolaVar, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(IdTabella1).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valueAxis2, lowByteFirst)
                                valuedouble = CalibrationGridModule.ScaleRawValue(valueAxis2, axis2.riga(3), axis2.BytesSingolaVar, axis2.Signed)
                                If valuedouble < axis2Limits.riga(3).MinEdit Or valuedouble > axis2Limits.riga(3).MaxEdit Then
                                    Return False
                                End If
                            Next
                            dataOffset = 0
                            ' The cells start at the object's first byte because both axes are
                            ' stored elsewhere.
                            For step2 As Integer = 1 To .Bp2Count
                                For step1 As Integer = 1 To .Bp1Count
                                    Dim xcalx As Integer
                                    xcalx = .byte_inizio.QByte + dataOffset
                                    xcalx = xcalx + (step2 - 1) * .Bp1Count
                                    xcalx = xcalx + (step1 - 1)
                                    valuechar = ApplicationState.Calibrations(IdTabella1).Calibration_0based_Array(xcalx)
                                    valuedouble = CalibrationGridModule.ScaleRawValue(valuechar, .riga(2), .BytesSingolaVar, .Signed)
                                    If valuedouble < ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MinEdit Or valuedouble > ApplicationState.Calibrations(IdTabella2).OGGETTI_ARRAY(BASEOGG2).riga(2).MaxEdit Then
                                        Return False
                                    End If
                                Next
                            Next
                        End With

                End Select

            End If

            ' This point is reached when the encodings were identical, when object 1's tipo has no
            ' range check, or when every checked value fell within object 2's limits.
            Return True

        End Function


    End Module
End Namespace
