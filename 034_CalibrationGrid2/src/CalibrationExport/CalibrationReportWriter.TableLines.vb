' Turns one calibration object, chosen by calibrationIndex and objectIndex in
' ApplicationState.Calibrations, into fixed-width text lines appended to the caller's lines array.
' The object's tipo picks the layout: a two-column table of axis labels and values, or a grid with
' the first axis across the top and the second axis down the left side. Each branch may first call
' CalibrationGridModule.DownloadCalibrationRange for the object's bytes. It then reads raw axis
' and cell values from Calibration_0based_Array or through ReadValueFromBytes, scales them with
' the matching riga entry and formats them with FORMATTA_VALORE. Grids wider than MaxLineLength
' are printed as successive blocks of columns, and wrapped is set to True when that happens.
Imports GallaNor
Imports LandaVik
Imports App.State
Imports CalibrationGrid2

Namespace CalibrationExport
    Partial Module CalibrationReportWriter
        ''' <summary>
        ''' Every branch first fills cellText as (row, column) cells, with row 0 and column 0
        ''' holding titles and axis labels, and then turns those cells into text appended to lines.
        ''' lines must already be dimensioned, because UBound is taken on it before every append.
        ''' wrapped is only ever set to True here and never cleared, so a caller that wants the flag
        ''' for each object has to reset it before the call.
        ''' </summary>
        Public Sub BuildTableLines(ByVal calibrationIndex As Integer, ByRef objectIndex As Integer, ByRef separator As String, ByRef lines() As String, ByRef reservedValue As Integer, ByRef wrapped As Boolean)
            ' rangeSpan and stepValue are used only by branches that generate an evenly spaced
            ' axis instead of reading one. rangeSpan is the scaled value at raw 255 minus the
            ' scaled value at raw 0, and stepValue is that span divided among the breakpoints.
            Dim stepValue, rangeSpan As Double
            Dim cornerTitle, axisTitle, valueTitle As String
            Dim cellText(,) As String, cellBinary(,) As String ' array per formattazione e per formattazione in binario
            Dim columnWidth, cellWidth, firstColumnWidth As Integer ' lunghezze minime colonne
            Dim i, j, lastColumn, firstColumn, byteIndex As Integer
            Dim rawValue As ULong ' valore letto in binario
            Dim value As Double 'valore letto, convertito per la visualizzazione
            ' offset counts elements, not bytes, between byte_inizio and the next block of data:
            ' axis elements already consumed, or one leading element in the ThreeD_type layout. As
            ' a local Integer it starts at 0 on each call, so the download calls that add offset
            ' before any branch sets it see 0.
            Dim offset, availableWidth, columnsPerBlock, rangeStart, rangeEnd As Integer
            ' readFromDevice stays True for every ReadValueFromBytes call in this method.
            Dim readFromDevice As Boolean = True

            ' columnWidth is the width of both columns in the two-column tables and only ever
            ' grows from 15. cellWidth is the fixed width of each value column in the grids, so
            ' Left cuts any longer formatted text.
            columnWidth = 15
            cellWidth = 6
            ' Inside this With, a leading dot means the selected object. The shared-axis branches
            ' below open nested With blocks that move the dot to another object until their End
            ' With.
            With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)

                ' The tipo values listed below are the only ones that produce output. Any other
                ' value, and the empty cases at the end, leave lines and wrapped untouched.
                Select Case .tipo

                    Case 60, 61

                        ' Rows 0..Bp1Count and columns 0..1: row 0 holds the titles, rows
                        ' 1..Bp1Count hold one element each, column 0 holds the index number and
                        ' column 1 holds the scaled value.
                        ReDim cellText(.Bp1Count, 1)
                        ReDim cellBinary(.Bp1Count, 1)

                        'Nomi variabile
                        axisTitle = ""
                        ' The index column has an empty title, so the width test below gives 0 +
                        ' 4, which never exceeds 15, and columnWidth stays at 15 in this branch.
                        cellText(0, 0) = axisTitle

                        If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                        'Titolo nome variabile
                        valueTitle = " " & Trim(.riga(3).VarName) & " "
                        ' The value column takes its title from riga(3). The surrounding spaces
                        ' are added and then trimmed again, so only the bare name reaches the
                        ' cell.
                        cellText(0, 1) = Trim(valueTitle)

                        ' A download is requested only when TabelType is 1 and GiaLetto is False.
                        ' GiaLetto is set only when DownloadCalibrationRange returns True, so a
                        ' failed download leaves it False and the condition can hold again on a
                        ' later call.
                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            ' offset is still 0 here, so the requested range is byte_inizio.QByte
                            ' through byte_inizio.QByte + lunghezza_in_bytes.QByte - 1 inclusive.
                            ' For example, a start of 100 and a length of 8 request bytes
                            ' 100..107.
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte + offset, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        ' Each element i is read through ReadValueFromBytes at byte_inizio.QByte +
                        ' i * BytesSingolaVar. With 2-byte elements starting at 100, element 3 is
                        ' read at 106. The raw value left in rawValue is then scaled with riga(3)
                        ' using the object's BytesSingolaVar and Signed settings.
                        For i = 0 To .Bp1Count - 1
                            ' The index column shows 1-based positions. The Integer i + 1 is
                            ' converted implicitly, so element 0 appears as "1".
                            cellText(i + 1, 0) = i + 1
                            cellBinary(i + 1, 0) = i + 1

                            ' valore
                            CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + i * .BytesSingolaVar, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                            value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                            cellText(i + 1, 1) = FORMATTA_VALORE(value, .riga(3).Format)
                            ' cellBinary mirrors cellText cell for cell, holding SegnaBinario's
                            ' rendering of the same raw value for the current object.
                            cellBinary(i + 1, 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                        Next i

                        'Titolo variabile
                        For i = 0 To .Bp1Count

                            ' Output layout of the two-column tables: the header goes into a new
                            ' slot, and a second slot is added right after it and left empty as a
                            ' blank line. Each data row then gets its own new slot.
                            If i = 0 Then
                                ReDim Preserve lines(UBound(lines) + 1)

                                ' Each cell is padded with Space and cut with Left to exactly
                                ' columnWidth characters. With columnWidth 15, a title "MAP"
                                ' becomes "MAP" plus 12 spaces, and a 20-character title is cut to
                                ' its first 15 characters. The header row has no leading space
                                ' before the first cell.
                                lines(UBound(lines)) = Left(cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                                ReDim Preserve lines(UBound(lines) + 1)

                            Else

                                ReDim Preserve lines(UBound(lines) + 1)

                                ' The new slot starts empty, so concatenating onto it yields just
                                ' the row text. Data rows put a space before the index cell, which
                                ' shifts them one column right of the header, and that space
                                ' counts toward the columnWidth limit.
                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                            End If

                        Next i

                        ' A final empty slot separates this table from whatever the caller appends
                        ' next. For Bp1Count = 3 the branch adds six slots: header, blank, three
                        ' rows, blank.
                        ReDim Preserve lines(UBound(lines) + 1)

                    ' Two-column table of axis labels and values. The axis comes from a
                    ' shared-axis object, from 1-based virtual numbering, from elements stored
                    ' ahead of the values, or from an evenly spaced range, depending on the
                    ' object's flags and RangeCorrectionModeForEquiSpacedBP.
                    Case 2, 62, 72

                        ReDim cellText(.Bp1Count, 1)
                        ReDim cellBinary(.Bp1Count, 1)

                        'Assi e nomi variabile
                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte + offset, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        ' With a shared axis, the axis labels come from the object at
                        ' Bp1SharedAxes_Index, and offset is not advanced. The values are then
                        ' read from this object's own byte_inizio.
                        If .ArrayConAssiCondivisi Then

                            ' Inside this nested With, .Bp1Count, .byte_inizio, .riga,
                            ' .BytesSingolaVar and .Signed all refer to the shared-axis object.
                            ' SegnaBinario is still handed the current object explicitly by index.
                            With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)
                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    ' Calibration_0based_Array is indexed by element here: the
                                    ' shared axis's element i is taken at its byte_inizio.QByte +
                                    ' i, without multiplying by BytesSingolaVar.
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                                Next i

                                'Titolo nome variabile
                                axisTitle = " " & Trim(.riga(3).VarName) & " "
                                cellText(0, 0) = Trim(axisTitle)

                                ' The column width grows with the shared axis's title. A
                                ' 16-character VarName becomes an 18-character padded title, so
                                ' columnWidth becomes 22, and the value column uses the same
                                ' width.
                                If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                            End With

                            'Titolo nome variabile
                            valueTitle = " " & Trim(.riga(2).VarName) & " "
                            ' The value title always comes from this object's riga(2), even when
                            ' the axis belongs to another object.
                            cellText(0, 1) = Trim(valueTitle)

                        Else

                            ' With virtual breakpoints no axis name is used; the column is titled
                            ' "#" and the labels are plain positions 1..Bp1Count.
                            If .BpVirtuali Then
                                axisTitle = " # "
                            Else
                                axisTitle = " " & Trim(.riga(3).VarName) & " "
                            End If

                            cellText(0, 0) = Trim(axisTitle)

                            If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                            'Titolo nome variabile
                            valueTitle = " " & Trim(.riga(2).VarName) & " "
                            cellText(0, 1) = Trim(valueTitle)

                            ' RangeCorrectionModeForEquiSpacedBP decides where the axis labels
                            ' come from. Mode 0 reads them from the array; modes 1 to 3 generate
                            ' them from the riga(3) scaling. Any other mode fills no axis labels
                            ' and leaves offset at 0.
                            Select Case .RangeCorrectionModeForEquiSpacedBP

                                Case 0
                                    ' Mode 0: the axis elements are stored first, one per
                                    ' breakpoint, and the values follow them. Virtual breakpoints
                                    ' instead get position numbers, with no read from the array.
                                    For i = 0 To .Bp1Count - 1
                                        'Assi
                                        If .BpVirtuali Then
                                            value = i + 1
                                            cellText(i + 1, 0) = value
                                            cellBinary(i + 1, 0) = value
                                        Else
                                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i)
                                            value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                            cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                            cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        End If
                                    Next i

                                    ' The values start right after the stored axis. With Bp1Count
                                    ' = 8, value i is read at byte_inizio.QByte + 8 + i. The
                                    ' virtual-breakpoint check further down resets this to 0.
                                    offset = .Bp1Count

                                Case 1

                                    ' gestione assi virtuali non prevista
                                    ' gestione Scaling non prevista
                                    Dim axisRow As RigaClassFromDatabase
                                    axisRow = .riga(3)
                                    ' Mode 1 divides the span into Bp1Count steps and starts one
                                    ' step above the scaled minimum. For a span of 0..100 and
                                    ' Bp1Count = 4, the step is 25 and the labels are 25, 50, 75
                                    ' and 100, so the last label lands on the maximum.
                                    rangeSpan = axisRow.Scaling.BintoingDouble_X(255, 1, False) - axisRow.Scaling.BintoingDouble_X(0, 1, False)
                                    stepValue = rangeSpan / ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count
                                    value = axisRow.Scaling.BintoingDouble_X(0, 1, False) + stepValue
                                    For i = 0 To ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1
                                        cellText(i + 1, 0) = FORMATTA_VALORE(value, axisRow.Format)
                                        ' For generated labels the raw form is rebuilt from the
                                        ' label with Ingtobin_X, using a 1-byte unsigned
                                        ' conversion, before it goes to SegnaBinario.
                                        cellBinary(i + 1, 0) = SegnaBinario(axisRow.Scaling.Ingtobin_X(value, 1, False), ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        value = value + stepValue

                                    Next i
                                    ' Generated axis labels occupy no elements in the array, so
                                    ' the values start at byte_inizio itself.
                                    offset = 0
                                    axisRow = Nothing

                                Case 2

                                    ' gestione assi virtuali non prevista
                                    ' gestione Scaling non prevista
                                    Dim axisRow As RigaClassFromDatabase
                                    axisRow = .riga(3)
                                    rangeSpan = axisRow.Scaling.BintoingDouble_X(255, 1, False) - axisRow.Scaling.BintoingDouble_X(0, 1, False)
                                    stepValue = rangeSpan / ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count
                                    ' Mode 2 uses the same step as mode 1 but starts at the scaled
                                    ' minimum. For a span of 0..100 and Bp1Count = 4 the labels
                                    ' are 0, 25, 50 and 75, and the maximum is never printed.
                                    value = axisRow.Scaling.BintoingDouble_X(0, 1, False)
                                    For i = 0 To ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1
                                        cellText(i + 1, 0) = FORMATTA_VALORE(value, axisRow.Format)
                                        cellBinary(i + 1, 0) = SegnaBinario(axisRow.Scaling.Ingtobin_X(value, 1, False), ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        value = value + stepValue

                                    Next i
                                    offset = 0
                                    axisRow = Nothing

                                Case 3
                                    ' gestione assi virtuali non prevista
                                    ' gestione Scaling non prevista
                                    Dim axisRow As RigaClassFromDatabase
                                    axisRow = .riga(3)
                                    rangeSpan = axisRow.Scaling.BintoingDouble_X(255, 1, False) - axisRow.Scaling.BintoingDouble_X(0, 1, False)
                                    ' Mode 3 divides the span into Bp1Count - 1 steps, so the
                                    ' labels run from minimum to maximum inclusive: 0, 33.3, 66.7
                                    ' and 100 for Bp1Count = 4. With Bp1Count = 1 the Double
                                    ' division by 0 gives an infinite step, but the loop runs once
                                    ' and prints only the minimum.
                                    stepValue = rangeSpan / (ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1)
                                    value = axisRow.Scaling.BintoingDouble_X(0, 1, False)
                                    For i = 0 To ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1
                                        cellText(i + 1, 0) = FORMATTA_VALORE(value, axisRow.Format)
                                        cellBinary(i + 1, 0) = SegnaBinario(axisRow.Scaling.Ingtobin_X(value, 1, False), ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        value = value + stepValue

                                    Next i
                                    offset = 0
                                    axisRow = Nothing

                            End Select

                        End If

                        ' Virtual breakpoints store no axis, so the values are read from
                        ' byte_inizio whatever the axis branch set.
                        If .BpVirtuali Then
                            offset = 0
                        End If

                        For i = 0 To .Bp1Count - 1

                            ' Value i is read at element byte_inizio.QByte + i + offset and scaled
                            ' with riga(2). With byte_inizio 40, a stored axis of 6 elements and i
                            ' = 2, the read is at index 48.
                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                            value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                            cellText(i + 1, 1) = FORMATTA_VALORE(value, .riga(2).Format)
                            cellBinary(i + 1, 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                        Next i

                        'Titolo variabile
                        For i = 0 To .Bp1Count

                            ' Same header, blank line, rows and trailing blank layout as the first
                            ' branch, using the columnWidth worked out from the axis title above.
                            If i = 0 Then
                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = Left(cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                                ReDim Preserve lines(UBound(lines) + 1)

                            Else

                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                            End If

                        Next i

                        ReDim Preserve lines(UBound(lines) + 1)

                    ' Two-column table whose axis is either shared from another object or stored
                    ' as Bp1Count elements ahead of the values. No virtual or generated axis
                    ' exists in this branch.
                    Case 7, 67

                        ReDim cellText(.Bp1Count, 1)
                        ReDim cellBinary(.Bp1Count, 1)

                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            ' This download does not add offset: the range is byte_inizio.QByte
                            ' through byte_inizio.QByte + lunghezza_in_bytes.QByte - 1.
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte, .byte_inizio.QByte + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        If .ArrayConAssiCondivisi Then

                            ' The nested With switches to the object at Bp1SharedAxes_Index, so
                            ' the axis count, start position, scaling and title below all come
                            ' from that object.
                            With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)
                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i

                                'Titolo nome variabile
                                axisTitle = " " & Trim(.riga(3).VarName) & " "
                                cellText(0, 0) = Trim(axisTitle)

                                If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                            End With

                            valueTitle = " " & Trim(.riga(2).VarName) & " "
                            cellText(0, 1) = Trim(valueTitle)

                        Else

                            'Titolo nome variabile
                            axisTitle = " " & Trim(.riga(3).VarName) & " "
                            ' Without a shared axis, the axis title and labels come from this
                            ' object's riga(3), and the labels are read from its first Bp1Count
                            ' elements.
                            cellText(0, 0) = Trim(axisTitle)

                            If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                            valueTitle = " " & Trim(.riga(2).VarName) & " "
                            cellText(0, 1) = Trim(valueTitle)

                            'Assi
                            For i = 0 To .Bp1Count - 1
                                rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i)
                                value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                            Next i

                        End If

                        ' The values sit Bp1Count elements after byte_inizio, behind this object's
                        ' own axis; with a shared axis (type 67) they start at byte_inizio.
                        offset = If(.ArrayConAssiCondivisi, 0, .Bp1Count)

                        ' Values are scaled with riga(2), using this object's BytesSingolaVar and
                        ' Signed flag, and formatted with riga(2)'s Format.
                        For i = 0 To .Bp1Count - 1
                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                            value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                            cellText(i + 1, 1) = FORMATTA_VALORE(value, .riga(2).Format)
                            cellBinary(i + 1, 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                        Next i

                        'Titolo variabile
                        For i = 0 To .Bp1Count

                            ' Same header, blank line, rows and trailing blank layout as the other
                            ' two-column tables.
                            If i = 0 Then
                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = Left(cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                                ReDim Preserve lines(UBound(lines) + 1)

                            Else

                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                            End If

                        Next i

                        ReDim Preserve lines(UBound(lines) + 1)

                    ' Grid layout: row 0 carries the first-axis labels across the top and column 0
                    ' carries the second-axis labels down the side. Cell (i, j) holds the value
                    ' for second-axis point i and first-axis point j. Rows 0..Bp2Count and columns
                    ' 0..Bp1Count are used.
                    Case 3, 63, 73
                        ReDim cellText(.Bp2Count + 1, .Bp1Count + 1)
                        ReDim cellBinary(.Bp2Count + 1, .Bp1Count + 1)

                        ' gestione assi
                        If Not .Equispaziato Then
                            If Not .ThreeD_type Then
                                ' Stored-axis layout: the first axis is read from element 0
                                ' onward, then the second axis, then the cells.
                                offset = 0
                                'Assi e nomi variabile
                                If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                                    If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                        .GiaLetto = True
                                    End If
                                End If

                                ' A shared first axis is read from the object at
                                ' Bp1SharedAxes_Index. offset is not advanced, so the second axis
                                ' and the cells are located from this object's byte_inizio without
                                ' skipping it.
                                If .ArrayConAssiCondivisi Then
                                    ' condivisi 1
                                    With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)

                                        'Assi
                                        For i = 0 To .Bp1Count - 1
                                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                            value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                            cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                            cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        Next i
                                    End With
                                Else
                                    'Assi
                                    For i = 0 To .Bp1Count - 1
                                        ' Virtual breakpoints label the top row 1..Bp1Count and
                                        ' read nothing for the axis.
                                        If .BpVirtuali Then
                                            value = i + 1
                                            cellText(0, i + 1) = value
                                            cellBinary(0, i + 1) = value
                                        Else
                                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                            value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                            cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                            cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        End If

                                    Next i

                                    ' The top axis occupies Bp1Count elements, so the second axis
                                    ' starts right after it.
                                    offset = offset + .Bp1Count

                                End If
                                ' With shared axes, the side labels come from the object at
                                ' Bp2SharedAxes_Index. Inside this With the loop runs to that
                                ' object's Bp1Count and uses its riga(3) for scaling and format.
                                If .ArrayConAssiCondivisi Then
                                    ' condivisi 2
                                    With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp2SharedAxes_Index)

                                        'Assi
                                        For i = 0 To .Bp1Count - 1
                                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                            value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                            cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                            cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        Next i
                                    End With
                                Else
                                    'Assi
                                    For i = 0 To .Bp2Count - 1
                                        If .BpVirtuali Then
                                            value = i + 1
                                            cellText(i + 1, 0) = value
                                            cellBinary(i + 1, 0) = value
                                        Else
                                            rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                            ' The side axis is scaled and formatted with riga(4),
                                            ' while the top axis uses riga(3).
                                            value = .riga(4).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                            cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(4).Format)
                                            cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                        End If

                                    Next i

                                    ' After both stored axes, offset equals Bp1Count + Bp2Count.
                                    ' With 4 and 3 the cells begin 7 elements after byte_inizio.
                                    offset = offset + .Bp2Count

                                End If

                            Else

                                ' ThreeD_type layout: one element sits at byte_inizio ahead of the
                                ' axes, so reading starts at offset 1.
                                offset = 1
                                ' Per 3D lettura del BP1 sotto
                                If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then

                                    ' Because offset is 1, the requested range ends one element
                                    ' further than in the other layouts, at byte_inizio.QByte +
                                    ' lunghezza_in_bytes.QByte.
                                    If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                        .GiaLetto = True
                                    End If

                                End If
                                If .ThreeD_type Then
                                    ' Calcolo dell'eventuale minimo  massimo da considerare per il bp1
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte) ' valore Min_max o #dato per le intestazioni assi
                                    If .ThreeD_type Then
                                        value = .riga(1).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    Else
                                        ' Non c'e' il min_max da considerare o il #dato
                                        value = -1
                                    End If

                                End If
                                'primo asse BP1
                                For i = 0 To .Bp1Count - 1
                                    ' The top axis is read from byte_inizio.QByte + 1 + i, just
                                    ' past the leading element.
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i
                                offset = offset + .Bp1Count

                                'secondo asse BP2
                                For i = 0 To .Bp2Count - 1
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                    value = .riga(4).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(4).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i
                                ' offset is now 1 + Bp1Count + Bp2Count. With 4 and 3, the cells
                                ' begin 8 elements after byte_inizio.
                                offset = offset + .Bp2Count

                            End If

                        Else

                            ' Evenly spaced axes are generated, not read, so offset stays 0 and
                            ' the cells start at byte_inizio.
                            offset = 0

                            If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then

                                If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                    .GiaLetto = True
                                End If

                            End If

                            ' variabili senza nome_asse
                            With .riga(3)
                                ' CInt rounds the span to a whole number before the step is
                                ' computed. If raw 0 scales to 0 and raw 255 to 99.6, the span
                                ' becomes 100.
                                rangeSpan = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
                                ' The span is divided into Bp1Count - 1 steps, so the labels run
                                ' from the scaled minimum to the maximum. With a span of 100 and
                                ' Bp1Count = 5, the labels are 0, 25, 50, 75 and 100.
                                stepValue = rangeSpan / (ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1)
                                value = .Scaling.BintoingDouble_X(0, 1, False)

                                'BpVirtuali non previsto
                                For i = 0 To ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp1Count - 1
                                    cellText(0, i + 1) = FORMATTA_VALORE(value, .Format)
                                    cellBinary(0, i + 1) = SegnaBinario(.Scaling.Ingtobin_X(value, 1, False), ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                    value = value + stepValue

                                Next i
                            End With


                            ' The side axis follows the same scheme with riga(4) and Bp2Count - 1
                            ' steps.
                            With .riga(4)
                                rangeSpan = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
                                stepValue = rangeSpan / (ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp2Count - 1)
                                value = .Scaling.BintoingDouble_X(0, 1, False)

                                For i = 0 To ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex).Bp2Count - 1
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(.Scaling.Ingtobin_X(value, 1, False), ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                    value = value + stepValue

                                Next i
                            End With

                        End If

                        'Leggo il contenuto delle celle
                        If .BpVirtuali Then offset = 0

                        ' Cells are stored row by row, Bp1Count elements per row, after the axes.
                        ' The element for (i, j) is byte_inizio.QByte + offset + (i - 1) *
                        ' Bp1Count + (j - 1). With byte_inizio 100, offset 7 and Bp1Count 4, cell
                        ' (2, 3) is read at 113.
                        For i = 1 To .Bp2Count
                            For j = 1 To .Bp1Count

                                byteIndex = .byte_inizio.QByte + offset
                                byteIndex = byteIndex + (i - 1) * .Bp1Count
                                byteIndex = byteIndex + (j - 1)
                                rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(byteIndex)

                                value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                cellText(i, j) = FORMATTA_VALORE(value, .riga(2).Format)
                                cellBinary(i, j) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                            Next j
                        Next i


                        'Titolo righe e colonne
                        'Titolo variabile
                        If .BpVirtuali Then
                            ' The corner cell names the side axis, a backslash, then the top axis.
                            ' It keeps its surrounding spaces, unlike the trimmed titles of the
                            ' two-column tables.
                            cornerTitle = " #\# "
                        Else
                            cornerTitle = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                        End If

                        cellText(0, 0) = cornerTitle

                        ' The first column is four characters wider than the corner title. " RPM \
                        ' LOAD " is 12 characters, so firstColumnWidth is 16.
                        firstColumnWidth = Len(cornerTitle) + 4

                        ' A fresh empty slot receives the first row of the first block.
                        ReDim Preserve lines(UBound(lines) + 1)

                        ' The columns per block are what fits in MaxLineLength after the first
                        ' column. The Double quotient is rounded to an Integer, and the next line
                        ' drops one column if rounding went up. With MaxLineLength 80,
                        ' firstColumnWidth 12 and a 1-character separator, 68 / 7 = 9.71 rounds to
                        ' 10. Then 12 + 70 = 82 is over 80, so 9 columns are used.
                        availableWidth = MaxLineLength - firstColumnWidth
                        columnsPerBlock = availableWidth / (cellWidth + Len(separator))
                        If (firstColumnWidth + columnsPerBlock * (cellWidth + Len(separator))) > MaxLineLength Then columnsPerBlock = columnsPerBlock - 1
                        ' A very wide first column can make the count zero or negative, so at
                        ' least one column is always printed per block.
                        If columnsPerBlock < 1 Then columnsPerBlock = 1

                        ' The first block covers columns 1 to columnsPerBlock, capped at Bp1Count.
                        firstColumn = 1
                        lastColumn = columnsPerBlock
                        If lastColumn > .Bp1Count Then
                            lastColumn = .Bp1Count
                        End If
                        ' Each pass prints every row, 0..Bp2Count, for the current range of
                        ' columns, then moves to the next range until column Bp1Count has been
                        ' printed.
                        Do
                            For i = 0 To .Bp2Count
                                j = 0
                                ' Column 0 is printed with a leading space and cut to
                                ' firstColumnWidth, so the corner title's own spaces plus this one
                                ' eat into the four extra characters.
                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, j) & Space(firstColumnWidth), firstColumnWidth)

                                For j = firstColumn To lastColumn
                                    ' Each cell is preceded by the separator and cut to cellWidth.
                                    ' A formatted "1234.567" is printed as "1234.5".
                                    lines(UBound(lines)) = lines(UBound(lines)) & separator & Left(cellText(i, j) & Space(cellWidth), cellWidth)
                                Next j

                                ' Each row closes by opening the next slot. After row 0 a second
                                ' slot is added and left empty, so a blank line separates the axis
                                ' labels from the cells.
                                ReDim Preserve lines(UBound(lines) + 1)

                                If i = 0 Then
                                    ReDim Preserve lines(UBound(lines) + 1)
                                End If
                            Next i

                            ' The block that reaches column Bp1Count is the last one. Otherwise
                            ' the next range starts right after the current one.
                            If lastColumn = .Bp1Count Then
                                Exit Do
                            Else

                                wrapped = True
                                ' With Bp1Count = 20 and 9 columns per block, the blocks cover
                                ' columns 1-9, 10-18 and 19-20, and every block repeats all rows
                                ' and the side labels.
                                firstColumn = lastColumn + 1
                                lastColumn = firstColumn + columnsPerBlock - 1
                                If lastColumn > .Bp1Count Then lastColumn = .Bp1Count
                                ' The slot left empty after the last row becomes a blank line
                                ' between blocks, and the next block starts in this new slot.
                                ReDim Preserve lines(UBound(lines) + 1)
                            End If
                        Loop


                    ' Grid whose axes are either shared or stored in the array. There is no
                    ' virtual or evenly spaced variant, and the cells follow whatever axes were
                    ' read from this object.
                    Case 8, 68
                        ReDim cellText(.Bp2Count + 1, .Bp1Count + 1)
                        ReDim cellBinary(.Bp2Count + 1, .Bp1Count + 1)

                        ' gestione assi
                        offset = 0
                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, .byte_inizio.QByte, .byte_inizio.QByte + offset + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        If .ArrayConAssiCondivisi Then
                            ' condivisi 1
                            With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)

                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    ' Inside this With the top labels come from the shared
                                    ' object's own elements, starting at its byte_inizio.QByte
                                    ' with offset still 0.
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i
                            End With
                        Else
                            'Titolo nome variabile
                            For i = 0 To .Bp1Count - 1
                                rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                ' Unlike the other grids, own top-axis labels are trimmed, and own
                                ' side-axis labels below get a trailing backslash.
                                cellText(0, i + 1) = Trim(FORMATTA_VALORE(value, .riga(3).Format))
                                cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                            Next i
                            offset = offset + .Bp1Count
                        End If
                        ' The shared side axis is taken from the object at Bp2SharedAxes_Index,
                        ' using that object's Bp1Count, riga(3) and byte_inizio.
                        If .ArrayConAssiCondivisi Then
                            ' condivisi 2
                            With ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp2SharedAxes_Index)

                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i

                            End With

                        Else
                            'Titolo nome variabile
                            For i = 0 To .Bp2Count - 1
                                rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(.byte_inizio.QByte + i + offset)
                                value = .riga(4).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(4).Format) & "\"
                                cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                            Next i
                            ' With both axes stored in this object, offset is Bp1Count + Bp2Count.
                            ' With shared axes it stays 0, so the cells start at byte_inizio.
                            offset = offset + .Bp2Count
                        End If

                        'Riempio l'array
                        For i = 1 To .Bp2Count
                            For j = 1 To .Bp1Count

                                ' Same row-by-row indexing as the other grid: element
                                ' byte_inizio.QByte + offset + (i - 1) * Bp1Count + (j - 1).
                                byteIndex = .byte_inizio.QByte + offset
                                byteIndex = byteIndex + (i - 1) * .Bp1Count
                                byteIndex = byteIndex + (j - 1)
                                rawValue = ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array(byteIndex)
                                value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)

                                cellText(i, j) = FORMATTA_VALORE(value, .riga(2).Format)
                                cellBinary(i, j) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                            Next j
                        Next i


                        'Titolo righe e colonne
                        'Titolo variabile
                        cornerTitle = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                        cellText(0, 0) = cornerTitle

                        ' The first column is again four characters wider than the corner title.
                        ' This title is always built from the riga names, since this branch has no
                        ' virtual form.
                        firstColumnWidth = Len(cornerTitle) + 4

                        ReDim Preserve lines(UBound(lines) + 1)
                        availableWidth = MaxLineLength - firstColumnWidth
                        ' Same block sizing as the other grids: the quotient is rounded, reduced
                        ' by one if it overflows MaxLineLength, and kept at least 1.
                        columnsPerBlock = availableWidth / (cellWidth + Len(separator))
                        If (firstColumnWidth + columnsPerBlock * (cellWidth + Len(separator))) > MaxLineLength Then columnsPerBlock = columnsPerBlock - 1
                        If columnsPerBlock < 1 Then columnsPerBlock = 1

                        firstColumn = 1
                        lastColumn = columnsPerBlock
                        If lastColumn > .Bp1Count Then
                            lastColumn = .Bp1Count
                        End If
                        ' Same block loop as the other grids: all rows for each column range, a
                        ' blank line after row 0, and a blank line between blocks.
                        Do
                            For i = 0 To .Bp2Count
                                j = 0
                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, j) & Space(firstColumnWidth), firstColumnWidth)

                                For j = firstColumn To lastColumn
                                    lines(UBound(lines)) = lines(UBound(lines)) & separator & Left(cellText(i, j) & Space(cellWidth), cellWidth)
                                Next j
                                ReDim Preserve lines(UBound(lines) + 1)

                                If i = 0 Then
                                    ReDim Preserve lines(UBound(lines) + 1)
                                End If
                            Next i
                            If lastColumn = .Bp1Count Then
                                Exit Do
                            Else

                                ' Reaching this point means more columns remain than fit in one
                                ' block, so wrapped is set for the caller.
                                wrapped = True
                                firstColumn = lastColumn + 1
                                lastColumn = firstColumn + columnsPerBlock - 1
                                If lastColumn > .Bp1Count Then lastColumn = .Bp1Count
                                ReDim Preserve lines(UBound(lines) + 1)
                            End If
                        Loop

                    ' Two-column table like the earlier ones, but every axis and value element is
                    ' fetched through ReadValueFromBytes with a byte address instead of indexing
                    ' Calibration_0based_Array.
                    Case 4, 64, 74

                        ReDim cellText(.Bp1Count, 1)
                        ReDim cellBinary(.Bp1Count, 1)

                        'Assi e nomi variabile
                        If .BpVirtuali Then
                            axisTitle = " # "
                        Else
                            axisTitle = " " & Trim(.riga(3).VarName) & " "
                        End If

                        cellText(0, 0) = Trim(axisTitle)

                        If Len(axisTitle) + 4 > columnWidth Then columnWidth = Len(axisTitle) + 4

                        'Titolo nome variabile
                        valueTitle = " " & Trim(.riga(2).VarName) & " "
                        cellText(0, 1) = Trim(valueTitle)

                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            ' The range passed here ends at byte_inizio.QByte +
                            ' lunghezza_in_bytes.QByte, with no - 1 as in the other branches.
                            rangeStart = .byte_inizio.QByte
                            rangeEnd = .byte_inizio.QByte + .lunghezza_in_bytes.QByte
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, rangeStart, rangeEnd, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        If .ArrayConAssiCondivisi Then

                            ' The shared-axis object itself is passed to ReadValueFromBytes, so
                            ' the addresses use that object's byte_inizio and BytesSingolaVar.
                            Dim sharedAxis As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)
                            With sharedAxis
                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, sharedAxis, .byte_inizio.QByte + i * .BytesSingolaVar, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i
                            End With

                        Else

                            For i = 0 To .Bp1Count - 1
                                'Assi
                                If .BpVirtuali Then
                                    value = i + 1
                                    cellText(i + 1, 0) = value
                                    cellBinary(i + 1, 0) = value
                                Else
                                    ' The own axis is addressed at byte_inizio.QByte + i *
                                    ' BytesSingolaVar, so element i is i element-sizes past the
                                    ' start.
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + i * .BytesSingolaVar, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                End If
                            Next i

                            ' Stored axis elements precede the values, so the value loop skips
                            ' Bp1Count of them.
                            offset = .Bp1Count

                        End If

                        If .BpVirtuali Then offset = 0

                        For i = 0 To .Bp1Count - 1
                            ' Value addresses are byte_inizio.QByte + (i + offset) * 2. With
                            ' byte_inizio 200, Bp1Count 5 and a stored axis, value 0 is read at
                            ' 210 and value 1 at 212.
                            CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + (i + offset) * 2, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                            value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                            cellText(i + 1, 1) = FORMATTA_VALORE(value, .riga(2).Format)
                            cellBinary(i + 1, 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                        Next i

                        'Titolo variabile
                        For i = 0 To .Bp1Count

                            ' Same header, blank line, rows and trailing blank layout as the other
                            ' two-column tables.
                            If i = 0 Then
                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = Left(cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                                ReDim Preserve lines(UBound(lines) + 1)

                            Else

                                ReDim Preserve lines(UBound(lines) + 1)

                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, 0) & Space(columnWidth), columnWidth) & separator & Left(cellText(i, 1) & Space(columnWidth), columnWidth)

                            End If

                        Next i

                        ReDim Preserve lines(UBound(lines) + 1)

                    ' Grid read through ReadValueFromBytes. Axis labels and cells come from byte
                    ' addresses rather than from array elements, with the same top-row and
                    ' side-column arrangement as the other grids.
                    Case 5, 65, 75
                        ReDim cellText(.Bp2Count + 1, .Bp1Count + 1)
                        ReDim cellBinary(.Bp2Count + 1, .Bp1Count + 1)

                        offset = 0
                        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
                            ' offset is 0 here, so the range runs from byte_inizio.QByte to
                            ' byte_inizio.QByte + lunghezza_in_bytes.QByte.
                            rangeStart = .byte_inizio.QByte + offset
                            rangeEnd = .byte_inizio.QByte + (offset + .lunghezza_in_bytes.QByte)
                            If CalibrationGridModule.DownloadCalibrationRange(calibrationIndex, rangeStart, rangeEnd, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                                .GiaLetto = True
                            End If
                        End If

                        'Assi e nomi variabile
                        If .ArrayConAssiCondivisi Then
                            ' condivisi 1
                            Dim sharedAxis As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp1SharedAxes_Index)
                            ' Inside this With the shared top-axis object is both the source of
                            ' the scaling and the object passed to ReadValueFromBytes. Its labels
                            ' are read at its byte_inizio.QByte + i * BytesSingolaVar.
                            With sharedAxis

                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, sharedAxis, .byte_inizio.QByte + i * .BytesSingolaVar, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                Next i
                            End With
                        Else
                            For i = 0 To .Bp1Count - 1
                                If .BpVirtuali Then
                                    value = i + 1
                                    cellText(0, i + 1) = value
                                    cellBinary(0, i + 1) = value
                                Else
                                    ' Own top-axis labels are read at byte_inizio.QByte + (i +
                                    ' offset) * 2. With offset 0, that is every second byte from
                                    ' the start.
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + (i + offset) * 2, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(0, i + 1) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(0, i + 1) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                End If
                            Next i

                            offset = offset + .Bp1Count
                        End If

                        ' The shared side axis is read from the object at Bp2SharedAxes_Index,
                        ' looping to that object's Bp1Count and using its riga(3).
                        If .ArrayConAssiCondivisi Then
                            ' condivisi 2
                            Dim sharedAxis As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(.Bp2SharedAxes_Index)
                            With sharedAxis

                                'Assi
                                For i = 0 To .Bp1Count - 1
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, sharedAxis, .byte_inizio.QByte + i * .BytesSingolaVar, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(3).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(3).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim

                                Next i

                            End With
                        Else
                            'Titolo nome variabile
                            For i = 0 To .Bp2Count - 1
                                If .BpVirtuali Then
                                    value = i + 1
                                    cellText(i + 1, 0) = value
                                    cellBinary(i + 1, 0) = value
                                Else
                                    ' The side axis follows the top axis. With Bp1Count = 4, label
                                    ' i is read at byte_inizio.QByte + (4 + i) * 2.
                                    CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + (i + offset) * 2, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                    value = .riga(4).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                    cellText(i + 1, 0) = FORMATTA_VALORE(value, .riga(4).Format)
                                    cellBinary(i + 1, 0) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                                End If

                            Next i

                            offset = offset + .Bp2Count
                        End If

                        ' With virtual breakpoints no axis bytes are stored, so the cells are
                        ' addressed from byte_inizio.
                        If .BpVirtuali Then offset = 0

                        'Ciclo riga Numero di righe
                        For i = 1 To .Bp2Count

                            For j = 1 To .Bp1Count

                                ' byteIndex counts elements from byte_inizio, and the read below
                                ' doubles it into a byte distance. With offset 7 and Bp1Count 4,
                                ' cell (2, 3) is element 7 + 4 + 2 = 13, read at byte_inizio.QByte
                                ' + 26.
                                byteIndex = offset
                                byteIndex = byteIndex + (i - 1) * .Bp1Count
                                byteIndex = byteIndex + (j - 1)
                                CalibrationGridModule.ReadValueFromBytes(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex), .byte_inizio.QByte + byteIndex * 2, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, rawValue, readFromDevice)
                                value = .riga(2).Scaling.BintoingDouble_X(rawValue, .BytesSingolaVar, .Signed)
                                cellText(i, j) = FORMATTA_VALORE(value, .riga(2).Format)
                                cellBinary(i, j) = SegnaBinario(rawValue, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectIndex)).ToString.Trim
                            Next j

                        Next i


                        'Titolo righe e colonne
                        'Titolo variabile
                        If .BpVirtuali Then
                            cornerTitle = " #\# "
                        Else
                            cornerTitle = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                        End If
                        cellText(0, 0) = cornerTitle

                        firstColumnWidth = Len(cornerTitle) + 4

                        ReDim Preserve lines(UBound(lines) + 1)
                        availableWidth = MaxLineLength - firstColumnWidth
                        ' CShort rounds the quotient the same way as the implicit conversion in
                        ' the other grids before the overflow check.
                        columnsPerBlock = CShort(availableWidth / (cellWidth + Len(separator)))
                        If (firstColumnWidth + columnsPerBlock * (cellWidth + Len(separator))) > MaxLineLength Then columnsPerBlock = columnsPerBlock - 1
                        If columnsPerBlock < 1 Then columnsPerBlock = 1

                        firstColumn = 1
                        lastColumn = columnsPerBlock
                        If lastColumn > .Bp1Count Then
                            lastColumn = .Bp1Count
                        End If
                        ' Same block loop as the other grids; only the source of the cell values
                        ' differs.
                        Do
                            For i = 0 To .Bp2Count
                                j = 0
                                lines(UBound(lines)) = lines(UBound(lines)) & Left(" " & cellText(i, j) & Space(firstColumnWidth), firstColumnWidth)

                                For j = firstColumn To lastColumn
                                    lines(UBound(lines)) = lines(UBound(lines)) & separator & Left(cellText(i, j) & Space(cellWidth), cellWidth)
                                Next j
                                ReDim Preserve lines(UBound(lines) + 1)

                                If i = 0 Then
                                    ReDim Preserve lines(UBound(lines) + 1)
                                End If
                            Next i
                            If lastColumn = .Bp1Count Then
                                Exit Do
                            Else

                                ' Reaching this point means more columns remain than fit in one
                                ' block, so wrapped is set for the caller.
                                wrapped = True
                                firstColumn = lastColumn + 1
                                lastColumn = firstColumn + columnsPerBlock - 1
                                If lastColumn > .Bp1Count Then lastColumn = .Bp1Count
                                ReDim Preserve lines(UBound(lines) + 1)
                            End If
                        Loop

                    ' Types 6, 66, 69, 70 and 71 are matched but do nothing: no cells are built
                    ' and lines and wrapped are left as they were.
                    Case 6


                    Case 66


                    Case 69


                    Case 70


                    Case 71


                End Select

            End With


        End Sub


    End Module
End Namespace
