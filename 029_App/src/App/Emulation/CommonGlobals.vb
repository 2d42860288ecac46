' Decodes calibration values for the current ASAP3 device from a raw byte buffer, derives editing
' limits and linear scalings for calibration rows, reads single bytes over CAN, and reads the
' authorization flags. The byte readers feed ComputeCalibrationValue, which stores each decoded
' value in limitiCalcolati under the object's tipo. UpdateRowScaling later reads that table to
' build each row's MinEdit, MaxEdit and ScaleConverter, so the objects a row refers to must be
' computed first. Every routine works through the shared CurrentDevice and the first server node's
' communication object, so both must be set up before any call.
Imports GallaNor
Imports LandaVik
Imports Asap3App

Namespace App.Emulation

    Partial Module CalibrationLoader

        ''' <summary>
        ''' Device whose Calibration sets every routine in this module reads and writes; it must be
        ''' assigned before any call.
        ''' </summary>
        Public CurrentDevice As Asap3ClassLibrary.Asap3Device

#Region " Tipi dichiarati pubblici "

        ''' <summary>
        ''' Copies one variable's bytes from buffer into output, starting at
        ''' descriptor.byte_inizio.QByte, and marks the descriptor as read. It returns False and
        ''' leaves GiaLetto unchanged if a byte read fails.
        ''' </summary>
        Public Function ReadDescriptorBytes(ByVal buffer As Byte(), ByRef descriptor As OggettoDescrittoreClassFromDatabase, ByRef output As Byte(), ByVal deviceId As String) As Boolean
            Dim success As Boolean
            Dim lowByte As Integer
            Dim highByte As Integer
            Dim readOk As Boolean
            Dim startIndex As Integer
            Dim offset As Integer
            Dim endIndex As Integer
            Dim stepValue As Integer
            Dim index As Integer
            Dim byteValue As Short
            ' For tipo 9 the value is a bit field, so output(0) receives only the extracted bits,
            ' not whole bytes.
            If descriptor.tipo = 9 Then
                lowByte = ReadByteAt(descriptor.byte_inizio.QByte, readOk, buffer)
                If readOk = False Then success = False : GoTo jmp
                ' The field crosses into the next byte when start bit plus bit length exceeds 8.
                ' For example, start bit 6 with length 4 gives 10, so the following byte is read
                ' as the high part.
                If descriptor.byte_inizio.QBit + descriptor.lunghezza_in_bytes.QBit > 8 Then
                    highByte = ReadByteAt(descriptor.byte_inizio.QByte + 1, readOk, buffer)
                    If readOk = False Then success = False : GoTo jmp
                Else
                    highByte = 0
                End If
                output(0) = MathModule.Valore_dei_bit_integer(lowByte, highByte, descriptor.byte_inizio.QBit, descriptor.byte_inizio.QBit + (descriptor.lunghezza_in_bytes.QBit - 1), Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceId).LSBMSB)
            Else
                ' A result of 1 copies a single byte into output(0). Any other result copies
                ' BytesSingolaVar bytes.
                Select Case MathModule.LimitaIntegerA(4, descriptor.BytesSingolaVar)
                    Case 1

                        ' resetto per fare 1 ciclo solo
                        stepValue = 1
                        startIndex = 0
                        endIndex = 0

                    Case Else


                        ' The device's LSBMSB flag sets the order. When it is True, buffer bytes
                        ' fill output from index 0 upward. When it is False, they fill it from the
                        ' last index down.
                        If Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceId).LSBMSB Then
                            startIndex = 0
                            endIndex = descriptor.BytesSingolaVar - 1
                            stepValue = 1
                        Else
                            startIndex = descriptor.BytesSingolaVar - 1
                            endIndex = 0
                            stepValue = -1
                        End If

                End Select

                ' Clearing first leaves zeros in any output slots the loop does not reach.
                Array.Clear(output, 0, output.Length)
                offset = -1
                ' offset counts 0, 1, 2... so the bytes are always read forward from QByte, and
                ' only the target index moves. With two bytes and LSBMSB False, buffer(QByte) goes
                ' to output(1) and buffer(QByte+1) goes to output(0).
                For index = startIndex To endIndex Step stepValue
                    offset = CShort(offset + 1)
                    byteValue = ReadByteAt(descriptor.byte_inizio.QByte + offset, readOk, buffer)
                    If readOk = False Then success = False : GoTo jmp
                    output(index) = CByte(byteValue)
                Next index
            End If
            ' GiaLetto is set only after every byte has been copied.
            descriptor.GiaLetto = True
            success = True
jmp:        ReadDescriptorBytes = success
        End Function

        ''' <summary>
        ''' Reads two adjacent values that start at byte_inizio.QByte + baseOffset, the first into
        ''' firstBytes and the second into secondBytes. Both arrays must have at least two elements
        ''' when BytesSingolaVar is 2.
        ''' </summary>
        Public Function ReadDescriptorPair(ByRef descriptor As OggettoDescrittoreClassFromDatabase, ByRef firstBytes As Byte(), ByRef secondBytes As Byte(), ByVal deviceId As String, ByVal baseOffset As Long, ByRef buffer As Byte()) As Boolean
            Dim success As Boolean = False
            Dim counter As Integer
            Dim firstStart As Integer
            Dim secondStart As Integer
            Dim firstEnd As Integer
            Dim secondEnd As Integer
            Dim stepValue As Integer
            Dim index As Integer
            Dim byteValue As Short
            Dim readOk As Boolean
            Dim secondOffset As Integer

            ' At width 2 the second value starts two bytes after the first. Each value's two bytes
            ' are stored in forward or reverse order according to the device's LSBMSB flag.
            If descriptor.BytesSingolaVar = 2 Then
                secondOffset = 2
                ' Example with QByte 10 and baseOffset 0: LSBMSB True puts buffer(10) and
                ' buffer(11) into firstBytes(0) and firstBytes(1). LSBMSB False puts buffer(10)
                ' into firstBytes(1) and buffer(11) into firstBytes(0). Bytes 12 and 13 fill
                ' secondBytes the same way.
                If Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceId).LSBMSB Then
                    firstStart = 0 : firstEnd = 1
                    secondStart = 0 : secondEnd = 1 : stepValue = 1
                Else
                    firstStart = 1 : firstEnd = 0
                    secondStart = 1 : secondEnd = 0 : stepValue = -1
                End If
            Else
                ' At any other width, the first value's byte goes to firstBytes(0) and the second
                ' value's byte goes to secondBytes(0).
                secondOffset = 1
                stepValue = 1
                firstStart = 0 : firstEnd = 0
                secondStart = 0 : secondEnd = 0
            End If

            ' Unfilled slots stay zero, which ComputeCalibrationValue relies on when it always
            ' combines indexes 0 and 1.
            Array.Clear(firstBytes, 0, firstBytes.Length)
            counter = -1
            For index = firstStart To firstEnd Step stepValue
                counter = counter + 1
                byteValue = ReadByteAt(descriptor.byte_inizio.QByte + counter + baseOffset, readOk, buffer)
                ' On failure the function returns False with firstBytes possibly filled only in
                ' part and GiaLetto unchanged.
                If readOk = False Then GoTo jmp
                firstBytes(index) = CByte(byteValue)
            Next index

            Array.Clear(secondBytes, 0, secondBytes.Length)
            counter = -1
            For index = secondStart To secondEnd Step stepValue
                counter = counter + 1
                ' secondOffset shifts this read past the first value, by 2 bytes at width 2 or by
                ' 1 byte otherwise.
                byteValue = ReadByteAt(descriptor.byte_inizio.QByte + counter + secondOffset + baseOffset, readOk, buffer)
                If readOk = False Then GoTo jmp
                secondBytes(index) = CByte(byteValue)
            Next index

            descriptor.GiaLetto = True

            success = True
jmp:        ReadDescriptorPair = success
            Exit Function

        End Function

        ''' <summary>
        ''' Returns buffer(position) and sets found to True. A position beyond the last index
        ''' enlarges the caller's array, since buffer is ByRef, and returns the new zero byte.
        ''' </summary>
        Public Function ReadByteAt(ByVal position As Long, ByRef found As Boolean, ByRef buffer As Byte()) As Byte
            If position <= UBound(buffer, 1) Then
                ReadByteAt = buffer(CInt(position))
                found = True
            Else
                ' ReDim Preserve keeps the existing bytes and makes position the new last index.
                ' Every later call that reaches past the old end therefore reads zeros.
                ReDim Preserve buffer(CInt(position))
                ReadByteAt = buffer(CInt(position))
                found = True
            End If
        End Function

        ''' <summary>
        ''' Reads one byte at address from the device over CAN. Without a server connection, or when
        ''' the read does not return 1, value is 0 and the result is False.
        ''' </summary>
        Public Function ReadCanByte(ByVal deviceId As String, ByVal address As ULong, ByRef value As Byte) As Boolean
            Dim success As Boolean
            Dim data As Byte()
            Dim readFlag As Boolean
            If Asap3MainModule.IsServerConnected = False Then
                value = 0
                success = False
            Else

                ReDim data(-1)
                If Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(Asap3MainModule.IsServerConnected, deviceId, address, 1, data, readFlag) = 1 Then
                    ' The byte is taken from index 1 of the array that the CAN call fills.
                    value = data(1)
                    success = True
                Else
                    value = 0
                    success = False
                End If
            End If
            ReadCanByte = success
        End Function

        ''' <summary>
        ''' Recomputes MinEdit, MaxEdit and Scaling for one row of a calibration object. changed
        ''' reports whether any of them differ from the values before the call. It returns False,
        ''' with no change made, when the row has no related index or when a formula placeholder
        ''' cannot be filled.
        ''' </summary>
        Public Function UpdateRowScaling(ByVal setIndex As Integer, ByVal objectIndex As Integer, ByVal rowIndex As Integer, ByVal values As Dictionary(Of String, CalibrationValueStructureAndContent), Optional ByRef changed As Boolean = False) As Boolean

            changed = False
            Dim result As Boolean = False
            Dim descriptor As OggettoDescrittoreClassFromDatabase
            Dim relatedIndex As Integer
            Dim originalRow As RigaClassFromDatabase
            Dim evalResult As Object
            descriptor = CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex)

            ' The clone keeps the row's old scaling and limits for the comparison that sets
            ' changed at the end.
            originalRow = descriptor.riga(rowIndex).Clone

            relatedIndex = CShort(descriptor.riga(rowIndex).indice_correlato)

            ' indice_correlato selects the source of the limits. 0 means none, -1 means the row's
            ' own formula, and any other value is the index of an object in OGGETTI_ARRAY whose
            ' computed value gives the upper limit, with the next object giving the lower one.
            Select Case relatedIndex
                Case 0
                    GoTo jmp

                Case -1

                    Dim formula As String
                    formula = descriptor.riga(rowIndex).dtbFormula
                    Dim endPos As Integer
                    Dim startPos As Integer
                    startPos = 0
                    endPos = 0
                    ' Each pass replaces every occurrence of one {name} with values(name).Value.
                    ' The loop ends when no "{" is followed by a "}".
                    Do While InStr(formula, "{") > 0 And InStr(formula, "}") > InStr(formula, "{")
                        Dim placeholder As String = ""
                        StringModule.EstrapolaStringaFraDelimitatori(1, formula, "{", "}", placeholder, startPos, endPos, StringComparison.Ordinal)

                        ' With no dictionary, or with a name missing from it, the function exits
                        ' through jmp and returns False; Scaling, MinEdit and MaxEdit stay as they
                        ' were.
                        If values Is Nothing Then GoTo jmp

                        If values.ContainsKey(placeholder) = True Then
                            formula = Replace(formula, "{" & placeholder & "}", values(placeholder).Value)
                        Else
                            GoTo jmp
                        End If

                    Loop

                    Dim minValue As Double
                    Dim maxValue As Double
                    minValue = 0
                    maxValue = 0

                    Dim maxInteger As ULong
                    ' maxInteger is the largest raw value for the variable's byte width. The
                    ' formula is evaluated at raw 0 and at this value to find the limits.
                    maxInteger = MathModule.MAXINTERO(descriptor.BytesSingolaVar)

                    'se c'è descrittore, allora dobbiamo per forza calcolare
                    'i limiti e assegnarli
                    Dim lowerInput As Double
                    Dim upperInput As Double
                    Dim lowerFormula As String
                    Dim upperFormula As String
                    Dim evalMessages As List(Of String)
                    lowerInput = 0
                    upperInput = maxInteger
                    ' #B stands for the raw value in the formula. Only those two endpoints are
                    ' evaluated.
                    lowerFormula = Replace(formula, "#B", CStr(lowerInput).Trim)
                    upperFormula = Replace(formula, "#B", CStr(upperInput).Trim)

                    evalMessages = New List(Of String)
                    evalResult = GetActiveEvaluator().Eval(lowerFormula, evalMessages)
                    Try

                        ' If the evaluator's result cannot be turned into a number, the exception
                        ' is only logged and the limit stays 0.
                        minValue = Val(evalResult)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                    evalMessages = New List(Of String)
                    evalResult = GetActiveEvaluator().Eval(upperFormula, evalMessages)
                    Try
                        maxValue = Val(evalResult)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                    ' The swap keeps MinEdit at or below MaxEdit when the formula decreases as the
                    ' raw value grows.
                    If maxValue < minValue Then
                        MathModule.Swap(maxValue, minValue)
                    End If

                    descriptor.riga(rowIndex).MaxEdit = maxValue
                    descriptor.riga(rowIndex).MinEdit = minValue

                    ' The factor spreads the range over 255 raw steps, offset by the minimum. For
                    ' example, limits of 10 and 520 give a factor of 2 and an offset of 10.
                    descriptor.riga(rowIndex).Scaling = New ScaleConverter((maxValue - minValue) / ((255 - 0)), minValue, 0, 1, 1, 0, 1, 0, 0, 0, 0)


                Case Else
                    If descriptor.riga(rowIndex).Tipo_di_aggancio_al_limite = 1 Then
                        ' In mode 1 the range runs from 0 up to the difference between the related
                        ' object's value and the next object's value.
                        descriptor.riga(rowIndex).MaxEdit = CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex).tipo) - CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex + 1).tipo)
                        descriptor.riga(rowIndex).MinEdit = 0
                    ElseIf descriptor.riga(rowIndex).Tipo_di_aggancio_al_limite = 2 Then
                        ' In mode 2 the range is centred on zero, half the difference on each
                        ' side. With values 1000 and 200 it becomes -400 to 400.
                        descriptor.riga(rowIndex).MaxEdit = (CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex).tipo) - CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex + 1).tipo)) / 2
                        descriptor.riga(rowIndex).MinEdit = -descriptor.riga(rowIndex).MaxEdit
                    Else
                        descriptor.riga(rowIndex).MaxEdit = CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex).tipo)
                        descriptor.riga(rowIndex).MinEdit = CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex + 1).tipo)
                    End If

                    Dim scaleFactor As Double
                    Dim scaleOffset As Double

                    ' The factor spreads the difference over 256 raw steps. For example, 1000 and
                    ' 200 give 800 / 256 = 3.125.
                    scaleFactor = (CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex).tipo) - CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex + 1).tipo)) / (2 ^ 8)

                    scaleOffset = 0
                    If descriptor.riga(rowIndex).Tipo_di_aggancio_al_limite = 1 Then
                        scaleOffset = 0
                    ElseIf descriptor.riga(rowIndex).Tipo_di_aggancio_al_limite = 2 Then
                        ' In mode 2 the offset is minus half the span, so raw value 128 maps to 0.
                        ' With a factor of 3.125 the offset is -400.
                        scaleOffset = -(scaleFactor * 2 ^ (8 - 1))
                    Else
                        ' In any mode other than 1 or 2, raw 0 maps to the lower object's value.
                        scaleOffset = CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(relatedIndex + 1).tipo)
                    End If


                    Dim rawOffset As Double
                    Dim rawFactor As Double

                    rawOffset = 0
                    rawFactor = 1
                    descriptor.riga(rowIndex).Scaling = New ScaleConverter(scaleFactor, scaleOffset, rawOffset, rawFactor, 1, 0, 1, 0, 0, 0, 0)




            End Select

            ' Or does not short-circuit, so all three comparisons always run. Any one difference
            ' sets changed to True.
            changed = Not originalRow.Scaling.IsEqual(descriptor.riga(rowIndex).Scaling) Or Not originalRow.MinEdit = descriptor.riga(rowIndex).MinEdit Or
                Not originalRow.MaxEdit = descriptor.riga(rowIndex).MaxEdit

            descriptor = Nothing
            result = True
jmp:        UpdateRowScaling = result
            Exit Function

        End Function


        ''' <summary>
        ''' Decodes one calibration object from buffer according to its tipo and stores the result
        ''' in limitiCalcolati at the index given by that tipo. A tipo with no matching case returns
        ''' False and stores nothing.
        ''' </summary>
        Public Function ComputeCalibrationValue(ByVal setIndex As Integer, ByVal objectIndex As Integer, ByVal deviceId As String, ByRef buffer As Byte()) As Boolean
            Dim result As Double
            ' These are four-byte arrays, but only indexes 0 and 1 are ever filled and read.
            Dim firstBytes As Byte() = New Byte(3) {}
            Dim secondBytes As Byte() = New Byte(3) {}
            Dim firstValue As Double
            Dim secondValue As Double
            Dim baseValue As Double
            Dim countValue As Double
            Dim divider As Double
            Dim signLimit As ULong
            Select Case CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).tipo
                Case 22
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    ' Index 1 is the high byte and index 0 the low byte. When the width is not 2,
                    ' only index 0 is filled, so the value equals that single byte.
                    firstValue = CDbl(CDbl(firstBytes(1)) * 256 + CDbl(firstBytes(0)))
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))
                    baseValue = firstValue
                    countValue = secondValue
                    ' A base of zero means no data, and the result is 0.
                    If baseValue = 0 Then
                        result = 0
                    Else
                        divider = CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(4).ZN2
                        ' A ZN2 of 0 is treated as 1.
                        If divider = 0 Then divider = 1
                        ' Example with count 100, base 1500, ZN1 0 and ZN2 1: 15000000 * 100 /
                        ' 1500 = 1000000.
                        result = 15000000 * countValue / (baseValue * 2 ^ CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(4).ZN1)) / divider
                    End If
                Case 12
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    firstValue = CDbl(CDbl(firstBytes(1)) * 256 + CDbl(firstBytes(0)))
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))
                    baseValue = firstValue
                    countValue = secondValue
                    If baseValue = 0 Then
                        result = 0
                    Else
                        divider = CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(4).ZN2
                        If divider = 0 Then divider = 1
                        result = 15000000 * countValue / (baseValue * 2 ^ CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(4).ZN1)) / divider

                        ' For tipo 12 the same quotient is computed and then a second term,
                        ' 3840000000 / (base * 2^ZN1) / divider, is added to it.
                        result = 3840000000 / (baseValue * 2 ^ CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(4).ZN1)) / divider + result
                    End If
                Case 13
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    firstValue = CDbl(CDbl(firstBytes(1)) * 256 + CDbl(firstBytes(0)))
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))
                    baseValue = firstValue
                    countValue = secondValue
                    ' The first value is weighted by 256. For example, 2 and 5 give 517.
                    result = baseValue * 256 + countValue
                Case 23
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    ' Only the second value is used. The first is read but ignored.
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))
                    countValue = secondValue
                    result = countValue
                Case 14, 15, 16, 17, 18, 19, 20
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    firstValue = CDbl(CDbl(firstBytes(1)) * 256 + CDbl(firstBytes(0)))
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))

                    ' Row 3's XD1 sets the sign of the second value. 0 forces it negative, 1
                    ' forces it positive, and 2 passes it to the two's-complement conversion with
                    ' a limit of 65535. Any other value leaves it unchanged.
                    Select Case CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(3).XD1)
                        Case 0 : secondValue = -Math.Abs(secondValue)
                        Case 1 : secondValue = Math.Abs(secondValue)
                        Case 2 : signLimit = 65535 : MathModule.CONV_COMP2_Limite_con_segno(secondValue, signLimit)
                    End Select

                    ' XD2 is the number of decimal places. For example, first 1000, second 250 and
                    ' XD1 0 give (1000 - 250) / 10^1 = 75.
                    result = (firstValue + secondValue) / 10 ^ CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(3).XD2)

                Case 24, 25, 26, 27, 28, 29, 30
                    If ReadDescriptorPair(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex), firstBytes, secondBytes, deviceId, 0, buffer) = False Then ComputeCalibrationValue = False : Exit Function
                    secondValue = CDbl(CDbl(secondBytes(1)) * 256 + CDbl(secondBytes(0)))

                    Select Case CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(3).XD1)
                        Case 0 : secondValue = -Math.Abs(secondValue)
                        Case 1 : secondValue = Math.Abs(secondValue)
                        Case 2 : signLimit = 65535 : MathModule.CONV_COMP2_Limite_con_segno(secondValue, signLimit)
                    End Select

                    result = secondValue / 10 ^ CDbl(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).riga(3).XD2)
                Case Else
                    ComputeCalibrationValue = False
                    Exit Function
            End Select

            ' One slot exists per tipo, so a second object with the same tipo overwrites the first
            ' object's value.
            CurrentDevice.Calibration(setIndex).limitiCalcolati(CurrentDevice.Calibration(setIndex).OGGETTI_ARRAY(objectIndex).tipo) = result

            ComputeCalibrationValue = True
        End Function

#End Region

    End Module

End Namespace

Namespace AuthorizationChecks

    ''' <summary>
    ''' Holds two authorization flags. ReadAuthorizations resets and then sets them from the
    ''' server's authorization bytes.
    ''' </summary>
    Module AuthorizationReader

#Region " Variabili dichiarate pubbliche "

        Public IsFeatureTwoEnabled As Boolean
        Public IsAuthorized As Boolean

#End Region

#Region " Funzioni "

        ''' <summary>
        ''' Resets both flags and then reads 32 authorization bytes from the server. It returns
        ''' False only when that read fails, and in that case both flags stay False.
        ''' </summary>
        Public Function ReadAuthorizations(ByVal forceRead As Boolean) As Boolean
            Dim byteOffset As Integer
            Dim bitIndex As Byte
            IsAuthorized = False
            IsFeatureTwoEnabled = False
            ' Without a server connection the function still returns True, with both flags left
            ' False.
            If Asap3MainModule.IsServerConnected = False Then ReadAuthorizations = True : Exit Function
            Dim authorizations(31) As Byte
            If Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_LeggiAutorizzazioni(authorizations, forceRead) = False Then
                ReadAuthorizations = False
            Else
                byteOffset = 0
                bitIndex = 0
                ' All flags come from the byte at index 1. Bit 0 grants IsAuthorized and bit 1
                ' grants IsFeatureTwoEnabled.
                If MathModule.Valore_dei_bit(authorizations(byteOffset + 1), bitIndex, bitIndex, False) = 1 Then
                    IsAuthorized = True
                Else
                    IsAuthorized = False
                End If
                bitIndex = 1
                If MathModule.Valore_dei_bit(authorizations(byteOffset + 1), bitIndex, bitIndex, False) = 1 Then
                    IsFeatureTwoEnabled = True
                Else
                    IsFeatureTwoEnabled = False
                End If
                ' Bit 7 sets both flags regardless of bits 0 and 1.
                bitIndex = 7
                If MathModule.Valore_dei_bit(authorizations(byteOffset + 1), bitIndex, bitIndex, False) = 1 Then
                    IsAuthorized = True
                    IsFeatureTwoEnabled = True
                End If
                ReadAuthorizations = True
            End If
        End Function

#End Region

    End Module

End Namespace
