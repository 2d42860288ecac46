' Prepares the bytes for transferring one calibration object from a source calibration to an
' object in a destination calibration. It fills oldBytes with the destination's current bytes and
' newBytes with the bytes that should replace them. TryTransferBytes first decides whether the two
' objects share a byte layout. If they do, the raw bytes are copied. Otherwise each element is
' decoded through the source scaling rows into a value and re-encoded with the destination's
' scaling, byte order and bit position. Both buffers are written from the caller's offset, and the
' calibrations are looked up by index in the shared App.State.ApplicationState.Calibrations list.
Imports GallaNor

Namespace Calibration.Conversion
Partial Module ComparisonModule


   ''' <summary>
   ''' Writes into oldBytes and newBytes from offset onwards, so the caller must size both buffers
   ''' for the destination object. The result is True only when the raw bytes were copied unchanged;
   ''' every conversion path fills the buffers and then reaches the final return.
   ''' </summary>
   Public Function TryTransferBytes(ByVal srcIdx As Int32, ByVal dstIdx As Int32, ByVal srcObj As OggettoDescrittoreClassFromDatabase, ByVal dstObj As OggettoDescrittoreClassFromDatabase, ByVal srcCol As Int32, ByVal dstCol As Int32, ByRef oldBytes() As Byte, ByRef newBytes() As Byte, ByVal offset As Int32) As Boolean
      ' Objects of different tipo are never transferred, and both buffers are left untouched.
      If srcObj.tipo <> dstObj.tipo Then Return False
      Dim sameLayout As Boolean = True
      Dim ciapo As Boolean = True
      ' ciapo stays True only if all four scaling rows, riga(1) to riga(4), compare equal between
      ' source and destination.
      For i = 1 To 4
         If Not srcObj.riga(i).Scaling.IsEqual(dstObj.riga(i).Scaling) Then ciapo = False : Exit For
      Next

      ' When member comparison is enabled for the source calibration, any difference in size,
      ' element size, float flag or scaling rejects the transfer. If they all match, sameLayout
      ' stays True and the bytes are copied raw.
      If IsMemberCompareEnabled(srcIdx) Then
         If srcObj.lunghezza_in_bytes.QByte <> dstObj.lunghezza_in_bytes.QByte Or _
            srcObj.lunghezza_in_bytes.QBit <> dstObj.lunghezza_in_bytes.QBit Or _
            srcObj.BytesSingolaVar <> dstObj.BytesSingolaVar Or _
            srcObj.FloatValue <> dstObj.FloatValue Or _
            ciapo = False Then
            Return False
         End If

      Else

         ' Objects that IsEditableObjectType reports for this column always take the
         ' element-by-element conversion path, even when their layouts match.
         If CalibrationGrid2.CalibrationGridModule.IsEditableObjectType(srcIdx, srcCol) Then
            sameLayout = False

         Else

            Select Case srcObj.tipo
               ' Types 1 and 9 are copied raw only when byte and bit length, element size, float
               ' flag and all scaling rows match.
               Case 1, 9
                  If srcObj.lunghezza_in_bytes.QByte <> dstObj.lunghezza_in_bytes.QByte Or _
                       srcObj.lunghezza_in_bytes.QBit <> dstObj.lunghezza_in_bytes.QBit Or _
                       srcObj.BytesSingolaVar <> dstObj.BytesSingolaVar Or _
                       srcObj.FloatValue <> dstObj.FloatValue Or _
                      ciapo = False Then
                     sameLayout = False
                  End If

               ' For these types only the byte and bit lengths are compared; element size and
               ' scaling are not checked.
               Case 6, 10, 12 To 20, 22 To 30, 50 To 52
                  If srcObj.lunghezza_in_bytes.QByte <> dstObj.lunghezza_in_bytes.QByte Or _
                  srcObj.lunghezza_in_bytes.QBit <> dstObj.lunghezza_in_bytes.QBit Then
                     sameLayout = False
                  End If

               Case Else
                  ' Any other type is not transferred at all.
                  Return False

            End Select

         End If

      End If

      '*** se stanno nello stesso layout allora la copia esatta altrimenti la devo fare con conversione
      If sameLayout Then

         ' Source and destination byte lengths are equal here, because every route that leaves
         ' sameLayout True has checked QByte equality. The source length therefore also bounds the
         ' destination read.
         For j = 0 To srcObj.lunghezza_in_bytes.QByte - 1
            oldBytes(offset + j) = App.State.ApplicationState.Calibrations(dstIdx).Calibration_0based_Array(dstObj.byte_inizio.QByte + j)
            newBytes(offset + j) = App.State.ApplicationState.Calibrations(srcIdx).Calibration_0based_Array(srcObj.byte_inizio.QByte + j)
         Next
         Return True
      Else

         ' Seeds both buffers with the destination's current bytes. Any byte or bit the conversion
         ' below does not write keeps its destination value, and oldBytes matches newBytes
         ' wherever nothing changes.
         For j = 0 To dstObj.lunghezza_in_bytes.QByte - 1
            oldBytes(offset + j) = App.State.ApplicationState.Calibrations(dstIdx).Calibration_0based_Array(dstObj.byte_inizio.QByte + j)
            newBytes(offset + j) = App.State.ApplicationState.Calibrations(dstIdx).Calibration_0based_Array(dstObj.byte_inizio.QByte + j)
         Next

         If CalibrationGrid2.CalibrationGridModule.IsEditableObjectType(srcIdx, srcCol) Then

            Dim bytesOgg(3) As Byte
            Dim SizeArrayOgg As UInt32

            Dim valStart, valEnd, xStart, xEnd, mapStart, mapEnd, yStart, yEnd As Int32
            Dim destValStart, destValEnd, destXStart, destXEnd, destMapStart, destMapEnd, destYStart, destYEnd As Int32

            ' Fills the value, X, map and Y start and end bounds for each object. They are
            ' compared against the loop offset l, so they act as offsets from the object's first
            ' byte.
            App.State.ApplicationState.Calibrations(srcIdx).AreeDiMemoriaPerXYZ(srcObj, valStart, valEnd, xStart, xEnd, mapStart, mapEnd, yStart, yEnd)
            App.State.ApplicationState.Calibrations(dstIdx).AreeDiMemoriaPerXYZ(dstObj, destValStart, destValEnd, destXStart, destXEnd, destMapStart, destMapEnd, destYStart, destYEnd)

            Dim SimVar As Int32
            Dim SimVarDest As Int32
            Dim idxPresetsXVal As Int32
            Dim idxPresetsYVal As Int32

            Dim bpX1 As Double()
            Dim bpX1idx As Int32

            Dim bpY As Double()
            Dim bpYidx As Int32

            Dim mAPn As Double(,)
            Dim bpX2idxCol As Int32
            Dim bpX2idxRow As Int32

            Dim bpX1count_old As Int32
            Dim bpY_old As Int32

            Dim realbitvalue As Double
            Dim realbitvaluedest As Double
            Dim realbitvalueSingle As Double

            Dim bpX1_Index As Int32
            Dim bpY_Index As Int32
            Dim bpX2_IndexCol As Int32
            Dim bpX2_IndexRow As Int32

            Dim lenRegEdit As Int32
            Dim BytelenghtSingolaVar As Int32
            Dim lenRegEditDest As Int32
            Dim BytelenghtSingolaVarDest As Int32

            Dim bp2Count As Int32
            Dim bp1Count As Int32
            Dim XdeltaPresets As Int32
            Dim YdeltaPresets As Int32

            ' lenRegEdit is the offset of the last element. For example, 12 bytes of 2-byte
            ' elements give 10, so the loop visits offsets 0, 2, …, 10. Type 9 is a bit field and
            ' gets a single pass at offset 0 with step 1.
            lenRegEdit = srcObj.lunghezza_in_bytes.QByte - srcObj.BytesSingolaVar
            If srcObj.tipo = 9 Then
               BytelenghtSingolaVar = 1
               lenRegEdit = 0
            Else
               BytelenghtSingolaVar = srcObj.BytesSingolaVar
            End If

            ' Zero breakpoint counts are raised to 1, so the arrays below always have at least one
            ' slot.
            bp1Count = srcObj.Bp1Count
            If bp1Count = 0 Then bp1Count = 1
            bp2Count = srcObj.Bp2Count
            If bp2Count = 0 Then bp2Count = 1

            ReDim bpX1(0 To bp1Count - 1)
            bpX1idx = 0

            ReDim bpY(0 To bp2Count - 1)
            bpYidx = 0

            ReDim mAPn(0 To bp1Count - 1, 0 To bp2Count - 1)
            bpX2idxRow = 0
            bpX2idxCol = 0

            For l = 0 To lenRegEdit Step BytelenghtSingolaVar
               ' Classifies the offset, and SimVar also selects the scaling row riga(SimVar). The
               ' value range only needs both bounds to be non-negative, while the X, Y and map
               ' ranges count only when their end lies beyond their start. An offset in no range
               ' keeps the previous SimVar.
               If valEnd > -1 And valStart > -1 And (l >= valStart And l <= valEnd) Then
                  SimVar = 1
               ElseIf xEnd - xStart > 0 And (l >= xStart And l <= xEnd) Then
                  SimVar = 3
               ElseIf yEnd - yStart > 0 And (l >= yStart And l <= yEnd) Then
                  SimVar = 4
               ElseIf mapEnd - mapStart > 0 And (l >= mapStart And l <= mapEnd) Then
                  SimVar = 2
               End If

               With srcObj
                  ' If ReadRawBytes returns False, realbitvalue keeps the previous element's
                  ' value, and that value is still stored below.
                  If CalibrationGrid2.CalibrationGridModule.ReadRawBytes(srcIdx, srcObj, bytesOgg, .byte_inizio.QByte + l) Then
                     If .tipo = 9 Then
                        realbitvalue = .riga(SimVar).Scaling.Bintoing_edit_bit(bytesOgg(0), .lunghezza_in_bytes.QBit, .Signed)
                     Else
                        ' A 4-byte float is read directly from the raw bytes and then scaled. Any
                        ' other element is combined into an integer by CalcolavaloreDaArray and
                        ' scaled with its sign.
                        If .FloatValue And .BytesSingolaVar = 4 Then
                           realbitvalue = BitConverter.ToSingle(bytesOgg, 0)
                           realbitvalue = .riga(SimVar).Scaling.IngOrigToScaledIng_X_Double(realbitvalue)
                        Else
                           SizeArrayOgg = MathModule.CalcolavaloreDaArray(bytesOgg)
                           realbitvalue = .riga(SimVar).Scaling.BintoingDouble_X(SizeArrayOgg, .BytesSingolaVar, .Signed)
                        End If
                     End If
                  End If
               End With

               Select Case SimVar
                  Case 1
                     realbitvalueSingle = realbitvalue
                  Case 2
                     ' The map is filled with the first index running fastest and wrapping at
                     ' bp1Count. With bp1Count = 3 the order is (0,0), (1,0), (2,0), (0,1), and so
                     ' on.
                     mAPn(bpX2idxCol, bpX2idxRow) = realbitvalue
                     bpX2idxCol += 1
                     If Not bpX2idxCol < bp1Count Then
                        bpX2idxCol = 0
                        bpX2idxRow += 1
                     End If
                  Case 3
                     bpX1(bpX1idx) = realbitvalue
                     bpX1idx += 1
                  Case 4
                     bpY(bpYidx) = realbitvalue
                     bpYidx += 1
               End Select
            Next

            '*** solte destinazioni
            lenRegEditDest = dstObj.lunghezza_in_bytes.QByte - dstObj.BytesSingolaVar
            ' The destination geometry is computed the same way as the source geometry, with the
            ' same type-9 single pass.
            If dstObj.tipo = 9 Then
               BytelenghtSingolaVarDest = 1
               lenRegEditDest = 0
            Else
               BytelenghtSingolaVarDest = dstObj.BytesSingolaVar
            End If

            bpX1count_old = dstObj.Bp1Count
            If bpX1count_old = 0 Then bpX1count_old = 1
            bpY_old = dstObj.Bp2Count
            If bpY_old = 0 Then bpY_old = 1

            ' A positive delta means the destination axis has more breakpoints than the source. It
            ' is used below to shift destination indexes onto source indexes.
            XdeltaPresets = bpX1count_old - bp1Count
            YdeltaPresets = bpY_old - bp2Count
            ' Indexes start at -1 because each is incremented before use, so the first X, Y or map
            ' element gets index 0.
            bpX1_Index = -1
            bpY_Index = -1
            bpX2_IndexRow = 0
            bpX2_IndexCol = -1

            Dim bitvalue As Byte
            Dim bitvalue0 As Byte
            Dim bitvalue1 As Byte

            Dim startbit As Byte
            Dim stopbit As Byte
            Dim bitpos As Byte

            Dim ActBit As Byte
            Dim bitIdx As Byte

            ' Walks the destination elements, picking for each one a source value by category and
            ' aligned index, then encoding it into newBytes at offset + l.
            For l = 0 To lenRegEditDest Step BytelenghtSingolaVarDest
               If destValEnd > -1 And destValStart > -1 And (l >= destValStart And l <= destValEnd) Then
                  SimVarDest = 1
               ElseIf destXEnd - destXStart > 0 And (l >= destXStart And l <= destXEnd) Then
                  SimVarDest = 3
                  bpX1_Index += 1
               ElseIf destYEnd - destYStart > 0 And (l >= destYStart And l <= destYEnd) Then
                  SimVarDest = 4
                  bpY_Index += 1
               ElseIf destMapEnd - destMapStart > 0 And (l >= destMapStart And l <= destMapEnd) Then
                  SimVarDest = 2
                  bpX2_IndexCol += 1
                  ' The map wraps at the destination X count, mirroring the source loop, which
                  ' wraps at bp1Count.
                  If Not bpX2_IndexCol < bpX1count_old Then
                     bpX2_IndexCol = 0
                     bpX2_IndexRow += 1
                  End If
               End If

               Select Case SimVarDest
                  Case 1
                     realbitvaluedest = realbitvalueSingle
                  Case 3
                     ' Aligns the source axis to the end of the destination axis. With 4 source
                     ' and 6 destination breakpoints the delta is 2, so destination indexes 0, 1,
                     ' 2 map to source 0 (after clamping) and 3, 4, 5 map to 1, 2, 3. With 6
                     ' source and 4 destination the delta is -2, so the first two source entries
                     ' are skipped.
                     idxPresetsXVal = bpX1_Index - XdeltaPresets
                     If idxPresetsXVal < 0 Then idxPresetsXVal = 0
                     realbitvaluedest = bpX1(idxPresetsXVal)
                  Case 4
                     idxPresetsYVal = bpY_Index - YdeltaPresets
                     If idxPresetsYVal < 0 Then idxPresetsYVal = 0
                     realbitvaluedest = bpY(idxPresetsYVal)
                  Case 2
                     ' Map cells are shifted on both axes with the same deltas and clamped to 0,
                     ' matching the axis alignment above.
                     idxPresetsXVal = bpX2_IndexCol - XdeltaPresets
                     If idxPresetsXVal < 0 Then idxPresetsXVal = 0
                     idxPresetsYVal = bpX2_IndexRow - YdeltaPresets
                     If idxPresetsYVal < 0 Then idxPresetsYVal = 0

                     realbitvaluedest = mAPn(idxPresetsXVal, idxPresetsYVal)
               End Select

               With dstObj
                  If l >= 0 Then
                     If .tipo = 9 Then

                        bitvalue = .riga(SimVarDest).Scaling.Ingtobin_edit_bit(realbitvaluedest, .lunghezza_in_bytes.QBit, .Signed)

                        ' Starts from newBytes, which still holds the destination's current bytes,
                        ' so bits outside the field keep their values. The second byte is loaded
                        ' only when the field crosses a byte boundary (QBit + length > 8).
                        bitvalue0 = newBytes(offset + l + 0)
                        If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then bitvalue1 = newBytes(offset + l + 1)

                        '***** reinterpretazione bitwise!
                        If App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then

                           ' When LSBMSB is set, bit n of the encoded value goes to bit QBit + n.
                           ' Positions of 8 and above spill into the next byte. For example, with
                           ' QBit 6 and length 3, bits 6 and 7 land in the first byte and bit 8
                           ' lands in bit 0 of the second.
                           startbit = .byte_inizio.QBit
                           stopbit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1
                           For bitpos = startbit To stopbit
                              If bitpos < 8 Then
                                 ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                                 CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue0, ActBit, bitpos)
                              Else
                                 ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                                 Dim val2 As Byte = bitpos - 8
                                 CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue1, ActBit, val2)
                              End If
                           Next
                        Else
                           ' Otherwise bit positions are mirrored within each byte. In the same
                           ' example, positions 6 and 7 go to bits 1 and 0, and position 8 goes to
                           ' bit 7 of the next byte.
                           startbit = .byte_inizio.QBit
                           stopbit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1
                           For bitpos = startbit To stopbit
                              If bitpos < 8 Then
                                 ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                                 bitIdx = 7 - bitpos

                                 CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue0, ActBit, bitIdx)
                              Else
                                 ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                                 bitIdx = 7 - (bitpos - 8)

                                 CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue1, ActBit, bitIdx)
                              End If
                           Next
                        End If

                        '***** aggiorno i bytes effettivi
                        If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then
                           ' The second byte is written back only when the field spans two bytes.
                           newBytes(offset + l + 0) = bitvalue0
                           newBytes(offset + l + 1) = bitvalue1
                        Else
                           newBytes(offset + l + 0) = bitvalue0
                        End If

                     Else
                        ' Floats are unscaled into a Single. Other values are converted to a raw
                        ' integer, and the result is written as BytesSingolaVar bytes at offset +
                        ' l.
                        If .FloatValue And .BytesSingolaVar = 4 Then
                           Dim floatDest As Single = .riga(SimVarDest).Scaling.IngToIng_Scaled_to_Orig_X_Single(CSng(realbitvaluedest), False)
                           Dim bytesFloat(10) As Byte
                           ' GetBytes returns a new 4-byte array in the platform's byte order,
                           ' which is then cut to the element size and reversed when the device is
                           ' not LSBMSB.
                           bytesFloat = BitConverter.GetBytes(floatDest)
                           ReDim Preserve bytesFloat(.BytesSingolaVar - 1)
                           If Not App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(bytesFloat)
                           For k = 0 To .BytesSingolaVar - 1
                              newBytes(offset + l + k) = bytesFloat(k)
                           Next
                        Else
                           Dim binDest As UInt32 = CUInt(.riga(SimVarDest).Scaling.Ingtobin_X(realbitvaluedest, .BytesSingolaVar, .Signed, False))
                           Dim bytesInt(10) As Byte
                           ' On a little-endian platform, a 2-byte element holding 0x1234 becomes
                           ' 34 12 00 00. It is cut to 34 12 and reversed to 12 34 when LSBMSB is
                           ' False.
                           bytesInt = BitConverter.GetBytes(binDest)
                           ReDim Preserve bytesInt(.BytesSingolaVar - 1)
                           If Not App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(bytesInt)
                           For k = 0 To .BytesSingolaVar - 1
                              newBytes(offset + l + k) = bytesInt(k)
                           Next
                        End If
                     End If
                  End If
               End With

            Next

         Else

            ' Only types 9 and 1 are converted here. For any other type newBytes keeps the
            ' destination bytes copied above.
            Select Case srcObj.tipo
               Case 9
                  Dim bytesOgg(3) As Byte
                  ' Reads the single source value through Leggi_1_valore_per_oggetto, using the
                  ' session's online flag and the selected table's start address. Scaling row 2 is
                  ' used on both sides.
                  App.State.ApplicationState.Calibrations(srcIdx).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, srcObj, bytesOgg, App.State.ApplicationState.Calibrations(srcIdx).BasicCalibrationInfo.Devicename, App.State.ApplicationState.Calibrations(srcIdx).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), False)
                  Dim realbitvalue As Double = srcObj.riga(2).Scaling.Bintoing_edit_bit(bytesOgg(0), srcObj.lunghezza_in_bytes.QBit, srcObj.Signed)

                  With dstObj
                     Dim bitvalue As Byte = .riga(2).Scaling.Ingtobin_edit_bit(realbitvalue, .lunghezza_in_bytes.QBit, .Signed)
                     ' Reads the destination bytes straight from the calibration array; newBytes
                     ' was seeded with the same bytes above.
                     Dim bitvalue0 As Byte = App.State.ApplicationState.Calibrations(dstIdx).Calibration_0based_Array(.byte_inizio.QByte)
                     Dim bitvalue1 As Byte
                     If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then bitvalue1 = App.State.ApplicationState.Calibrations(dstIdx).Calibration_0based_Array(.byte_inizio.QByte + 1)

                     Dim startbit As Byte
                     Dim stopbit As Byte
                     Dim bitpos As Byte
                     Dim ActBit As Byte
                     Dim bitIdx As Byte

                     '***** reinterpretazione bitwise!
                     If App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then
                        ' Places the field bits with the same LSBMSB rule as the editable path.
                        startbit = .byte_inizio.QBit
                        stopbit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1
                        For bitpos = startbit To stopbit
                           If bitpos < 8 Then
                              ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                              CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue0, ActBit, bitpos)
                           Else
                              ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                              bitIdx = bitpos - 8
                              CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue1, ActBit, bitIdx)
                           End If
                        Next
                     Else
                        startbit = .byte_inizio.QBit
                        stopbit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1
                        For bitpos = startbit To stopbit
                           If bitpos < 8 Then
                              ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                              bitIdx = 7 - bitpos
                              CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue0, ActBit, bitIdx)
                           Else
                              ActBit = MathModule.Valore_dei_bit(bitvalue, bitpos - .byte_inizio.QBit, bitpos - .byte_inizio.QBit, False)
                              bitIdx = 7 - (bitpos - 8)
                              CalibrationEditor.CalibrationHelpers.SetBitFlag(bitvalue1, ActBit, bitIdx)
                           End If
                        Next
                     End If

                     '***** aggiorno i bytes effettivi
                     Dim bytesDest(1) As Byte
                     ' In this branch the bytes are written into newBytes starting at offset.
                     If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then
                        ' A single value has no element offset, so the bytes go to offset and, for
                        ' a two-byte field, to offset + 1.
                        bytesDest(0) = bitvalue0
                        bytesDest(1) = bitvalue1
                        For k = 0 To 1
                           newBytes(offset + k) = bytesDest(k)
                        Next
                     Else
                        newBytes(offset) = bitvalue0
                     End If
                  End With

               Case 1
                  Dim bytesOgg(3) As Byte
                  App.State.ApplicationState.Calibrations(srcIdx).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, srcObj, bytesOgg, App.State.ApplicationState.Calibrations(srcIdx).BasicCalibrationInfo.Devicename, App.State.ApplicationState.Calibrations(srcIdx).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), False)
                  Dim realbitvalue As Double = 0
                  Dim SizeArrayOgg As UInt32

                  With srcObj
                     ' Values of two or more bytes are decoded as a float or an integer. One-byte
                     ' values are narrowed with CByte, which raises an overflow if the combined
                     ' value exceeds 255.
                     If .BytesSingolaVar >= 2 Then
                        If .FloatValue And .BytesSingolaVar = 4 Then
                           realbitvalue = BitConverter.ToSingle(bytesOgg, 0)
                           realbitvalue = .riga(2).Scaling.IngOrigToScaledIng_X_Double(realbitvalue)
                        Else
                           SizeArrayOgg = MathModule.CalcolavaloreDaArray(bytesOgg)
                           realbitvalue = .riga(2).Scaling.BintoingDouble_X(SizeArrayOgg, .BytesSingolaVar, .Signed)
                        End If
                     Else
                        SizeArrayOgg = MathModule.CalcolavaloreDaArray(bytesOgg)
                        Dim cioppa As Byte = CByte(SizeArrayOgg)
                        realbitvalue = .riga(2).Scaling.BintoingDouble_X(cioppa, .BytesSingolaVar, .Signed)
                     End If
                  End With

                  With dstObj
                     If .BytesSingolaVar >= 2 Then
                        If .FloatValue And .BytesSingolaVar = 4 Then
                           Dim floatDest As Single = .riga(2).Scaling.IngToIng_Scaled_to_Orig_X_Single(CSng(realbitvalue), False)
                           Dim bytesFloat As Byte() = BitConverter.GetBytes(floatDest)
                           ReDim Preserve bytesFloat(.BytesSingolaVar - 1)
                           If Not App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(bytesFloat)
                           ' The loop bound comes from the truncated array, so exactly
                           ' BytesSingolaVar bytes are written, starting at offset.
                           For k = 0 To bytesFloat.GetUpperBound(0)
                              newBytes(offset + k) = bytesFloat(k)
                           Next
                        Else
                           Dim binDest As UInt32 = CUInt(.riga(2).Scaling.Ingtobin_X(realbitvalue, .BytesSingolaVar, .Signed, False))
                           Dim bytesInt As Byte() = BitConverter.GetBytes(binDest)
                           ReDim Preserve bytesInt(.BytesSingolaVar - 1)
                           If Not App.State.ApplicationState.Calibrations(dstIdx).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(dstIdx).BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(bytesInt)
                           For k = 0 To bytesInt.GetUpperBound(0)
                              newBytes(offset + k) = bytesInt(k)
                           Next
                        End If
                     Else
                        ' A one-byte destination is encoded with CByte, so an encoded value
                        ' outside 0 to 255 raises an overflow.
                        Dim byteDest As Byte = CByte(.riga(2).Scaling.Ingtobin_X(realbitvalue, .BytesSingolaVar, .Signed, False))
                        newBytes(offset) = byteDest
                     End If
                  End With

            End Select

         End If

      End If

      ' Reached by every conversion path after newBytes has been filled, and by the rejections
      ' that drop through here.
      Return False
   End Function

End Module
End Namespace
