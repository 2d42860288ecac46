' Reads a calibration table from a connected device into a potentiometer's side grid, follows the
' live operating point on that grid, and writes corrected cell values back with read-back checks.
' LoadCalibrationMetadata fills the axis and data definitions from the database.
' LoadTableAddressesFromDevice resolves the table address and password state, and
' LoadTableIntoGrid calls BuildPotentiometerGrid to download and draw the table.
' UpdateChartsFromAnimation runs each cycle and calls HighlightNearestCell; a Lastdato1/Lastdato2
' value of "no" holds off highlighting until a channel read succeeds. CommitCalibrationChanges
' enables writing, lets QueueModifiedBytes write each control and queue a PendingCalibrationWrite,
' then disables writing and sends the queue.
Imports App.Devices
Imports AppState
Imports BitSequenceConversion
Imports CalibrationNotifications
Imports ControlConfiguration
Imports DeviceLink
Imports Dialogs
Imports DisplayControl
Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary
Imports MelriZa
Imports GallaNor
Imports LandaVik
Imports Nevron.Chart
Imports StreamCopy

Namespace Access
    Module PotentiometerCalibrationModule
        Public DisplayMode As Integer = 1
        Public StatusCode As Integer = 0
        ''' <summary>
        ''' Gets one entry per control whose write succeeded during CommitCalibrationChanges. The
        ''' list is cleared at the start of each commit. Its entries are sent as notifications only
        ''' after all writes are done and write access is disabled again.
        ''' </summary>
        Private PendingWrites As New List(Of PendingCalibrationWrite)

        ''' <summary>
        ''' Pairs a control's calibration passage with the per-byte before/after records that
        ''' WriteAndVerifyBytes gathered for it. QueueModifiedBytes has already filled in the
        ''' passage's changed-area start and size.
        ''' </summary>
        Public Structure PendingCalibrationWrite
            Public CalibrationPassage As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione
            Public ModifiedBytes As GallaNor.EvneZa.ModifiedByteInfo()
        End Structure

        ''' <summary>
        ''' One source line for ParseDelimitedLines. A LineType of 3 marks a line that continues the
        ''' record started on an earlier line.
        ''' </summary>
        Public Structure ParsedLine
            Public LineText As String
            Public LineType As Short
        End Structure

        Public Structure CellIndex
            Public RowIndex As Integer
            Public ColumnIndex As Integer
        End Structure

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a quoted DataTable.Select filter
        ''' literal; for example it's becomes it''s. Nothing is returned unchanged. Every filter
        ''' built in this module passes its values through here.
        ''' </summary>
        Private Function EscapeFilterValue(ByVal value As String) As String
            If value Is Nothing Then Return value
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Adds a margin of one third of b, but never less than 12, to a font size; the result sets
        ''' header and row heights. For b = 9 the margin is 12 and the result is 21. For b = 48 the
        ''' margin is 16 and the result is 64.
        ''' </summary>
        Public Function AddHeaderPadding(ByVal b As Single) As Single
            Dim a As Single
            a = b / 3
            If a < 12 Then a = 12
            AddHeaderPadding = b + a
        End Function

        ''' <summary>
        ''' Rebuilds the grid from device memory. It clears rows and columns, creates
        ''' BreakPoint2_Count rows and BreakPoint1_Count columns, fills the headers from the axis
        ''' bytes and the cells from the data bytes, and mirrors each raw value into the visualized
        ''' vector: row 0 holds the BP1 axis, column 0 the BP2 axis, and cells start at (1,1). It
        ''' returns True only when every read succeeds. A failed read jumps to LBL_EXIT, which still
        ''' restores sizing and visibility.
        ''' </summary>
        Public Function BuildPotentiometerGrid(ByVal Ming As Integer, ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro, ByVal myGrid As DBDataGridView) As Boolean
            Dim N_byte As Integer
            Dim res As Boolean
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim byteBP1 As Integer
            Dim byteBP2 As Integer
            ' A 1-based pair of bytes handed to BytesToLong; index 1 is filled first and index 2
            ' only for two-byte values.
            Dim databyte(2) As Byte
            Dim databuffer() As Byte

            res = False

            Dim MyVariable As Double
            Dim tempLuint As UShort
            Dim offset As Integer
            Dim visibility_vector As Boolean

            Dim tempval As Double
            Dim temp3d As Double

            Dim GridMaxValue As Double   'valore massimo visualizzabile in griglia
            Dim GridStepValue As Double   'incremento di valore fra caselle

            Dim tmp As Double
            Dim formatted_tmp As String
            Dim MyOffset As Integer
            Dim bp2Offset As Integer
            Dim byte1, byte2, byte3, byte4, byte5, byte6, byte7, byte8 As Integer
            Dim readTime As Long
            Dim displayTime As Long
            Dim tickStart As Long
            Dim tickEnd As Long

            ' The grid is hidden while it is rebuilt. Its original visibility is kept here and
            ' restored at LBL_EXIT, combined with DisplayState.IsTooltipShown.
            visibility_vector = myGrid.Visible

            myGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            pot.MySideGridColumHeadersHeight = CInt(AddHeaderPadding(pot.GetSideGridFont().Size))
            myGrid.Visible = False

            ' N_byte is the width of one data cell. Values below 1 are raised to 1 so that the
            ' offsets below stay meaningful. Both axis widths start from it and change only for
            ' shared axes.
            N_byte = pot.NByteSingleValue
            If N_byte < 1 Then
                N_byte = 1
            End If

            byteBP1 = N_byte
            byteBP2 = N_byte

            ApplyGridHeaderStyle(myGrid)

            myGrid.TopLeftHeaderCell.Value = ""

            'cancella la griglia
            myGrid.Rows.Clear()
            myGrid.Columns.Clear()

            ' Exactly one first column is always created, so a one-column table still has a cell.
            ' The loop from 2 below adds the remaining BP1 columns.
            For i = 1 To 1
                myGrid.Columns.Add(Trim(Str(i)), "")
                myGrid.Columns(i - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                pot.SetSideGridColumnWidth((i - 1), 30)
            Next

            'aggiunta di righe libere da alto a basso per le righe BP2
            If pot.BreakPoint2_Count > 0 Then
                ' Rows are added only when BreakPoint2_Count > 0. A table without a second axis
                ' gets BreakPoint2_Count = 1 from LoadBreakPoint2Definition, so it still has one
                ' data row.
                myGrid.Rows.Add(pot.BreakPoint2_Count)

                For i = 0 To myGrid.Rows.Count - 1
                    pot.SetSideGridRowHeight(i, CInt(AddHeaderPadding(pot.GetSideGridFont().Size)))
                Next
            End If

            'aggiunta di colonne libere per BP1
            For j1 = 2 To pot.BreakPoint1_Count
                myGrid.Columns.Add(Trim(Str(j1)), "")
                myGrid.Columns(j1 - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                pot.SetSideGridColumnWidth((j1 - 1), 30)
            Next

            ' With no device name nothing can be read. Exit Function bypasses LBL_EXIT, so the
            ' function returns False and the grid stays hidden with its empty rows and columns.
            If pot.DeviceName = "" Then
                Exit Function
            End If

            ' Both vectors are resized to the axis counts before any Vettore_visualizzato_let call
            ' below writes into them.
            pot.Ridimensiona_vettore_visualizzato(pot.BreakPoint2_Count, pot.BreakPoint1_Count)
            pot.Ridimensiona_vettore_default(pot.BreakPoint2_Count, pot.BreakPoint1_Count)

            ' Formula- and limit-based scalings must be complete before ScaleToDouble converts any
            ' axis or cell value in this method.
            LoadFormulaScalings(ctrl, pot)
            ' A shared buffer addressed by table offset through TabellaGetByte/TabellaLetByte.
            ' Each ReadTableIfDeviceReady call fills only its own byte range, so every range used
            ' later must be read into it first.
            ReDim databuffer(1000000)

            offset = 0
            MyOffset = 0

            ' Non-equispaced tables store their axis values in device memory. Equispaced tables
            ' (the Else branch) get their header labels from the scaling alone.
            If pot.EquiSpaced = False Then

                If pot.BreakPoint3_Exists = False Then

                    ' With shared axes, the BP1 values live at their own offset with their own
                    ' width and do not come before the data. Otherwise they start at
                    ' DataRow_OffsetByte.
                    If pot.SharedAxesBased Then
                        MyOffset = pot.BreakPoint1_SA_Offset
                        byteBP1 = pot.BreakPoint1_SA_NbyteSingleValue
                    Else
                        MyOffset = pot.DataRow_OffsetByte
                    End If

                    ' Reads BreakPoint1_Count values of byteBP1 bytes each. For example, offset
                    ' 100 with 4 values of 2 bytes reads bytes 100..107.
                    If Not ReadTableIfDeviceReady(MyOffset, MyOffset + pot.BreakPoint1_Count * byteBP1 - 1, ctrl, pot, databuffer) Then GoTo LBL_EXIT

                    'scrittura degli headers
                    For i2 = 0 To CShort(pot.BreakPoint1_Count - 1)
                        ' Each 1- or 2-byte axis value is assembled, scaled for the header text,
                        ' and stored raw in row 0 of the visualized vector at column i2 + 1.
                        databyte(1) = pot.TabellaGetByte(MyOffset + i2 * byteBP1, databuffer)
                        If byteBP1 = 2 Then
                            databyte(2) = pot.TabellaGetByte(MyOffset + i2 * byteBP1 + 1, databuffer)
                            ' The device's LSBMSB flag decides which of the two bytes is the high
                            ' one.
                            tempLuint = CUShort(BytesToLong(databyte, byteBP1, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                        Else
                            tempLuint = databyte(1)
                        End If
                        ' ScaleToDouble takes the raw value, the axis scaling or formula, the
                        ' width and the sign. The header shows the result in BreakPoint1_Format.
                        MyVariable = CommonHelpers.ScaleToDouble(tempLuint, pot.BreakPoint1_ScalingOrFormula, byteBP1, pot.BreakPoint1_Signed)
                        myGrid.Columns(i2).HeaderText = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint1_Format)
                        pot.Vettore_visualizzato_let(0, CShort(i2 + 1), tempLuint)
                    Next i2

                    'incremento dell'offset per la successiva lettura
                    If Not pot.SharedAxesBased Then
                        ' Only non-shared axes sit in front of the data, so only they move the
                        ' data start. With 4 two-byte values, offset becomes 8.
                        offset = offset + (pot.BreakPoint1_Count * byteBP1)
                    End If

                    ' The second axis is read only when there is more than one row. A single row
                    ' keeps its empty header.
                    If pot.BreakPoint2_Count > 1 Then

                        bp2Offset = 0

                        If pot.SharedAxesBased Then
                            bp2Offset = pot.BreakPoint2_SA_Offset
                            ' A shared BP2 axis uses its own offset and width, taken from
                            ' CalibrationSharedAxes by LoadBreakPoint2Definition.
                            byteBP2 = pot.BreakPoint2_SA_Nbyte
                        Else
                            ' Non-shared BP2 values follow the BP1 values directly; for example
                            ' 100 + 8 = 108.
                            bp2Offset = pot.DataRow_OffsetByte + offset
                        End If

                        If Not ReadTableIfDeviceReady(bp2Offset, bp2Offset + pot.BreakPoint2_Count * byteBP2 - 1, ctrl, pot, databuffer) Then GoTo LBL_EXIT

                        'scrittura degli headers
                        For i2 = 0 To CShort(pot.BreakPoint2_Count - 1)
                            databyte(1) = pot.TabellaGetByte(bp2Offset + i2 * byteBP2, databuffer)
                            If byteBP2 = 2 Then
                                databyte(2) = pot.TabellaGetByte(bp2Offset + i2 * byteBP2 + 1, databuffer)
                                tempLuint = CUShort(BytesToLong(databyte, byteBP2, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                            Else
                                tempLuint = databyte(1)
                            End If
                            MyVariable = CommonHelpers.ScaleToDouble(tempLuint, pot.BreakPoint2_ScalingOrFormula, byteBP2, pot.BreakPoint2_Signed)
                            myGrid.Rows(i2).HeaderCell.Value = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint2_Format)
                            ' BP2 raw values go into column 0 of the visualized vector at row i2 +
                            ' 1.
                            pot.Vettore_visualizzato_let(CShort(i2 + 1), 0, tempLuint)
                        Next i2

                        'incremento dell'offset per la successiva lettura
                        If Not pot.SharedAxesBased Then
                            ' After both axes, for example 4 BP1 and 3 BP2 values of 2 bytes each,
                            ' offset is 8 + 6 = 14 and the data begin at DataRow_OffsetByte + 14.
                            offset = offset + (pot.BreakPoint2_Count * byteBP2)
                        End If

                    End If

                Else

                    ' With a third axis, the current slice starts with one N_byte-wide value
                    ' holding its BP3 value, so the axes start N_byte further on. In this branch
                    ' both axis widths stay at N_byte.
                    offset = 1 * N_byte

                    ' Byte ranges: byte1..byte2 is the BP3 value, byte3..byte4 the BP1 axis,
                    ' byte5..byte6 the BP2 axis, and byte7..byte8 the data. For DataRow_OffsetByte
                    ' 200, N_byte 1, and 4 by 3 breakpoints, these are 200..200, 201..204,
                    ' 205..207 and 208..219.
                    byte1 = pot.DataRow_OffsetByte
                    byte2 = byte1 + N_byte - 1

                    byte3 = byte2 + 1
                    byte4 = byte3 + pot.BreakPoint1_Count * byteBP1 - 1

                    byte5 = byte4 + 1
                    byte6 = byte5 + pot.BreakPoint2_Count * byteBP2 - 1

                    byte7 = byte6 + 1
                    byte8 = byte7 + pot.BreakPoint1_Count * pot.BreakPoint2_Count * byteBP2 - 1

                    ' Only the three header ranges are read here. The data range is read after the
                    ' branches, using the final offset.
                    If Not ReadTableIfDeviceReady(byte1, byte2, ctrl, pot, databuffer) Then GoTo LBL_EXIT
                    If Not ReadTableIfDeviceReady(byte3, byte4, ctrl, pot, databuffer) Then GoTo LBL_EXIT
                    If Not ReadTableIfDeviceReady(byte5, byte6, ctrl, pot, databuffer) Then GoTo LBL_EXIT

                    ' The BP3 value sits at the very start of the slice.
                    databyte(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte, databuffer)
                    If N_byte = 2 Then
                        databyte(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + 1, databuffer)
                        tempLuint = CUShort(BytesToLong(databyte, N_byte, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                    Else
                        tempLuint = databyte(1)
                    End If

                    ' temp3d is used only in the top-left header text.
                    temp3d = CommonHelpers.ScaleToDouble(tempLuint, pot.BreakPoint3_ScalingOrFormula, N_byte, pot.BreakPoint3_Signed)

                    'scrittura degli headers
                    For i2 = 0 To CShort(pot.BreakPoint1_Count - 1)
                        ' Header bytes are found relative to DataRow_OffsetByte plus offset, which
                        ' already counts the BP3 value.
                        databyte(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte + i2 * byteBP1 + offset, databuffer)
                        If byteBP1 = 2 Then
                            databyte(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + i2 * byteBP1 + offset + 1, databuffer)
                            tempLuint = CUShort(BytesToLong(databyte, byteBP1, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                        Else
                            tempLuint = databyte(1)
                        End If
                        MyVariable = CommonHelpers.ScaleToDouble(tempLuint, pot.BreakPoint1_ScalingOrFormula, byteBP1, pot.BreakPoint1_Signed)
                        myGrid.Columns(i2).HeaderText = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint1_Format)
                        pot.Vettore_visualizzato_let(0, CShort(i2 + 1), tempLuint)
                    Next i2

                    ' offset now covers the BP3 value and the BP1 axis; for example 1 + 4 = 5.
                    offset = offset + (pot.BreakPoint1_Count * byteBP1)

                    ' Each BP2 value read below is followed by offset growing by the BP2 bytes;
                    ' for example 5 + 3 = 8, so the data start at 208, matching byte7.
                    If pot.BreakPoint2_Count > 1 Then

                        'scrittura degli headers
                        For i2 = 0 To CShort(pot.BreakPoint2_Count - 1)
                            databyte(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte + i2 * byteBP2 + offset, databuffer)
                            If byteBP2 = 2 Then
                                databyte(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + i2 * byteBP2 + offset + 1, databuffer)
                                tempLuint = CUShort(BytesToLong(databyte, byteBP2, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                            Else
                                tempLuint = databyte(1)
                            End If
                            MyVariable = CommonHelpers.ScaleToDouble(tempLuint, pot.BreakPoint2_ScalingOrFormula, byteBP2, pot.BreakPoint2_Signed)
                            myGrid.Rows(i2).HeaderCell.Value = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint2_Format)
                            pot.Vettore_visualizzato_let(CShort(i2 + 1), 0, tempLuint)
                        Next i2

                        'incremento dell'offset per la successiva lettura
                        offset = offset + (pot.BreakPoint2_Count * byteBP2)

                    End If

                End If
            Else
                ' Equispaced tables hold no axis bytes. Data therefore begin at
                ' DataRow_OffsetByte, and row 0 and column 0 of the visualized vector are not
                ' filled.
                offset = 0

                tempval = CommonHelpers.ScaleToDouble(CULng(2), pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed) -
                        CommonHelpers.ScaleToDouble(CULng(1), pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed)
                ' Header labels run from the scaled value of raw 0 to the scaled value of raw 255
                ' in BreakPoint1_Count - 1 equal steps. If the scaling maps raw x to x * 0.5 and
                ' there are 6 columns, the step is 127.5 / 5 = 25.5 and the labels are 0, 25.5,
                ' 51, 76.5, 102, 127.5.
                GridMaxValue = CommonHelpers.ScaleToDouble(255, pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed)
                tmp = CommonHelpers.ScaleToDouble(255, pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed) -
                        CommonHelpers.ScaleToDouble(0, pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed)

                GridStepValue = tmp / (pot.BreakPoint1_Count - 1)
                MyVariable = CommonHelpers.ScaleToDouble(0, pot.BreakPoint1_ScalingOrFormula, 1, pot.BreakPoint1_Signed)

                For k = 0 To CShort(pot.BreakPoint1_Count - 1)
                    ' Clamping stops accumulated floating-point error from pushing the last label
                    ' above GridMaxValue.
                    If MyVariable > GridMaxValue Then MyVariable = GridMaxValue
                    myGrid.Columns(k).HeaderText = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint1_Format)
                    MyVariable = MyVariable + GridStepValue
                Next k

                If pot.BreakPoint2_Count > 1 Then

                    tempval = CommonHelpers.ScaleToDouble(CULng(2), pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed) -
                            CommonHelpers.ScaleToDouble(CULng(1), pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed)
                    ' Same label generation as for columns, using the BP2 scaling over raw 0..255
                    ' and BreakPoint2_Count - 1 steps.
                    GridMaxValue = CommonHelpers.ScaleToDouble(255, pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed)
                    tmp = CommonHelpers.ScaleToDouble(255, pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed) -
                            CommonHelpers.ScaleToDouble(0, pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed)

                    GridStepValue = tmp / (pot.BreakPoint2_Count - 1)
                    MyVariable = CommonHelpers.ScaleToDouble(0, pot.BreakPoint2_ScalingOrFormula, 1, pot.BreakPoint2_Signed)

                    For k = 0 To CShort(pot.BreakPoint2_Count - 1)
                        If MyVariable > GridMaxValue Then MyVariable = GridMaxValue
                        myGrid.Rows(k).HeaderCell.Value = StringModule.FORMATTA_VALORE(MyVariable, pot.BreakPoint2_Format)
                        MyVariable = MyVariable + GridStepValue
                    Next k

                End If

            End If

            ' Downloads the whole data block in one read: BreakPoint2_Count * BreakPoint1_Count
            ' cells of N_byte bytes, starting after the axes. For example, 3 * 4 * 2 = 24 bytes
            ' from 114 to 137.
            If Not ReadTableIfDeviceReady((pot.DataRow_OffsetByte + offset), ((pot.DataRow_OffsetByte + offset) + pot.BreakPoint2_Count * pot.BreakPoint1_Count * N_byte - 1), ctrl, pot, databuffer) Then GoTo LBL_EXIT

            'Lettura dei dati e conversione del buffer letto nella matrice dei valori
            readTime = 0
            ' readTime and displayTime add up the milliseconds spent decoding and formatting
            ' cells. They stay local to this method.
            displayTime = 0

            ' Both loops are 1-based to match the vector; the grid indices are j - 1 and k - 1.
            For j = 1 To pot.BreakPoint2_Count

                For k = 1 To pot.BreakPoint1_Count

                    tickStart = My.Computer.Clock.TickCount

                    ' Cells are stored row by row, each row holding BreakPoint1_Count consecutive
                    ' cells. With data at 114, 4 columns and 2 bytes, cell (j=2, k=3) is at 114 +
                    ' 1*4*2 + 2*2 = 126.
                    MyOffset = pot.DataRow_OffsetByte + offset
                    MyOffset = MyOffset + (j - 1) * pot.BreakPoint1_Count * N_byte
                    MyOffset = MyOffset + (k - 1) * N_byte

                    databyte(1) = pot.TabellaGetByte(MyOffset, databuffer)

                    If N_byte = 2 Then
                        databyte(2) = pot.TabellaGetByte(MyOffset + 1, databuffer)
                        tempLuint = CUShort(BytesToLong(databyte, N_byte, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB))
                    Else
                        tempLuint = databyte(1)
                    End If

                    ' The DataRow scaling turns the raw cell into engineering units. The raw value
                    ' is also kept in the vector, so writes and duplicate-breakpoint handling work
                    ' on raw numbers.
                    MyVariable = CommonHelpers.ScaleToDouble(tempLuint, pot.DataRow_Var_ScalingOrFormula, N_byte, pot.DataRow_Signed)

                    tickEnd = My.Computer.Clock.TickCount
                    readTime = readTime + (tickEnd - tickStart)
                    tickStart = My.Computer.Clock.TickCount

                    myGrid.Rows(j - 1).Cells(k - 1).Value = StringModule.FORMATTA_VALORE(MyVariable, pot.DataRow_Var_Format)

                    tickEnd = My.Computer.Clock.TickCount
                    displayTime = displayTime + (tickEnd - tickStart)

                    'assegna il valore letto al vettore di visualizzazione
                    pot.Vettore_visualizzato_let(j, k, tempLuint)

                Next

            Next

            ' The top-left cell takes the data cells' colors, not the header highlight.
            myGrid.TopLeftHeaderCell.Style.ForeColor = DisplayState.HeaderColor
            myGrid.TopLeftHeaderCell.Style.BackColor = DisplayState.CellBackColor

            'scrittura dell'header del TopLeftHeaderCell della griglia
            If pot.BreakPoint2_Count > 1 Then
                ' The label is "BP2 \ BP1" for tables with rows, with "(BP3 :value)" added when a
                ' third axis exists. Single-row tables show only the BP1 label.
                formatted_tmp = " "
                formatted_tmp = formatted_tmp & Trim(pot.BreakPoint2_Label) & " \ " & Trim(pot.BreakPoint1_Label)

                If pot.BreakPoint3_Exists Then formatted_tmp = formatted_tmp & "(" & pot.BreakPoint3_Label & " :" & StringModule.FORMATTA_VALORE(temp3d, pot.BreakPoint3_Format) & ")"

                formatted_tmp = formatted_tmp & " "
                myGrid.TopLeftHeaderCell.Value = formatted_tmp
            Else
                formatted_tmp = " "
                formatted_tmp = formatted_tmp & Trim(pot.BreakPoint1_Label)
                formatted_tmp = formatted_tmp & " "
                myGrid.TopLeftHeaderCell.Value = formatted_tmp
            End If

            'modifica colore celle intestazioni
            myGrid.ColumnHeadersDefaultCellStyle.BackColor = DisplayState.HighlightColor
            myGrid.RowHeadersDefaultCellStyle.BackColor = DisplayState.HighlightColor
            'modifica colore celle VAR
            myGrid.DefaultCellStyle.ForeColor = DisplayState.HeaderColor
            myGrid.DefaultCellStyle.BackColor = DisplayState.CellBackColor

            'salva su vettore_default il valore delle variabili nella griglia
            For j = 0 To CShort(pot.BreakPoint2_Count)
                For k = 0 To CShort(pot.BreakPoint1_Count)
                    ' The default vector becomes a copy of everything just read, including axis
                    ' row 0 and column 0. QueueModifiedBytes later updates single entries after a
                    ' successful write.
                    pot.Vettore_default_let(j, k, pot.Vettore_visualizzato_get(j, k))
                Next
            Next

            ' Hides repeated breakpoints and may copy raw data between vector cells, so it runs
            ' after the default copy has been taken.
            ApplyColumnVisibility(pot, myGrid)

            res = True

' Reached both on success and after any failed read, so sizing and visibility are always restored.
LBL_EXIT:

            ' AutoResizeColumns fits the columns to the new text once; the AllCells mode keeps
            ' fitting them as values change later.
            myGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            myGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            ' The grid is shown again only if it was visible before and
            ' DisplayState.IsTooltipShown is True.
            myGrid.Visible = visibility_vector And DisplayState.IsTooltipShown
            myGrid.Refresh()

            Return res
        End Function

        ''' <summary>
        ''' Row and column headers share the highlight color. BuildPotentiometerGrid sets these
        ''' again after filling the cells.
        ''' </summary>
        Public Sub ApplyGridHeaderStyle(ByRef myGrid As DBDataGridView)
            myGrid.RowHeadersDefaultCellStyle.BackColor = DisplayState.HighlightColor
            myGrid.ColumnHeadersDefaultCellStyle.BackColor = DisplayState.HighlightColor
        End Sub

        ''' <summary>
        ''' Guards every table read. An empty base database name, or an invalid static table start
        ''' address for that device, returns False before any device access. Otherwise
        ''' ReadTableFromEcu reads the bytes. byte1 and byte2 are inclusive offsets relative to
        ''' pot.Iniziotabella.
        ''' </summary>
        Public Function ReadTableIfDeviceReady(ByVal byte1 As Integer, ByVal byte2 As Integer, ByRef ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro, ByRef databuffer As Byte()) As Boolean

            If ctrl.DbMisBasePuro_get() = "" Then
                Return False
            End If

            'controlla che la tabella non abbia indirizzi non ammissibili
            If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() Then
                Return False
            End If

            Return ReadTableFromEcu(byte1, byte2, pot, databuffer)

        End Function

        ''' <summary>
        ''' Loads the table definition for the given calibration type and reference channel. When a
        ''' definition is found, it updates the window's calibration passage and returns True. When
        ''' none is found, it sends copy-data code 1150 if the passage has an object GUID, and
        ''' returns False.
        ''' </summary>
        Public Function LoadCalibrationWithPassword(ByVal mycheckboxval As Boolean, ByVal Redraw_control_from_variable_DbDeviceDiverso As DisplayFormStateClass.Redraw_control_from_variable_DbDeviceDiverso_Type, ByVal ReferencedCalibrationTypeID As String, ByVal ReferencedVar_ReferenceChannel As String, ByVal cat As Short, ByRef pot As Controllo_tipo_potenziometro, ByRef ctrl As CtrlWinClass) As Boolean
            Dim CurveOrMapFoundsReturnValue As Boolean
            If LoadCalibrationMetadata(Redraw_control_from_variable_DbDeviceDiverso, ReferencedCalibrationTypeID, ReferencedVar_ReferenceChannel, ctrl, pot) Then

                CalibrationWindowLoader.UpdateCalibrationPassage(mycheckboxval, ctrl, cat)

                CurveOrMapFoundsReturnValue = True
            Else
                ' The notification is sent only when ECTObjectGUID, turned into a string and
                ' trimmed, is not empty.
                If New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then WindowMessageNotifier.SendCopyDataPayload(ctrl.CalibrazionePassaggio, 1150, Nothing)
                CurveOrMapFoundsReturnValue = False
            End If

            Return CurveOrMapFoundsReturnValue

        End Function

        ''' <summary>
        ''' Resolves where the calibration table lives on the device. When the size or start differs
        ''' from what pot holds, it checks the password before storing the new address, size,
        ''' mapping key, absolute address, byte update delay, page size and read-only flag on pot.
        ''' Each failed lookup exits without changing pot.
        ''' </summary>
        Public Sub LoadTableAddressesFromDevice(ByVal window_index As Integer, ByVal db_mis As String, ByVal ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro)
            Dim eCanName As String = ""
            Dim IndirizzoInizioTabella As AddressS = New AddressS
            Dim ElfFileEndAddress As Long
            Dim TabType As AddressS = New AddressS
            Dim pout_iniziotabella As AddressS = New AddressS
            Dim IndirizzoTabellaAssoluto As AddressS = New AddressS

            ' Device queries are made only while DisplayState.IsTooltipShown is True.
            If Not DisplayState.IsTooltipShown Then
                Exit Sub
            End If

            Dim NcalArraySize As Integer
            Dim cat As Short
            Dim MyAns As MsgBoxResult
            Dim resp_var As Boolean
            Dim cmdlin As String
            Dim keyName As String
            Dim useNewStyleRaster As Boolean
            Dim value_array() As DataRow
            Dim calibrationCount As CalibrationTypeCount
            Dim sizeFlag As Boolean
            Dim InsideCalibrationMode As Boolean
            Dim BoardIsCalibrated As Boolean
            Dim CalibrationUsedFlag As Boolean
            Dim pageSizeFlag As Boolean

            ' SetCurrentDtb must succeed so that the window's
            ' Redraw_control_from_variable_DbDeviceDiverso dataset belongs to db_mis. Every lookup
            ' below reads from that dataset.
            If DisplayState.FormStates(window_index).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, db_mis, MdiController.DeviceXmlStore) Then

                useNewStyleRaster = False
                ' Fills eCanName, the device name used by every address and password call that
                ' follows.
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, useNewStyleRaster, True, True, DisplayState.FormStates(window_index).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(window_index).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, db_mis, eCanName)

                keyName = MdiController.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(DisplayState.FormStates(window_index).Redraw_control_from_variable_DbDeviceDiverso.Dataset)
                cmdlin = MdiController.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(DisplayState.FormStates(window_index).Redraw_control_from_variable_DbDeviceDiverso.Dataset)

                value_array = New DataRow() {}
                calibrationCount = Nothing

                ' value_array receives the MemoryMap rows for CalibrationType_Map.
                MdiController.DeviceXmlStore.RicavaInsiemi_download_upload_editable_exportable(DisplayState.FormStates(window_index).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("MemoryMap"), LorneNex.SoftwareCategory.CalibrationType_Map, "", value_array, calibrationCount)

                ' Only the first category is handled. cat - 1 indexes value_array, so at least one
                ' row is required.
                cat = 1

                If value_array.Length < cat Then
                    ' With no MemoryMap row for the category, message 31 is shown with the
                    ' category number and nothing is loaded.
                    MyAns = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 31, New String() {Str(cat)})
                    Exit Sub
                End If

                ' TabType comes from value_array(0); with cat = 1 this is the same row as the
                ' table start below. It is used only in the absolute-address arithmetic.
                TabType = MdiController.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(DisplayState.IsTooltipShown, eCanName, value_array(0), "XA_AMMStartAddress")

                If Not TabType.IsOK() Then
                    Exit Sub
                End If

                IndirizzoInizioTabella = MdiController.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(DisplayState.IsTooltipShown, eCanName, value_array(cat - 1), "XA_AMMStartAddress")

                If Not IndirizzoInizioTabella.IsOK() Then
                    Exit Sub
                End If

                sizeFlag = False
                ' NcalArraySize receives the table length. A failed lookup leaves pot unchanged.
                If Not MdiController.ServerNodes(0).ECTCommObj.GetLunghezzaTabella(DisplayState.IsTooltipShown, value_array(cat - 1), eCanName, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", NcalArraySize, sizeFlag) Then
                    Exit Sub
                End If

                ' Parola_richiesta records whether a password check is needed for this table. When
                ' it is, pout_iniziotabella must hold a valid address.
                pot.Parola_richiesta = MdiController.ServerNodes(0).ECTCommObj.CheckEuroCondition(value_array(cat - 1), eCanName, GallaNor.EvneZa.GetMapDcpOrLegacyDefault(cmdlin), pout_iniziotabella)
                If pot.Parola_richiesta Then
                    If Not pout_iniziotabella.IsOK() Then
                        ' A password is needed but the reference address is invalid, so message 32
                        ' is shown and nothing is loaded.
                        MyAns = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 32, New String() {})
                        Exit Sub
                    End If

                    ' The absolute address is the table start minus the difference between TabType
                    ' and pout_iniziotabella; if that would be negative, the address is reset with
                    ' Initialize(). Example: 0x8000 - 0x2000 = 0x6000, so a start of 0x7000 gives
                    ' 0x1000, and a start of 0x5000 gives a reset address.
                    ElfFileEndAddress = CLng(TabType.ReadOnlyAddressValue()) - CLng(pout_iniziotabella.ReadOnlyAddressValue())

                    If IndirizzoInizioTabella.ReadOnlyAddressValue() < ElfFileEndAddress Then
                        IndirizzoTabellaAssoluto.Initialize()
                    Else
                        IndirizzoTabellaAssoluto.SetAddress(CULng(IndirizzoInizioTabella.ReadOnlyAddressValue() - ElfFileEndAddress))
                    End If
                End If

                ' Same size and same start as already loaded: nothing to do, and the stored fields
                ' and password state are kept.
                If pot.NumBytesTabella = NcalArraySize And pot.Iniziotabella = IndirizzoInizioTabella.ReadOnlyAddressValue() Then
                Else
                    resp_var = False

                    If pot.Parola_richiesta Then

                        InsideCalibrationMode = False
                        BoardIsCalibrated = False
                        CalibrationUsedFlag = False

                        ' Check_Parola_Tabelle compares the device password with the current one.
                        ' Through ByRef flags it also reports whether calibration mode is active
                        ' and whether the board is calibrated.
                        If MdiController.CalibrationEditor.Check_Parola_Tabelle(MdiController.MdiForm.Text, DisplayState.IsTooltipShown, MdiController.ServerNodes(0).ECTCommObj, eCanName, IndirizzoTabellaAssoluto.ReadOnlyAddressValue(), cat, MdiController.MenuDataSet, DisplayState.TitleText, False, InsideCalibrationMode, BoardIsCalibrated, CalibrationUsedFlag) Then

                            resp_var = True

                            ' On success the map is opened with keyName, and the selector variable
                            ' and offset are refreshed for this window.
                            MdiController.ServerNodes(0).ECTCommObj.ApriMappa(eCanName, keyName, CInt(cat), DisplayState.IsTooltipShown)

                            BitSequenceHelper.Update_SELECTOR_VARIABLE_VALUE_AND_OFFSET_Into_REDRAW_CONTROL(window_index, eCanName, LorneNex.SoftwareCategory.CalibrationType_Map, cat, ctrl.StoreDescriptorName)

                            ' When the board is already calibrated, a password-changed notice is
                            ' sent for this category to the display message manager.
                            If BoardIsCalibrated Then LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(LorneNex.SoftwareCategory.CalibrationType_Map, CInt(cat), WindowMessageNotifier.DisplayMessageManagerName())

                            ctrl.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True

                        Else
                            'la password viene richiesta all'utente visto che quella attuale non corrisponde a quella della scheda
                            resp_var = False

                            ' The password flag is cleared only outside calibration mode; inside
                            ' it, the flag keeps its earlier value.
                            If Not InsideCalibrationMode Then ctrl.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = False

                        End If

                    End If

                    ' New table data are stored only when no password is needed or the check
                    ' passed.
                    If Not pot.Parola_richiesta Or resp_var Then
                        pot.DeviceName = eCanName
                        pot.Iniziotabella = IndirizzoInizioTabella.ReadOnlyAddressValue()
                        pot.NumBytesTabella = NcalArraySize
                        pot.ContenutoCampoPerAperturaMappa = keyName
                        pot.IndirizzoAssolutoWwTabSelezionata = CType(IndirizzoTabellaAssoluto.Clone(), AddressS)

                        pageSizeFlag = False
                        ' The byte update delay, page size and read-only flag all come from the
                        ' same MemoryMap row as the address.
                        pot.POT_ByteUpdateDelay = CLng(ZenbeDor.ByteUpdateDelayFromOpenedDatabase(value_array(cat - 1), ""))
                        pot.POT_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(value_array(cat - 1), "", pageSizeFlag)

                        pot.ReadOnlyCalibration = ZenbeDor.ReadOnlyFromOpenedDatabase(value_array(cat - 1))
                    End If

                End If

            End If
        End Sub

        ''' <summary>
        ''' Prepares and draws the table for the current state. When online with a mapping key, it
        ''' validates the password and opens the mapping first; with no key it proceeds directly;
        ''' when offline, res stays False and nothing is drawn. For cuboids, DataRow_OffsetByte is
        ''' switched to the start of slice Bp_3d_corrente, which is what makes
        ''' BuildPotentiometerGrid read that slice.
        ''' </summary>
        Public Function LoadTableIntoGrid(ByVal window_index As Integer, ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro, ByVal myGrid As DBDataGridView) As Boolean
            Dim res As Boolean
            Dim ValvarEStringa_ING As String
            Dim mappingOpened As Boolean

            res = False

            If DisplayState.IsTooltipShown Then
                ' An empty mapping key means no mapping step is needed and the table can be drawn
                ' at once.
                If pot.ContenutoCampoPerAperturaMappa <> "" Then
                    ValvarEStringa_ING = CalibrationWindowLoader.GetWindowTitle(ctrl)
                    mappingOpened = False
                    res = BitSequenceHelper.ValidatePasswordAndOpenMapping(window_index, pot.DeviceName, LorneNex.SoftwareCategory.CalibrationType_Map, ctrl.StoreDescriptorName, 1, pot.ContenutoCampoPerAperturaMappa, pot.Parola_richiesta, pot.IndirizzoAssolutoWwTabSelezionata, ValvarEStringa_ING, False, mappingOpened)
                Else
                    res = True
                End If
            End If

            ' The slice offset is switched even when res is False, so it already points at the
            ' current slice on the next call.
            If pot.BreakPoint3_Exists Then
                pot.DataRow_OffsetByte = pot.Get_break_3d_byte_inizio(pot.Bp_3d_corrente)
            End If

            If res Then
                ' The grid is built only after a successful check.
                LoadTableIntoGrid = BuildPotentiometerGrid(window_index, ctrl, pot, myGrid)
            Else
                LoadTableIntoGrid = False
            End If

        End Function

        ''' <summary>
        ''' Reloads a potentiometer's calibration binding when it is not yet usable. If the password
        ''' state allows, it loads the table definition, the third-axis values and the current
        ''' slice, resets highlight tracking and places the control again. PuntatoreAMMAPModificato
        ''' reports whether the control was placed again. cat is passed on to
        ''' LoadCalibrationWithPassword.
        ''' </summary>
        Public Sub RefreshCalibrationWindow(ByVal mycheckboxval As Boolean, ByRef ctrl As CtrlWinClass, ByVal cat As Short, Optional ByVal potenziometroNonFunzionante As Boolean = False, Optional ByRef PuntatoreAMMAPModificato As Boolean = False)
            Dim ritorno_store_potenziometro As Boolean
            Dim myindex As Short
            Dim myVariable As Boolean
            Dim ctrl_potenziometro As Controllo_tipo_potenziometro
            Dim placed As Boolean

            ' Reset first, so every path that does not place the control reports no change.
            PuntatoreAMMAPModificato = False

            myindex = ctrl.windowindex
            ctrl_potenziometro = DisplayState.DisplayForms(ctrl.windowindex).GetPotentiometerControl(ctrl.MyKeyInCollection, myVariable)

            ' VB's And binds tighter than Or, so this reads (PotArrayType = 0 And password) Or
            ' Iniziotabella = 0 Or table not loaded. A zero start address alone is enough to
            ' enter.
            If ctrl_potenziometro.PotArrayType = 0 And DeviceLinkModule.HasCalibrationPassword(ctrl) Or ctrl_potenziometro.Iniziotabella = 0 Or ctrl_potenziometro.TabellaCollegatacaricataCorrettamente = False Then

                ' With no start address yet, the address reload below has to run. The caller's
                ' flag is overridden for this call only, since it is passed ByVal.
                If ctrl_potenziometro.Iniziotabella = 0 Then
                    potenziometroNonFunzionante = False
                End If

                If DisplayState.FormStates(myindex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, ctrl.DbMisCompleto_get(), MdiController.DeviceXmlStore) Then

                    ' May rebind or clear StoreDescriptorName before HasValidCalibrationType
                    ' checks it.
                    ResolveCalibrationType(myindex, DisplayState.FormStates(myindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, ctrl)

                    If HasValidCalibrationType(DisplayState.FormStates(myindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, ctrl) Then

                        If Not potenziometroNonFunzionante Then
                            ' Table addresses are reloaded only when the device reports a valid
                            ' static table start and the control has a calibration password.
                            Dim IndirizzoInizioTabella As AddressS = MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(DisplayState.IsTooltipShown, ctrl.DbMisBasePuro_get(), False, True)
                            If IndirizzoInizioTabella.IsOK() And DeviceLinkModule.HasCalibrationPassword(ctrl) Then
                                LoadTableAddressesFromDevice(ctrl.windowindex, ctrl.DbMisCompleto_get(), ctrl, ctrl_potenziometro)
                            End If
                        End If

                        ' Set by LoadTableAddressesFromDevice or ResetPasswordPotentiometer. When
                        ' it is False, the side grid is hidden instead of loaded.
                        If ctrl.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk Then
                            Dim key As String

                            ' The channel key depends on addressing: the factory name for
                            ' ElfOriented devices, otherwise the static table index as text. It
                            ' must match the Var_ReferenceChannel values used in the
                            ' LoadCalibrationMetadata filters.
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                                key = Trim(ctrl.VarAddressAndSize.VarSource.FactoryName)
                            Else
                                key = Trim(CStr(ctrl.VarAddressAndSize.VarSource.StaticTableIndex))
                            End If

                            ' The trimmed descriptor name is the calibration type ID searched for
                            ' in the tables.
                            ritorno_store_potenziometro = LoadCalibrationWithPassword(mycheckboxval, DisplayState.FormStates(myindex).Redraw_control_from_variable_DbDeviceDiverso, Trim(ctrl.StoreDescriptorName), key, cat, ctrl_potenziometro, ctrl)

                            If ritorno_store_potenziometro Then
                                ReadBreakPoint3Values(ctrl)
                                ' Third-axis values are read before the nearest slice is chosen.
                                ' Without a third axis the index is -1.
                                ctrl_potenziometro.Bp_3d_corrente = FindNearestBreakPoint3Index(ctrl)

                                ctrl_potenziometro.Lastdato1 = "no"                   'variabile che tiene in memoria l'ultimo dato scritto
                                ctrl_potenziometro.Lastdato2 = "no"                   'variabile che tiene in memoria l'ultimo dato scritto
                                ' Row and column 0 plus the "no" markers make HighlightNearestCell
                                ' start over once a reference read succeeds.
                                ctrl_potenziometro.UltimaRigaModificata = 0
                                ctrl_potenziometro.UltimaColonnaModificata = 0

                                ' -1 is below the correction types 1..3, so ComputeCorrectedValue
                                ' returns False and no correction is offered until the value is
                                ' set again.
                                ctrl.CorrectionTypeDaDDBReadOnly = -1

                                DeviceLinkModule.ResolveReferenceChannel(ctrl, ctrl_potenziometro)

                                If Not potenziometroNonFunzionante Then
                                    placed = False
                                    ' PlaceControl places the control again on its window;
                                    ' PuntatoreAMMAPModificato tells the caller this happened.
                                    DisplayState.DisplayForms(ctrl.windowindex).PlaceControl(True, ctrl, -1, placed, True, True, False)
                                    PuntatoreAMMAPModificato = True
                                Else
                                    'reinizializzo il tipo del potenziometro, che nel caso di tabella 1x1 è sempre 0 e quindi statico
                                    ctrl_potenziometro.PotArrayType = 0
                                End If

                                DisplayState.FormStates(ctrl.windowindex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
                            End If
                        Else
                            ' Without a valid password, the side grid is hidden and its layout
                            ' column is collapsed to width 0.
                            ctrl_potenziometro.MySideGrid.Visible = False
                            ctrl_potenziometro.SetMainLayoutColumnStyleWidth(1, 0)
                        End If

                    Else
                        ' A descriptor that is not a valid calibration type also turns off
                        ' correction.
                        ctrl.CorrectionTypeDaDDBReadOnly = -1
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Moves the highlight to the cell whose headers are nearest the current operating point
        ''' (Dato1 on the BP1 axis, Dato2 on the BP2 axis). It colors the cell by edit state and
        ''' scrolls so the cell sits inside the view. Nothing is done while the rounded values and
        ''' the color match the last call.
        ''' </summary>
        Public Sub HighlightNearestCell(ByRef ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro, ByRef myGrid As DBDataGridView, ByRef Indicepass As Short, ByRef Dato1 As Double, ByRef Dato2 As Double)

            ' Nothing is highlighted before the window is loaded or while the map is hidden.
            If DisplayState.FormStates(ctrl.windowindex).Loaded = False Then Exit Sub
            If ctrl.StoreMapVisibility Then

                Dim Val_punt As Double
                Dim Val_punt_2 As Double
                Dim k1, j1 As Short
                Dim trov_j, trov_k As Short
                Dim RT1, RT2 As Short
                Dim valuta As Double
                Dim valuta_2 As Double

                Dim dummydouble_p1 As Double
                Dim dummylong_c1 As ULong
                Dim dummydouble_p2 As Double
                Dim dummylong_c2 As ULong

                Dim Mylocalcolor As Color = DisplayState.BackColor

                Dim formatted_Dato1 As String
                Dim formatted_Dato2 As String

                Dim Point_BackColor As Color

                ' Color rule: link off, storing disabled or a read-only table gives ForeColor; a
                ' correction type outside 1..3 gives AlertColor; a correction that changes the
                ' value gives SelectionColor; otherwise GridColor.
                If Not DeviceLinkModule.LinkEnabled Or Not ctrl.StoreToCalibration1Enable Or pot.ReadOnlyCalibration Then
                    Point_BackColor = DisplayState.ForeColor
                Else
                    If ctrl.CorrectionTypeDaDDBReadOnly < 1 Or ctrl.CorrectionTypeDaDDBReadOnly > 3 Then
                        Point_BackColor = DisplayState.AlertColor
                    ElseIf ComputeCorrectedValue(ctrl, dummydouble_p1, dummylong_c1, dummydouble_p2, dummylong_c2) Then 'verifica se il punto è effettivamente modificabile
                        Point_BackColor = DisplayState.SelectionColor
                    Else
                        Point_BackColor = DisplayState.GridColor
                    End If
                End If

                ' Formatting to one decimal means small moves are ignored by the check below; for
                ' example 12.34 and 12.31 both become 12.3.
                formatted_Dato1 = StringModule.NUM_to_STRINGA_formato(Dato1, "########0" & ".0")
                formatted_Dato2 = StringModule.NUM_to_STRINGA_formato(Dato2, "########0" & ".0")

                ' The header search runs only when the rounded operating point or the color
                ' changed since the last call.
                If pot.Lastdato1 <> formatted_Dato1 Or pot.Lastdato2 <> formatted_Dato2 _
                    Or pot.UltimoColoreSfondoEvidenziato <> Point_BackColor Then

                    ' Starting from Double.MinValue makes the first header scanned always win the
                    ' first comparison.
                    Val_punt = Double.MinValue
                    Val_punt_2 = Double.MinValue

                    RT1 = CShort(myGrid.Rows.Count - 1)
                    RT2 = CShort(myGrid.Columns.Count - 1)

                    'ricerca BP1
                    For k1 = RT2 To 0 Step -1
                        ' Val parses the formatted header text back to a number, reading up to the
                        ' first character it cannot interpret.
                        valuta = Val(myGrid.Columns(k1).HeaderCell.Value)
                        If Math.Abs(valuta - Dato1) < Math.Abs(Val_punt - Dato1) Then
                            Val_punt = valuta
                            trov_k = k1
                        End If
                    Next k1
                    ' With a single row there is no second axis, and trov_j stays at its initial
                    ' 0.
                    If RT1 > 0 Then
                        'ricerca BP2
                        For j1 = RT1 To 0 Step -1
                            valuta_2 = Val(myGrid.Rows(j1).HeaderCell.Value)
                            If Math.Abs(valuta_2 - Dato2) < Math.Abs(Val_punt_2 - Dato2) Then
                                Val_punt_2 = valuta_2
                                trov_j = j1
                            End If
                        Next j1
                    End If

                    If trov_j = pot.UltimaRigaModificata And trov_k = pot.UltimaColonnaModificata And pot.UltimoColoreSfondoEvidenziato = Point_BackColor Then
                        'Dato1 e Dato2 praticamente non sono variati
                    Else

                        ' The previous cell gets its normal colors back before the new one is
                        ' painted.
                        ClearHighlightedCell(ctrl, pot, myGrid, Indicepass)

                        ' The cell text takes DisplayState.BackColor and the fill takes the state
                        ' color chosen above.
                        myGrid.Rows(trov_j).Cells(trov_k).Style.ForeColor = Mylocalcolor
                        myGrid.Rows(trov_j).Cells(trov_k).Style.BackColor = Point_BackColor

                        pot.UltimoColoreSfondoEvidenziato = Point_BackColor

                        Dim ColumnScrollingVelocity As Integer
                        Dim RowScrollingVelocity As Integer

                        Dim DeltaColumn As Integer
                        Dim DeltaRow As Integer

                        Dim PrevRow As Integer
                        Dim PrevColumn As Integer

                        ' RowScrollingVelocity is the number of rows that fit in the grid minus
                        ' one, and stays 7 if the calculation throws. A height of 200 with row
                        ' height 20 gives 9 and DeltaRow 4, so the first shown row is four above
                        ' the highlighted one.
                        RowScrollingVelocity = 7
                        Try
                            RowScrollingVelocity = CInt(pot.MySideGridHeight / pot.GetSideGridRowHeight(myGrid.RowCount - 1)) - 1
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try

                        ' Columns scroll by the fixed step in DisplayState.ColumnScrollStep.
                        ColumnScrollingVelocity = DisplayState.ColumnScrollStep

                        DeltaRow = (RowScrollingVelocity - 1) \ 2
                        DeltaColumn = (ColumnScrollingVelocity - 1) \ 2

                        ' The offsets are capped at the cell index. When they become equal, the
                        ' next check fails and the highlighted row or column itself becomes the
                        ' first one displayed.
                        If DeltaRow > trov_j Then DeltaRow = trov_j
                        If DeltaColumn > trov_k Then DeltaColumn = trov_k

                        PrevRow = trov_j
                        If trov_j > DeltaRow Then
                            ' The offset row or column is used only if it is visible, since rows
                            ' and columns hidden by ApplyColumnVisibility cannot be the first
                            ' displayed cell.
                            If myGrid.Rows(trov_j - DeltaRow).Visible Then
                                PrevRow = trov_j - DeltaRow
                            End If
                        End If

                        PrevColumn = trov_k
                        If trov_k > DeltaColumn Then
                            If myGrid.Columns(trov_k - DeltaColumn).Visible Then
                                PrevColumn = trov_k - DeltaColumn
                            End If
                        End If

                        ' Setting FirstDisplayedCell can throw; the error is only logged and the
                        ' highlight stays.
                        If myGrid.Rows(PrevRow).Cells(PrevColumn).Visible Then
                            Try
                                myGrid.FirstDisplayedCell = myGrid.Rows(PrevRow).Cells(PrevColumn)
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try
                        End If

                        ' Stored so that ClearHighlightedCell and QueueModifiedBytes know which
                        ' cell is current.
                        pot.UltimaRigaModificata = trov_j
                        pot.UltimaColonnaModificata = trov_k

                    End If
                    ' Saved after every search, even when the cell stayed the same, so small moves
                    ' within one cell do not start the search again.
                    pot.Lastdato1 = StringModule.NUM_to_STRINGA_formato(Dato1, "########0" & ".0")
                    pot.Lastdato2 = StringModule.NUM_to_STRINGA_formato(Dato2, "########0" & ".0")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Computes the corrected value for the highlighted cell and writes it to the device, along
        ''' with any hidden cells that share its breakpoint. It then queues a
        ''' PendingCalibrationWrite holding every byte change. CommitCalibrationChanges calls it for
        ''' each eligible control while write access is enabled.
        ''' </summary>
        Public Sub QueueModifiedBytes(ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro)
            Dim valOBJELF_OUTOFLIMITS As Boolean
            Dim i1 As Short
            Dim j1 As Short
            Dim idtg As Short
            Dim idsg As Short
            Dim dato1_double As Double
            Dim dato1_int As ULong
            Dim dato2_double As Double
            Dim dato2_int As ULong

            If ComputeCorrectedValue(ctrl, dato1_double, dato1_int, dato2_double, dato2_int) Then
                ' The store command stays disabled until CommitCalibrationChanges turns it back on
                ' at its exit label.
                If MdiController.MdiForm.StoreCommandEnabled Then MdiController.MdiForm.StoreCommandEnabled = False
                i1 = CShort(pot.UltimaRigaModificata)
                j1 = CShort(pot.UltimaColonnaModificata)
                ' Grid positions are 0-based, while vector and write indices are 1-based, hence
                ' the + 1.
                idsg = CShort(i1 + 1)
                idtg = CShort(j1 + 1)

                ' naugur starts empty and grows by NByteSingleValue entries with each
                ' WriteAndVerifyBytes call.
                Dim naugur() As GallaNor.EvneZa.ModifiedByteInfo = {}
                WriteCellValue(pot, ctrl, dato1_double, dato2_double, idsg, idtg, naugur, True, valOBJELF_OUTOFLIMITS)

                'scrive anche le celle precedenti nascoste
                Dim i11 As Short
                ' Rows hidden by ApplyColumnVisibility above the edited row share its breakpoint
                ' and get the same value. Example: editing grid row 3 (idsg 4), with rows 2 and 1
                ' hidden and row 0 visible, writes vector rows 3 and 2 and stops at 1.
                For i11 = CShort(idsg - 1) To 1 Step -1
                    If pot.MySideGrid.Rows(i11 - 1).Visible Then
                        Exit For
                    End If

                    WriteCellValue(pot, ctrl, dato1_double, dato2_double, i11, idtg, naugur, True, valOBJELF_OUTOFLIMITS)
                Next i11

                Dim j11 As Short
                ' The same is done for hidden columns to the left of the edited cell, stopping at
                ' the first visible one.
                For j11 = CShort(idtg - 1) To 1 Step -1
                    If pot.MySideGrid.Columns(j11 - 1).Visible Then
                        Exit For
                    End If

                    WriteCellValue(pot, ctrl, dato1_double, dato2_double, idsg, j11, naugur, True, valOBJELF_OUTOFLIMITS)
                Next

                ' When both the previous row and the previous column are hidden, every cell above
                ' and to the left is written, including the corner of the hidden block.
                If idtg > 1 And idsg > 1 Then
                    If Not pot.MySideGrid.Columns(idtg - 1 - 1).Visible And Not pot.MySideGrid.Rows(idsg - 1 - 1).Visible Then

                        For j11 = CShort(idtg - 1) To 1 Step -1
                            For i11 = CShort(idsg - 1) To 1 Step -1
                                WriteCellValue(pot, ctrl, dato1_double, dato2_double, i11, j11, naugur, True, valOBJELF_OUTOFLIMITS)
                            Next
                        Next
                    End If
                End If

                ' valOBJELF_OUTOFLIMITS holds the result of the last WriteCellValue. An
                ' out-of-range value or a failed write there skips the grid update and the
                ' notification.
                If Not valOBJELF_OUTOFLIMITS Then
                    If pot.MySideGrid.Visible Then
                        ' Only the edited cell's text is updated, formatted like the other data
                        ' cells.
                        pot.MySideGrid.Rows(i1).Cells(j1).Value = StringModule.FORMATTA_VALORE(dato2_double, pot.DataRow_Var_Format)
                    End If

                    Dim calibrationPassage As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione = ctrl.CalibrazionePassaggio
                    ' The changed area covers the whole data block. Its start is the table start
                    ' plus the data offset and its size is DataRow_Size; for example 0x1000 + 114
                    ' and 24 bytes.
                    calibrationPassage.ChangedMemoryAreaStartAddress = CUInt(pot.Iniziotabella + pot.DataRow_OffsetByte)
                    calibrationPassage.ChangedMemoryAreaSize = pot.DataRow_Size

                    Dim pendingWrite As PendingCalibrationWrite
                    pendingWrite.CalibrationPassage = calibrationPassage
                    pendingWrite.ModifiedBytes = naugur

                    PendingWrites.Add(pendingWrite)

                    ' Only the edited cell is copied into the default vector, making it the new
                    ' baseline.
                    pot.Vettore_default_let(idsg, idtg, pot.Vettore_visualizzato_get(idsg, idtg))
                End If

            End If
        End Sub

        ''' <summary>
        ''' Restores the normal colors of the cell recorded in
        ''' UltimaRigaModificata/UltimaColonnaModificata. It first checks that the window is loaded,
        ''' the map is visible and the indices lie inside the grid.
        ''' </summary>
        Public Sub ClearHighlightedCell(ByRef ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro, ByRef myGrid As DBDataGridView, ByVal Indicepass As Short)
            'Questa function è chiamata esclusivamente dalla visualizzazione MAPPA.

            If DisplayState.FormStates(Indicepass).Loaded = False Then Exit Sub
            If ctrl.StoreMapVisibility Then

                ' The bounds check matters after a rebuild that left fewer rows or columns than
                ' before.
                If pot.UltimaRigaModificata >= 0 And pot.UltimaRigaModificata < myGrid.Rows.Count _
                    And (pot.UltimaColonnaModificata >= 0 And pot.UltimaColonnaModificata < myGrid.Columns.Count) Then

                    ' HeaderColor text on a CellBackColor fill are the same defaults
                    ' BuildPotentiometerGrid sets for data cells.
                    myGrid.Rows(pot.UltimaRigaModificata).Cells(pot.UltimaColonnaModificata).Style.ForeColor = DisplayState.HeaderColor
                    myGrid.Rows(pot.UltimaRigaModificata).Cells(pot.UltimaColonnaModificata).Style.BackColor = DisplayState.CellBackColor
                End If

            End If

        End Sub

        ''' <summary>
        ''' Converts the old value (Dato1) and the new value (Dato2) from engineering units to
        ''' device bytes. It writes the new bytes at the cell's table offset with a read-back check,
        ''' then stores the new raw value in the visualized vector. idsg is the 1-based row and idtg
        ''' the 1-based column. When Scrive_Effettivamente_su_ECU is False, only the vector is
        ''' updated.
        ''' </summary>
        Public Sub WriteCellValue(ByRef ptr_pot As Controllo_tipo_potenziometro, ByRef ctrl As CtrlWinClass, ByVal Dato1 As Double, ByVal Dato2 As Double, ByVal idsg As Short, ByVal idtg As Short, ByRef naugur() As GallaNor.EvneZa.ModifiedByteInfo, ByVal Scrive_Effettivamente_su_ECU As Boolean, ByRef valOBJELF_OUTOFLIMITS As Boolean)
            Dim headerOffset As Integer
            Dim DatoIN As ULong
            Dim MyByteIN As ULong
            Dim before_bytes(10) As Byte
            Dim set_bytes(10) As Byte
            Dim dato_temp As Boolean

            valOBJELF_OUTOFLIMITS = False

            If ptr_pot.EquiSpaced = False Then

                If Not ptr_pot.BreakPoint3_Exists Then

                    ' In this branch the data follow the BP1 axis and, when present, the BP2 axis.
                    ' With shared axes nothing comes before them.
                    headerOffset = 0

                    ' Both indices 0 would address the corner entry, which holds no cell value.
                    If idsg = 0 And idtg = 0 Then
                        Exit Sub
                    End If

                    If Not ptr_pot.SharedAxesBased Then
                        ' With 4 BP1 and 3 BP2 values of 2 bytes, headerOffset = 8 + 6 = 14.
                        headerOffset = headerOffset + ptr_pot.BreakPoint1_Count * ptr_pot.NByteSingleValue
                        If ptr_pot.BreakPoint2_Exists Then
                            headerOffset = headerOffset + ptr_pot.BreakPoint2_Count * ptr_pot.NByteSingleValue
                        End If
                    End If

                    'Conversione dato da Ingegneristico a Binario
                    dato_temp = False
                    ' Dato1 is converted only to fill before_bytes for the change record; the
                    ' write itself uses set_bytes.
                    MyByteIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato1, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                    SplitValueToBytes(MyByteIN, CByte(ptr_pot.NByteSingleValue), before_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                    ' SplitValueToBytes resets valOBJELF_OUTOFLIMITS each time, so after both
                    ' calls it reflects only the new value.
                    dato_temp = False
                    DatoIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato2, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                    SplitValueToBytes(DatoIN, CByte(ptr_pot.NByteSingleValue), set_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                    If Scrive_Effettivamente_su_ECU Then
                        ' The cell address is data offset + ((row-1) * columns + (column-1)) *
                        ' width + headerOffset. With offset 100, 4 columns, 2 bytes, headerOffset
                        ' 14, row 2 and column 3, this is 100 + (4 + 2) * 2 + 14 = 126.
                        If WriteAndVerifyBytes(ctrl.windowindex, ptr_pot, ptr_pot.DataRow_OffsetByte + ((idsg - 1) * ptr_pot.BreakPoint1_Count + (idtg - 1)) * ptr_pot.NByteSingleValue + headerOffset,
                            before_bytes, set_bytes, naugur, ptr_pot.NByteSingleValue) = False Then
                            ' On failure an error naming the device is shown, and the
                            ' out-of-limits flag also signals the failure, so QueueModifiedBytes
                            ' skips the notification.
                            ShowWriteError(ptr_pot.DeviceName)
                            valOBJELF_OUTOFLIMITS = True
                            Exit Sub
                        End If
                    End If

                    ' The vector is updated only after a successful write, or with no write at all
                    ' when Scrive_Effettivamente_su_ECU is False.
                    ptr_pot.Vettore_visualizzato_let(idsg, idtg, CInt(DatoIN))
                Else
                    'calcolo offset da rispettare nel calcolo indirizzo dati tabella
                    headerOffset = 1 * ptr_pot.NByteSingleValue
                    If idsg = 0 And idtg = 0 Then
                        Exit Sub
                    End If

                    ' With a third axis, headerOffset already counts the one NByteSingleValue-wide
                    ' BP3 value at the slice start, and the axes add to it as in the branch above.
                    If Not ptr_pot.SharedAxesBased Then
                        headerOffset = headerOffset + ptr_pot.BreakPoint1_Count * ptr_pot.NByteSingleValue
                        If ptr_pot.BreakPoint2_Exists Then
                            headerOffset = headerOffset + ptr_pot.BreakPoint2_Count * ptr_pot.NByteSingleValue
                        End If
                    End If

                    'Conversione dato da Ingegneristico a Binario
                    dato_temp = False
                    MyByteIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato1, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                    SplitValueToBytes(MyByteIN, CByte(ptr_pot.NByteSingleValue), before_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                    dato_temp = False
                    DatoIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato2, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                    SplitValueToBytes(DatoIN, CByte(ptr_pot.NByteSingleValue), set_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                    If Scrive_Effettivamente_su_ECU Then
                        If WriteAndVerifyBytes(ctrl.windowindex, ptr_pot, ptr_pot.DataRow_OffsetByte + ((idsg - 1) * ptr_pot.BreakPoint1_Count + (idtg - 1)) * ptr_pot.NByteSingleValue + headerOffset,
                            before_bytes, set_bytes, naugur, ptr_pot.NByteSingleValue) = False Then
                            ShowWriteError(ptr_pot.DeviceName)
                            valOBJELF_OUTOFLIMITS = True
                            Exit Sub
                        End If
                    End If

                    ptr_pot.Vettore_visualizzato_let(idsg, idtg, CInt(DatoIN))
                End If
            Else
                ' Equispaced tables have no axis bytes, so data start right at DataRow_OffsetByte.
                ' Here either index at 0 ends the call, while the other branches exit only when
                ' both are 0.
                headerOffset = 0

                If idsg = 0 Or idtg = 0 Then
                    Exit Sub
                End If

                'Conversione dato da Ingegneristico a Binario
                dato_temp = False
                MyByteIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato1, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                SplitValueToBytes(MyByteIN, CByte(ptr_pot.NByteSingleValue), before_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                dato_temp = False
                DatoIN = ptr_pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Dato2, ptr_pot.NByteSingleValue, ptr_pot.DataRow_Signed, dato_temp)
                SplitValueToBytes(DatoIN, CByte(ptr_pot.NByteSingleValue), set_bytes, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).LSBMSB, valOBJELF_OUTOFLIMITS)

                If Scrive_Effettivamente_su_ECU Then
                    If WriteAndVerifyBytes(ctrl.windowindex, ptr_pot, ptr_pot.DataRow_OffsetByte + ((idsg - 1) * ptr_pot.BreakPoint1_Count + (idtg - 1)) * ptr_pot.NByteSingleValue + headerOffset,
                        before_bytes, set_bytes, naugur, ptr_pot.NByteSingleValue) = False Then
                        ShowWriteError(ptr_pot.DeviceName)
                        valOBJELF_OUTOFLIMITS = True
                        Exit Sub
                    End If
                End If

                ptr_pot.Vettore_visualizzato_let(idsg, idtg, CInt(DatoIN))
            End If

        End Sub

        ''' <summary>
        ''' Records the cell's before-bytes in naugur, writes set_byte_value_array at Iniziotabella
        ''' + relative_addr_byte, waits 10 ms, then reads back until the bytes match or 500 ms pass.
        ''' Between failed attempts, write access is disabled, the mapping is reopened with the
        ''' password, and write access is enabled again. Returns the result of the last comparison.
        ''' Byte arrays are 1-based.
        ''' </summary>
        Public Function WriteAndVerifyBytes(ByVal window_index As Integer, ByVal variab_pot As Controllo_tipo_potenziometro, ByVal relative_addr_byte As Long, ByRef before_byte_value_array() As Byte, ByRef set_byte_value_array() As Byte, ByRef naugur() As GallaNor.EvneZa.ModifiedByteInfo, ByVal N_byte As Integer) As Boolean
            Dim act_offset As ULong
            Dim j As Integer
            Dim Ris_var As Boolean = True                               'valore booleano per la restituzione dell'esito dalla function
            Dim T0 As Double
            Dim double_delta As Integer
            Dim firstNewIndex As Integer
            Dim i As Integer

            ' Absolute device address; for example, table start 0x1000 and relative offset 126
            ' give 0x107E.
            act_offset = CULng(variab_pot.Iniziotabella + relative_addr_byte)

            ' Entries are appended, so one naugur gathers every cell written for a control. Their
            ' offsets are relative to the table start, not absolute.
            firstNewIndex = naugur.Length
            ReDim Preserve naugur(naugur.Length + N_byte - 1)
            For i = 1 To N_byte
                ' For relative_addr_byte 126 and 2 bytes, the entries get offsets 126 and 127.
                naugur(firstNewIndex + i - 1).offset = CInt(relative_addr_byte + i - 1)
                naugur(firstNewIndex + i - 1).valueBefore = before_byte_value_array(i)
            Next

            ' Writes N_byte bytes taken from index 1 of the array onward.
            MdiController.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(variab_pot.DeviceName, act_offset, set_byte_value_array, 1, N_byte)

            ' Gives the device time before the first read-back.
            TimeModule.msPause(10)

            'Verifica se il byte è stato scritto correttamente
            T0 = My.Computer.Clock.TickCount
            double_delta = 0
            Dim readback() As Byte
            Dim readBusy As Boolean

            ' Keeps reading until the bytes match or 500 ms have passed since T0. T0 is set once
            ' before the loop, so all re-opens share the same 500 ms.
            Do
                double_delta = double_delta + 1
                Ris_var = True

                readback = New Byte() {}
                ' A read counts only when it returns exactly N_byte bytes; any other count is
                ' treated as a mismatch.
                If MdiController.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(DisplayState.IsTooltipShown, variab_pot.DeviceName, act_offset, N_byte, readback, readBusy) = N_byte Then
                    Select Case N_byte

                        Case 1
                            ' A single byte compares only index 1.
                            If Not readback(1) = set_byte_value_array(1) Then
                                Ris_var = False
                            End If
                            ' valueAfter records what was read back even on a mismatch, so the
                            ' notification reports the device's actual state.
                            naugur(firstNewIndex).valueAfter = readback(1)
                        Case 2
                            If Not readback(1) = set_byte_value_array(1) Or Not readback(2) = set_byte_value_array(2) Then
                                Ris_var = False
                            End If
                            naugur(firstNewIndex).valueAfter = readback(1)
                            naugur(firstNewIndex + 1).valueAfter = readback(2)

                        Case Else
                            ' Wider values compare and record every byte.
                            For j = 1 To N_byte
                                If Not readback(j) = set_byte_value_array(j) Then
                                    Ris_var = False
                                End If
                                naugur(firstNewIndex + j - 1).valueAfter = readback(j)
                            Next
                    End Select
                Else
                    'trattamento errore
                    Ris_var = False
                End If
                If Ris_var Then Exit Do

                ' Write access is cycled and the mapping reopened before the next attempt.
                MdiController.ServerNodes(0).ECTCommObj.SCO_DisWren()

                ' DisplayWindowManager.CurrentWindow supplies the title and descriptor used for
                ' reopening, rather than the control being written.
                Dim devConnString As String = CalibrationWindowLoader.GetWindowTitle(DisplayWindowManager.CurrentWindow)
                Dim mappingOpened As Boolean = False

                BitSequenceHelper.ValidatePasswordAndOpenMapping(window_index, variab_pot.DeviceName, LorneNex.SoftwareCategory.CalibrationType_Map, DisplayWindowManager.CurrentWindow.StoreDescriptorName, 1, variab_pot.ContenutoCampoPerAperturaMappa, variab_pot.Parola_richiesta, variab_pot.IndirizzoAssolutoWwTabSelezionata, devConnString, False, mappingOpened)

                MdiController.ServerNodes(0).ECTCommObj.SCO_EnWren()

            Loop While My.Computer.Clock.TickCount - T0 < 500

            ' The loop body always runs at least once. A mismatch on the last attempt within 500
            ' ms gives False.
            WriteAndVerifyBytes = Ris_var

        End Function

        ''' <summary>
        ''' Commits corrected values for every eligible potentiometer on all loaded windows. It
        ''' checks that writable controls exist and the link is ready, clears the remote session
        ''' flag, enables writing, and lets QueueModifiedBytes write and queue each control. Then it
        ''' disables writing, refreshes displays and sends one notification per queued write. The
        ''' exit label restores the store command, CommunicationReady and the saved session flag on
        ''' every path past the first guard.
        ''' </summary>
        Public Sub CommitCalibrationChanges()
            Dim othBufDev As Boolean
            Dim myindex As Short
            Dim MyAns As MsgBoxResult
            Dim myctrl As CtrlWinClass
            Dim pot As Controllo_tipo_potenziometro
            Dim myvariable As Boolean

            Dim IsMultiECU As Boolean = False
            Dim ConnectionStringIsOK As Boolean = False

            ' Cleared before the guards, so entries from an earlier commit are never sent again.
            PendingWrites.Clear()

            ' IsMultiECU receives whether any potentiometer exists, and ConnectionStringIsOK
            ' whether any writable one exists.
            CheckCalibrationFlags(IsMultiECU, ConnectionStringIsOK)

            ' Nothing changes when data are not valid, no writable control exists, or
            ' WindowMessageNotifier still has a pending tick count.
            If Not (DeviceLinkModule.DataValid And ConnectionStringIsOK And WindowMessageNotifier.PendingTickCount = 0) Then Exit Sub

            MdiController.MdiForm.StoreCommandEnabled = False

            ' The remote session flag is saved and cleared for the duration of the writes, then
            ' restored at the exit label.
            othBufDev = MdiController.IsRemoteSessionOpen

            MdiController.IsRemoteSessionOpen = False

            ' A short pause after clearing the flag, before device traffic starts.
            System.Threading.Thread.Sleep(250)

            If IsMultiECU Then
                If ConnectionStringIsOK = False Then
                    Dim cmdLineSplit(-1) As String
                    MyAns = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 145, cmdLineSplit)
                    GoTo LBL_EXIT_FIND_VETTORE_DRIVER
                End If
            Else
                GoTo LBL_EXIT_FIND_VETTORE_DRIVER
            End If

            ' Writing stays enabled for the whole loop; every write in QueueModifiedBytes happens
            ' within this window.
            MdiController.ServerNodes(0).ECTCommObj.SCO_EnWren()

            ' Windows are visited by index, and unloaded ones are skipped.
            For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                If DisplayState.FormStates(myindex).Loaded Then

                    For Each myctrl In DisplayState.ControlCache(myindex).Values

                        If myctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                            ' Same eligibility as CheckCalibrationFlags, except that
                            ' RisultatoUltimaLettura is not required here.
                            If Trim(myctrl.StoreDescriptorName) <> "" And DeviceLinkModule.HasCalibrationPassword(myctrl) And myctrl.CtrlAggiornabile And myctrl.StoreToCalibration1Enable And myctrl.StoreMapVisibility Then
                                pot = DisplayState.DisplayForms(myctrl.windowindex).GetPotentiometerControl(myctrl.MyKeyInCollection, myvariable)
                                ' Read-only tables are never written.
                                If pot.ReadOnlyCalibration = False Then
                                    QueueModifiedBytes(myctrl, pot)
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            MdiController.ServerNodes(0).ECTCommObj.SCO_DisWren()

            ' When MinHeight > 0, each potentiometer's stored default and displayed value are
            ' refreshed after the writes. When MinHeight = 1 and the link is enabled, one periodic
            ' update also runs.
            If DisplayState.MinHeight > 0 Then

                For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                    If DisplayState.FormStates(myindex).Loaded Then
                        For Each myctrl In DisplayState.ControlCache(myindex).Values
                            If myctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                ' The default binary value is saved as text before
                                ' UpdatePotentiometerValue refreshes the control.
                                myctrl.LastF4ValorePotComeStringa_ING = Trim(Str(myctrl.CustomDatoDefaultInBinario_positivo))
                                DeviceLinkModule.UpdatePotentiometerValue(myctrl)
                            End If
                        Next

                    End If
                    If DisplayState.FormStates(myindex).Loaded Then
                        ' Each loaded form redraws its values after its controls are refreshed.
                        DisplayState.DisplayForms(myindex).UpdateDisplayValues()
                    End If
                Next

                If DisplayState.MinHeight = 1 Then
                    If DeviceLinkModule.LinkEnabled Then
                        BitSequenceHelper.RunPeriodicUpdate()
                    End If
                End If
            End If

            ' Notifications go out only after writing is disabled, each with code 1300 and the
            ' before/after bytes gathered for that control.
            For Each pendingWrite As PendingCalibrationWrite In PendingWrites
                WindowMessageNotifier.SendCopyDataPayload(pendingWrite.CalibrationPassage, 1300, pendingWrite.ModifiedBytes)
            Next

' Reached on success and from the branches after the pause, so the state changed after the first
' guard is always restored.
LBL_EXIT_FIND_VETTORE_DRIVER:

            MdiController.MdiForm.StoreCommandEnabled = True
            ' CommunicationReady is set True on exit whatever the outcome.
            BitSequenceHelper.CommunicationReady = True
            MdiController.IsRemoteSessionOpen = othBufDev

        End Sub

        ''' <summary>
        ''' Reads the BP3 value at the start of each cuboid slice (1-based, up to
        ''' Numero_di_break_3d), scales it and stores it with Let_break_3d_valore. A slice whose
        ''' read fails keeps its earlier value. Without a third axis nothing is done.
        ''' </summary>
        Public Sub ReadBreakPoint3Values(ByVal ctrl As CtrlWinClass)

            Dim i As Integer
            Dim nsez As Short
            Dim myvariable As Boolean
            Dim myctrl As Controllo_tipo_potenziometro

            nsez = ctrl.windowindex
            myctrl = DisplayState.DisplayForms(ctrl.windowindex).GetPotentiometerControl(ctrl.MyKeyInCollection, myvariable)
            If myctrl.BreakPoint3_Exists = False Then Exit Sub

            For i = 1 To myctrl.Numero_di_break_3d
                Dim myval As Double

                Dim byteminctrl As Integer
                byteminctrl = myctrl.Get_break_3d_byte_inizio(i)

                Dim databuffer() As Byte
                ' A fresh buffer per slice. The bytes are then taken directly at the slice's start
                ' offset.
                ReDim databuffer(1000000)

                If ReadTableIfDeviceReady(byteminctrl, CInt(byteminctrl + myctrl.NByteSingleValue - 1), ctrl, myctrl, databuffer) Then

                    Dim IL_DatoLuint As ULong
                    ' Two-byte values are combined in the device's byte order; other widths use
                    ' only the first byte.
                    If myctrl.NByteSingleValue = 2 Then
                        Dim tempvektor_byte(2) As Byte
                        tempvektor_byte(1) = databuffer(byteminctrl)
                        tempvektor_byte(2) = databuffer(byteminctrl + 1)
                        IL_DatoLuint = CUShort(BytesToLong(tempvektor_byte, myctrl.NByteSingleValue, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(myctrl.DeviceName).LSBMSB))
                    Else
                        IL_DatoLuint = databuffer(byteminctrl)
                    End If
                    ' Scaled with the BP3 scaling and sign, the same way as the top-left label in
                    ' BuildPotentiometerGrid.
                    myval = CommonHelpers.ScaleToDouble(IL_DatoLuint, myctrl.BreakPoint3_ScalingOrFormula, myctrl.NByteSingleValue, myctrl.BreakPoint3_Signed)
                    myctrl.Let_break_3d_valore(i, myval)
                End If

            Next i

        End Sub

        ''' <summary>
        ''' Returns the 1-based slice whose stored BP3 value is nearest the current reading of the
        ''' BP3 reference channel, or -1 without a third axis. With a strict comparison, ties keep
        ''' the lower index. With values 10, 20, 30 and a reading of 24, slice 2 is returned. If the
        ''' channel read failed, myval3d stays 0 and the slice nearest 0 is chosen.
        ''' </summary>
        Public Function FindNearestBreakPoint3Index(ByVal ctrl As CtrlWinClass) As Integer
            Dim myval3d As Double
            Dim i As Integer
            Dim nsez As Short
            Dim myvariable As Boolean
            Dim myctrl As Controllo_tipo_potenziometro

            Dim myDist As Double
            Dim nearestI As Integer

            nsez = ctrl.windowindex
            myctrl = DisplayState.DisplayForms(ctrl.windowindex).GetPotentiometerControl(ctrl.MyKeyInCollection, myvariable)
            FindNearestBreakPoint3Index = -1
            If myctrl.BreakPoint3_Exists = False Then
                Exit Function
            End If

            'il valore di riferimento viene letto ad ogni ciclo e non solo dopo la modifica della calibrazione
            RefreshReferenceChannelValue(ctrl, myctrl, myval3d, myctrl.BreakPoint3_ReferenceChannel)
            myDist = Double.MaxValue
            ' With no slices the loop does not run and 1 is returned.
            nearestI = 1
            With myctrl
                For i = 1 To .Numero_di_break_3d
                    If Math.Abs(myval3d - .Get_break_3d_valore(i)) < myDist Then
                        nearestI = i
                        myDist = Math.Abs(myval3d - .Get_break_3d_valore(i))
                    End If
                Next
                FindNearestBreakPoint3Index = nearestI
            End With

        End Function

        ''' <summary>
        ''' Hides repeated breakpoints in non-equispaced tables: along columns for types 2 and 4,
        ''' along rows and then columns for types 3 and 5. Each header's raw value is compared with
        ''' the first header only, since CtrlPrecedente is not updated in the loop. On a match, the
        ''' earlier position is hidden, the current one shown, and the current data copied into
        ''' every earlier position, so hidden cells hold the same values.
        ''' </summary>
        Public Sub ApplyColumnVisibility(ByVal pot As Controllo_tipo_potenziometro, ByVal grid_ctrl As DBDataGridView)

            Dim r As Short
            Dim r2 As Short
            Dim R3 As Short
            Dim CtrlPrecedente As Integer

            ' With DisplayState.SelectedCount equal to 1, nothing is hidden or copied.
            If DisplayState.SelectedCount = 1 Then Exit Sub
            Select Case pot.PotArrayType
                Case 2, 4

                    ' Equispaced tables are skipped because BuildPotentiometerGrid stores no raw
                    ' axis values for them.
                    If Not pot.EquiSpaced Then

                        'carica nella variabile precedente l'header della prima colonna
                        CtrlPrecedente = pot.Vettore_visualizzato_get(0, 1)
                        ' Example with BP1 raw values 5, 5, 5, 9: grid columns 0 and 1 end up
                        ' hidden and holding the data of grid column 2, while columns 2 and 3 stay
                        ' visible.
                        grid_ctrl.Columns(0).Visible = True

                        For r2 = 2 To CShort(grid_ctrl.Columns.Count)
                            If pot.Vettore_visualizzato_get(0, r2) = CtrlPrecedente Then

                                grid_ctrl.Columns(r2 - 1 - 1).Visible = False
                                grid_ctrl.Columns(r2 - 1).Visible = True
                                ' Vector indices are 1-based: r and r2 are columns and R3 is a
                                ' row, so Vettore_visualizzato_get(R3, r2) is row R3 of the
                                ' matching column.
                                For r = 1 To CShort(r2 - 1)
                                    For R3 = 1 To CShort(grid_ctrl.Rows.Count)
                                        If pot.Vettore_visualizzato_get(R3, r) <> pot.Vettore_visualizzato_get(R3, r2) Then
                                            pot.Vettore_visualizzato_let(R3, r, pot.Vettore_visualizzato_get(R3, r2))
                                            ' UpdateCellDisplay rewrites the grid text of the
                                            ' changed cell only while the grid is visible.
                                            UpdateCellDisplay(pot, R3, r, grid_ctrl)
                                        End If
                                    Next R3
                                Next r
                            Else
                                grid_ctrl.Columns(r2 - 1).Visible = True
                            End If
                        Next r2
                    End If

                Case 3, 5

                    If Not pot.EquiSpaced Then

                        'righe
                        CtrlPrecedente = pot.Vettore_visualizzato_get(1, 0)
                        ' Rows are handled first, comparing the BP2 raw values in column 0;
                        ' columns follow as for types 2 and 4.
                        grid_ctrl.Rows(0).Visible = True

                        For r2 = 2 To CShort(grid_ctrl.Rows.Count)
                            If pot.Vettore_visualizzato_get(r2, 0) = CtrlPrecedente Then

                                grid_ctrl.Rows(r2 - 1 - 1).Visible = False
                                grid_ctrl.Rows(r2 - 1).Visible = True

                                For r = 1 To CShort(r2 - 1)
                                    For R3 = 1 To CShort(grid_ctrl.Columns.Count)
                                        If pot.Vettore_visualizzato_get(r, R3) <> pot.Vettore_visualizzato_get(r2, R3) Then
                                            pot.Vettore_visualizzato_let(r, R3, pot.Vettore_visualizzato_get(r2, R3))
                                            UpdateCellDisplay(pot, r, R3, grid_ctrl)
                                        End If
                                    Next R3
                                Next r
                            Else
                                grid_ctrl.Rows(r2 - 1).Visible = True
                            End If
                        Next r2

                        'colonne
                        CtrlPrecedente = pot.Vettore_visualizzato_get(0, 1)
                        grid_ctrl.Columns(0).Visible = True

                        For r2 = 2 To CShort(grid_ctrl.Columns.Count)
                            If pot.Vettore_visualizzato_get(0, r2) = CtrlPrecedente Then

                                grid_ctrl.Columns(r2 - 1 - 1).Visible = False
                                grid_ctrl.Columns(r2 - 1).Visible = True
                                For r = 1 To CShort(r2 - 1)
                                    For R3 = 1 To CShort(grid_ctrl.Rows.Count)
                                        If pot.Vettore_visualizzato_get(R3, r) <> pot.Vettore_visualizzato_get(R3, r2) Then
                                            pot.Vettore_visualizzato_let(R3, r, pot.Vettore_visualizzato_get(R3, r2))
                                            UpdateCellDisplay(pot, R3, r, grid_ctrl)
                                        End If
                                    Next R3
                                Next r
                            Else
                                grid_ctrl.Columns(r2 - 1).Visible = True
                            End If
                        Next r2
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Refreshes the grid text for one vector entry. Row 0 entries are BP1 headers, column 0
        ''' entries are BP2 headers, and the rest are data cells, each converted with its own
        ''' scaling and format. All three conversions use NByteSingleValue and DataRow_Signed.
        ''' Nothing is drawn while the grid is hidden.
        ''' </summary>
        Public Sub UpdateCellDisplay(ByRef pot As Controllo_tipo_potenziometro, ByVal row As Short, ByVal col As Short, ByRef grid_ctrl As DBDataGridView)
            Dim databus As ULong
            Dim varValue As Double
            Dim varFormat As String

            databus = CULng(pot.Vettore_visualizzato_get(row, col))

            Select Case row
                Case 0
                    varFormat = pot.BreakPoint1_Format
                    varValue = pot.BreakPoint1_ScalingOrFormula.scaling.BintoingDouble_X(databus, pot.NByteSingleValue, pot.DataRow_Signed)
                Case Else
                    Select Case col
                        Case 0
                            varFormat = pot.BreakPoint2_Format
                            varValue = pot.BreakPoint2_ScalingOrFormula.scaling.BintoingDouble_X(databus, pot.NByteSingleValue, pot.DataRow_Signed)
                        Case Else
                            varFormat = pot.DataRow_Var_Format
                            varValue = pot.DataRow_Var_ScalingOrFormula.scaling.BintoingDouble_X(databus, pot.NByteSingleValue, pot.DataRow_Signed)
                    End Select
            End Select
            If grid_ctrl.Visible Then

                If row > 0 And col > 0 Then
                    grid_ctrl.Rows(row - 1).Cells(col - 1).Value = StringModule.FORMATTA_VALORE(varValue, varFormat)
                Else
                    If row = 0 Then
                        grid_ctrl.Columns(col - 1).HeaderText = StringModule.FORMATTA_VALORE(varValue, varFormat)
                    Else
                        If col = 0 Then
                            grid_ctrl.Rows(row - 1).HeaderCell.Value = StringModule.FORMATTA_VALORE(varValue, varFormat)
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Computes the new value for the highlighted cell from the control's correction. Type 1
        ''' adds Dato_ING_Scaled, type 2 scales by that percentage, and type 3 sets it outright when
        ''' Valore_ULONG_DaDevice is at least 4. The result is clamped to the type's range and
        ''' rounded through its binary form. Returns True only when it differs from the current
        ''' value; Valmin/Vallow carry the current value and Valmax/Valhigh the new one.
        ''' </summary>
        Public Function ComputeCorrectedValue(ByVal ctrl As CtrlWinClass, ByRef Valmin As Double, ByRef Vallow As ULong, ByRef Valmax As Double, ByRef Valhigh As ULong) As Boolean
            Dim minin As Double
            Dim maxin As Double
            Dim nsez As Short
            Dim myvariable As Boolean
            Dim myctrl As Controllo_tipo_potenziometro
            Dim i As Integer
            Dim j As Integer
            Dim myVarValue As Double
            Dim nBytes As Integer
            Dim limitimod As Integer
            Dim limit_low As Double
            Dim limit_high As Double

            nsez = ctrl.windowindex
            myctrl = DisplayState.DisplayForms(ctrl.windowindex).GetPotentiometerControl(ctrl.MyKeyInCollection, myvariable)

            ComputeCorrectedValue = False

            ' Correction types below 1, such as the -1 set by RefreshCalibrationWindow, turn
            ' correction off.
            If ctrl.CorrectionTypeDaDDBReadOnly < 1 Then
                Exit Function
            End If

            ' Vector indices are 1-based, one above the grid indices held in the control.
            i = myctrl.UltimaRigaModificata + 1
            j = myctrl.UltimaColonnaModificata + 1
            myVarValue = ctrl.Dato_ING_Scaled
            ' Valore_ULONG_DaDevice is taken as an integer and must be at least 4 for type 3.
            limitimod = CInt(ctrl.Valore_ULONG_DaDevice)

            Dim LimMaxRow As Integer = 0
            Dim LimMaxCol As Integer = 0

            myctrl.Get_vettore_Dimensions(LimMaxRow, LimMaxCol)

            If j > 0 And j < LimMaxCol Or i > 0 And i < LimMaxRow Then

                ' Only 1- or 2-byte conversions are made; any other width is treated as 2.
                If myctrl.NByteSingleValue = 1 Then
                    nBytes = 1
                Else
                    nBytes = 2
                End If

                ' The current raw value and its engineering value become Vallow and Valmin.
                Vallow = CULng(myctrl.Vettore_visualizzato_get(i, j))
                Valmin = myctrl.DataRow_Var_ScalingOrFormula.scaling.BintoingDouble_X(Vallow, nBytes, myctrl.DataRow_Signed)

                'calcolo limiti
                Dim aa As ULong = 0
                Dim bb As ULong = 0
                ' MinMaxIngCalcolato gives the engineering limits for this width, sign and float
                ' flag.
                GallaNor.EvneZa.MinMaxIngCalcolato(myctrl.DataRow_Var_ScalingOrFormula.scaling, nBytes, 0, myctrl.DataRow_Signed, myctrl.DataRow_Float, limit_low, limit_high, aa, bb)
                ' The limits may come back in either order, so they are sorted into minin and
                ' maxin.
                If limit_low < limit_high Then
                    minin = limit_low
                    maxin = limit_high
                Else
                    minin = limit_high
                    maxin = limit_low
                End If

                'calcolo nuovo dato
                Select Case ctrl.CorrectionTypeDaDDBReadOnly
                    Case 1
                        Valmax = Valmin + myVarValue
                    Case 2
                        ' Example: 50 with a correction of 10 gives 50 * 110 / 100 = 55 for type
                        ' 2, and 60 for type 1.
                        Valmax = Valmin * ((100 + myVarValue) / 100)
                    Case 3
                        ' Type 3 without the required Valore_ULONG_DaDevice returns False with
                        ' Valmax unset.
                        If limitimod < 4 Then Exit Function
                        Valmax = myVarValue
                End Select

                ' Clamping keeps the new value inside the range the data type can hold.
                If Valmax > maxin Then Valmax = maxin
                If Valmax < minin Then Valmax = minin

                Dim outOfRange As Boolean = False
                ' The round trip through the binary value makes Valmax the value the device will
                ' actually hold, so a change smaller than one raw step compares equal and returns
                ' False.
                Valhigh = myctrl.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(Valmax, nBytes, myctrl.DataRow_Signed, outOfRange)
                Valmax = myctrl.DataRow_Var_ScalingOrFormula.scaling.BintoingDouble_X(Valhigh, nBytes, myctrl.DataRow_Signed)

                ComputeCorrectedValue = (Not Valmax = Valmin)

            End If

        End Function

        ''' <summary>
        ''' Downloads bytes startByte..endByte, inclusive and relative to pot.Iniziotabella, and
        ''' stores each into tableBuffer at its table offset through TabellaLetByte. Only a return
        ''' value of 1 counts as success, after which readBuffer is read from index 1 upward.
        ''' </summary>
        Public Function ReadTableFromEcu(ByVal startByte As Integer, ByVal endByte As Integer, ByVal pot As Controllo_tipo_potenziometro, ByRef tableBuffer() As Byte) As Boolean
            Dim byteCount As Integer
            Dim x As Integer

            ReadTableFromEcu = False
            ' endByte is inclusive, so 100..107 is 8 bytes.
            byteCount = endByte - startByte + 1
            Dim readBuffer(byteCount - 1) As Byte
            If MdiController.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, pot.DeviceName, CULng(pot.Iniziotabella + startByte), CLng(byteCount), readBuffer) = 1 Then
                For x = 0 To byteCount - 1
                    pot.TabellaLetByte(startByte + x, readBuffer(x + 1), tableBuffer)
                Next
                ReadTableFromEcu = True
            Else
                ReadTableFromEcu = False
            End If
L0:
            Exit Function
            Resume L0
            Resume Next
        End Function

        ''' <summary>
        ''' Finds the table definition for the calibration type and reference channel. It tries
        ''' CalibrationCurves, then CalibrationMaps, then CalibrationCuboids, and fills pot's
        ''' data-row and axis definitions from the first match. Curves and maps need exactly one row
        ''' after RiduciRigheInBaseACase2; cuboids take the first of any rows and also record each
        ''' slice's start offset. With no match it sets CondizioneReferenceChannel to 2 and returns
        ''' False.
        ''' </summary>
        Public Function LoadCalibrationMetadata(ByVal redrawInfo As DisplayFormStateClass.Redraw_control_from_variable_DbDeviceDiverso_Type, ByVal ReferencedCalibrationTypeID As String, ByVal ReferencedVar_ReferenceChannel As String, ByRef ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro) As Boolean
            ' The latches are reset so that the Load*Definition calls start clean and
            ' LoadFormulaScalings computes the scalings again.
            pot.CondizioneReferenceChannel = 0
            pot.Numero_di_break_3d = 0
            pot.Bp_3d_corrente = 0
            pot.LimitBasedCalibrationScalings = False
            pot.LimitsData = False
            pot.FormulaBasedCalibrationScalings = False
            pot.FormulaData = False

            Dim foundRows As DataRow()
            Dim validatedColumnExists As Boolean = False
            ' Validated rows are required only for ElfOriented devices whose CalibrationTypes
            ' table has that column.
            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                If redrawInfo.Dataset.Tables.Contains("CalibrationTypes") Then
                    If redrawInfo.Dataset.Tables("CalibrationTypes").Columns.Contains("Validated") Then validatedColumnExists = True
                End If
            End If

            Dim openColumnExists As Boolean = False
            If redrawInfo.Dataset.Tables.Contains("CalibrationValues") Then
                If redrawInfo.Dataset.Tables("CalibrationValues").Columns.Contains("Open") Then openColumnExists = True
            End If

            ' Values are escaped so that a quote inside an ID cannot end the filter literal early.
            Dim filter As String = "(CalibrationTypeID='" & EscapeFilterValue(ReferencedCalibrationTypeID) & "') And (Var_ReferenceChannel='" & EscapeFilterValue(ReferencedVar_ReferenceChannel) & "')"
            If validatedColumnExists Then filter &= " And (Validated=true)"
            ' Open rows are required only for encrypted databases whose CalibrationValues table
            ' has that column.
            If openColumnExists Then
                If redrawInfo.databaseIsEncrypted Then filter &= " And (Open=true)"
            End If

            'curve
            foundRows = redrawInfo.Dataset.Tables("CalibrationCurves").Select(filter)
            ' RiduciRigheInBaseACase2 narrows foundRows by Var_ReferenceChannel before the count
            ' is checked.
            CommonModuleAC.RiduciRigheInBaseACase2(foundRows, "Var_ReferenceChannel", ReferencedVar_ReferenceChannel, True, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

            If foundRows.Length = 1 Then
                pot.CondizioneReferenceChannel = 1
                ' Curves set NByteSingleValue here; LoadDataRowDefinition sets it again from the
                ' same row.
                pot.NByteSingleValue = CInt(foundRows(0)("NByteSingleValue"))

                ' Types 62-65, 67 and 68 read their axes from CalibrationSharedAxes. Cuboids never
                ' do.
                Select Case CInt(foundRows(0)("Type"))
                    Case 62 To 65, 67, 68
                        pot.SharedAxesBased = True
                    Case Else
                        pot.SharedAxesBased = False
                End Select

                LoadDataRowDefinition(redrawInfo.Dataset, pot, foundRows(0))
                ' The BP1, BP2 and BP3 definitions all read from the same matched row and the
                ' device key of the database.
                LoadBreakPoint1Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                LoadBreakPoint2Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                LoadBreakPoint3Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                Return True
            Else
                'mappe
                filter = "CalibrationTypeID='" & EscapeFilterValue(ReferencedCalibrationTypeID) & "' And Var_ReferenceChannel='" & EscapeFilterValue(ReferencedVar_ReferenceChannel) & "'"
                If validatedColumnExists Then filter &= " And (Validated=true)"
                If openColumnExists Then
                    If redrawInfo.databaseIsEncrypted Then filter &= " And (Open=true)"
                End If

                ' Maps use the same filter as curves, but against CalibrationMaps.
                foundRows = redrawInfo.Dataset.Tables("CalibrationMaps").Select(filter)
                CommonModuleAC.RiduciRigheInBaseACase2(foundRows, "Var_ReferenceChannel", ReferencedVar_ReferenceChannel, True, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

                If foundRows.Length = 1 Then
                    pot.CondizioneReferenceChannel = 1

                    Select Case CInt(foundRows(0)("Type"))
                        Case 62 To 65, 67, 68
                            pot.SharedAxesBased = True
                        Case Else
                            pot.SharedAxesBased = False
                    End Select

                    LoadDataRowDefinition(redrawInfo.Dataset, pot, foundRows(0))
                    LoadBreakPoint1Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                    LoadBreakPoint2Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                    LoadBreakPoint3Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                    Return True
                Else
                    'cuboidi
                    filter = "CalibrationTypeID='" & EscapeFilterValue(ReferencedCalibrationTypeID) & "' And Var_ReferenceChannel='" & EscapeFilterValue(ReferencedVar_ReferenceChannel) & "'"
                    If validatedColumnExists Then filter &= " And (Validated=true)"
                    If openColumnExists Then
                        If redrawInfo.databaseIsEncrypted Then filter &= " And (Open=true)"
                    End If

                    foundRows = redrawInfo.Dataset.Tables("CalibrationCuboids").Select(filter)
                    CommonModuleAC.RiduciRigheInBaseACase2(foundRows, "Var_ReferenceChannel", ReferencedVar_ReferenceChannel, True, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

                    If foundRows.Length > 0 Then
                        pot.CondizioneReferenceChannel = 1
                        pot.SharedAxesBased = False

                        LoadDataRowDefinition(redrawInfo.Dataset, pot, foundRows(0))
                        LoadBreakPoint1Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                        LoadBreakPoint2Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                        LoadBreakPoint3Definition(redrawInfo.Dataset, MdiController.DeviceXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(redrawInfo.FullPathDatabaseName), pot, foundRows(0), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)

                        ' Slices are the cuboid rows that share all four labels. Each slice's
                        ' OffsetByte becomes its 1-based start, which LoadTableIntoGrid later uses
                        ' as DataRow_OffsetByte.
                        Dim cuboidRows As DataRow() = redrawInfo.Dataset.Tables("CalibrationCuboids").Select("Var_Label='" & EscapeFilterValue(CStr(foundRows(0)("Var_Label"))) & "' And BreakPoint1_Label='" & EscapeFilterValue(CStr(foundRows(0)("BreakPoint1_Label"))) & "' And BreakPoint2_Label='" & EscapeFilterValue(CStr(foundRows(0)("BreakPoint2_Label"))) & "' And BreakPoint3_Label='" & EscapeFilterValue(CStr(foundRows(0)("BreakPoint3_Label"))) & "'")
                        pot.Numero_di_break_3d = CShort(cuboidRows.Length)
                        For cuboidIndex As Integer = 0 To UBound(cuboidRows)
                            pot.Let_break_3d_byte_inizio(cuboidIndex + 1, CInt(cuboidRows(cuboidIndex)("OffsetByte")))
                        Next
                        Return True
                    Else
                        ' The value 2 records that no definition was found.
                        pot.CondizioneReferenceChannel = 2
                        Return False
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Copies the data-row fields from the matched row into pot and sets up its scaling. A
        ''' formula is used when Var_FormulaID exists and resolves; otherwise the
        ''' CalibrationScalings row with ID Var_ScalingID is used. A LimitType above 0 leaves the
        ''' scaling to LoadFormulaScalings; otherwise a ScaleConverter is built from G1..O3, with G3
        ''' = 1 and O3 = 0 when those columns are missing. When no scaling row matches, the existing
        ''' scaling is kept.
        ''' </summary>
        Private Sub LoadDataRowDefinition(ByVal ds As DataSet, ByRef pot As Controllo_tipo_potenziometro, ByVal row As DataRow)
            pot.PotArrayType = CInt(row("Type"))
            ' EquiSpaced is optional and keeps its previous value when the column is missing.
            If row.Table.Columns.Contains("EquiSpaced") Then pot.EquiSpaced = CBool(row("EquiSpaced"))
            ' NByteSingleValue sets the width of every data cell and is also used for the axis
            ' scalings elsewhere.
            pot.NByteSingleValue = CInt(row("NByteSingleValue"))
            pot.DataRow_FactoryName = CStr(row("FactoryName"))
            pot.DataRow_OffsetByte = CInt(row("OffsetByte"))
            pot.DataRow_Size = CInt(row("NByte"))
            pot.DataRow_Signed = CBool(row("Signed"))
            ' ELFVarType decides the float flag that ComputeCorrectedValue passes to
            ' MinMaxIngCalcolato.
            Dim elfVarType As Byte = CByte(row("ELFVarType"))
            pot.DataRow_Float = GallaNor.EvneZa.IsFloat(elfVarType)
            pot.DataRow_Var_Label = CStr(row("Var_Label"))
            pot.DataRow_Var_Format = CStr(row("Var_Format"))
            pot.DataRow_ReferenceChannel.TemporaryReferenceChannelID = CStr(row("Var_ReferenceChannel"))

            Dim formulaId As String = ""
            Dim formula As String = ""
            If row.Table.Columns.Contains("Var_FormulaID") Then
                formulaId = CStr(row("Var_FormulaID"))
                If formulaId <> "" Then
                    formula = ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, ds, CStr(row("CalibrationTypeID")))
                    ' A formula ID whose formula text is empty is treated as no formula, so the
                    ' scaling path is used instead.
                    If formula = "" Then formulaId = ""
                End If
            End If

            If formulaId <> "" Then
                pot.DataRow_Var_ScalingOrFormula.FormulaID = formulaId
                pot.DataRow_Var_ScalingOrFormula.Formula = formula
                ' Tells LoadFormulaScalings to compute the formula scaling from live values before
                ' use.
                pot.FormulaBasedCalibrationScalings = True
            Else
                Dim scalingRows As DataRow() = ds.Tables("CalibrationScalings").Select("(ID = '" & EscapeFilterValue(CStr(row("Var_ScalingID"))) & "')")
                If scalingRows.Length > 0 Then
                    pot.DataRow_Var_ScalingOrFormula.ScalingID = CStr(row("Var_ScalingID"))
                    ' LimitType and LimitMode are parsed with Val, so an empty or non-numeric
                    ' entry reads as 0.
                    pot.DataRow_Var_ScalingOrFormula.LimitType = CInt(Val(CStr(scalingRows(0)("LimitType"))))
                    pot.DataRow_Var_ScalingOrFormula.LimitMode = CInt(Val(CStr(scalingRows(0)("LimitMode"))))
                    If pot.DataRow_Var_ScalingOrFormula.LimitType > 0 Then
                        pot.LimitBasedCalibrationScalings = True
                    Else
                        Dim g1 As Double = CDbl(scalingRows(0)("G1"))
                        Dim o1 As Double = CDbl(scalingRows(0)("O1"))
                        Dim g2 As Double = CDbl(scalingRows(0)("G2"))
                        Dim o2 As Double = CDbl(scalingRows(0)("O2"))
                        Dim g3 As Double
                        If scalingRows(0).Table.Columns.Contains("G3") Then
                            g3 = CDbl(scalingRows(0)("G3"))
                        Else
                            g3 = 1
                        End If
                        Dim o3 As Double
                        If scalingRows(0).Table.Columns.Contains("O3") Then
                            o3 = CDbl(scalingRows(0)("O3"))
                        Else
                            o3 = 0
                        End If
                        pot.DataRow_Var_ScalingOrFormula.scaling = New ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the BP1 axis definition. With shared axes, the axis row is looked up in
        ''' CalibrationSharedAxes by the row's BreakPoint1_FactoryName and its offset and width are
        ''' stored; if none is found, BreakPoint1_Count becomes 0 and the other fields are left as
        ''' they were. Otherwise the matched row itself supplies the BreakPoint1_ columns. The
        ''' scaling is chosen as in LoadDataRowDefinition.
        ''' </summary>
        Private Sub LoadBreakPoint1Definition(ByVal ds As DataSet, ByVal deviceKey As String, ByRef pot As Controllo_tipo_potenziometro, ByVal row As DataRow, ByVal elfOriented As Boolean)
            Dim prefix As String = "BreakPoint1_"
            Dim axisRows As DataRow()

            If pot.SharedAxesBased Then
                axisRows = ds.Tables("CalibrationSharedAxes").Select("FactoryName='" & EscapeFilterValue(CStr(row(prefix & "FactoryName"))) & "'")
                If axisRows.Length = 0 Then
                    pot.BreakPoint1_Count = 0
                    Exit Sub
                End If
                pot.BreakPoint1_SA_FactoryName = CStr(axisRows(0)("FactoryName"))
                pot.BreakPoint1_SA_Offset = CInt(axisRows(0)("OffsetByte"))
                pot.BreakPoint1_SA_NbyteSingleValue = CommonHelpers.GetTypeByteLength(axisRows(0))
            Else
                ' Without shared axes, a one-element array holding the matched row lets the same
                ' code below read both cases.
                ReDim axisRows(0)
                axisRows(0) = row
            End If

            pot.BreakPoint1_Count = CInt(axisRows(0)("BreakPoint1_Count"))
            pot.BreakPoint1_Label = CStr(axisRows(0)("BreakPoint1_Label"))
            pot.BreakPoint1_Format = CStr(axisRows(0)("BreakPoint1_Format"))
            pot.BreakPoint1_Signed = CBool(axisRows(0)("Signed"))
            ' The reference channel is set up from the named channel for this device;
            ' HighlightNearestCell uses it for Dato1.
            pot.BreakPoint1_ReferenceChannel.InitAsChannel(CStr(axisRows(0)("BreakPoint1_ReferenceChannel")), ds, deviceKey, elfOriented, CInt(DisplayState.LanguageIndex), DisplayState.IsTooltipShown, "")

            Dim formulaId As String = ""
            Dim formula As String = ""
            If axisRows(0).Table.Columns.Contains("BreakPoint1_FormulaID") Then
                formulaId = CStr(axisRows(0)("BreakPoint1_FormulaID"))
                If formulaId <> "" Then
                    formula = ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, ds, CStr(axisRows(0)("CalibrationTypeID")))
                    If formula = "" Then formulaId = ""
                End If
            End If

            If formulaId <> "" Then
                pot.BreakPoint1_ScalingOrFormula.FormulaID = formulaId
                pot.BreakPoint1_ScalingOrFormula.Formula = formula
                pot.FormulaBasedCalibrationScalings = True
            Else
                Dim scalingRows As DataRow() = ds.Tables("CalibrationScalings").Select("(ID='" & EscapeFilterValue(CStr(axisRows(0)("BreakPoint1_ScalingID"))) & "')")
                If scalingRows.Length > 0 Then
                    pot.BreakPoint1_ScalingOrFormula.ScalingID = CStr(axisRows(0)("BreakPoint1_ScalingID"))
                    pot.BreakPoint1_ScalingOrFormula.LimitType = CInt(Val(CStr(scalingRows(0)("LimitType"))))
                    pot.BreakPoint1_ScalingOrFormula.LimitMode = CInt(Val(CStr(scalingRows(0)("LimitMode"))))
                    If pot.BreakPoint1_ScalingOrFormula.LimitType > 0 Then
                        pot.LimitBasedCalibrationScalings = True
                    Else
                        Dim g1 As Double = CDbl(scalingRows(0)("G1"))
                        Dim o1 As Double = CDbl(scalingRows(0)("O1"))
                        Dim g2 As Double = CDbl(scalingRows(0)("G2"))
                        Dim o2 As Double = CDbl(scalingRows(0)("O2"))
                        Dim g3 As Double
                        If scalingRows(0).Table.Columns.Contains("G3") Then
                            g3 = CDbl(scalingRows(0)("G3"))
                        Else
                            g3 = 1
                        End If
                        Dim o3 As Double
                        If scalingRows(0).Table.Columns.Contains("O3") Then
                            o3 = CDbl(scalingRows(0)("O3"))
                        Else
                            o3 = 0
                        End If
                        pot.BreakPoint1_ScalingOrFormula.scaling = New ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the BP2 axis when the row has a BreakPoint2_Label column. A shared axis reads the
        ''' BreakPoint1_ columns of its own CalibrationSharedAxes row. Without the column, the axis
        ''' is marked absent with Count 1, so the grid still gets one data row, and a neutral
        ''' ScaleConverter is set.
        ''' </summary>
        Private Sub LoadBreakPoint2Definition(ByVal ds As DataSet, ByVal deviceKey As String, ByRef pot As Controllo_tipo_potenziometro, ByVal row As DataRow, ByVal elfOriented As Boolean)
            If row.Table.Columns.Contains("BreakPoint2_Label") Then
                Dim prefix As String = "BreakPoint2_"
                Dim axisRows As DataRow()

                If pot.SharedAxesBased Then
                    axisRows = ds.Tables("CalibrationSharedAxes").Select("FactoryName='" & EscapeFilterValue(CStr(row(prefix & "FactoryName"))) & "'")
                    If axisRows.Length = 0 Then
                        pot.BreakPoint2_Count = 0
                        Exit Sub
                    End If
                    'gli assi condivisi usano sempre le colonne BreakPoint1_
                    prefix = "BreakPoint1_"
                    pot.BreakPoint2_SA_FactoryName = CStr(axisRows(0)("FactoryName"))
                    pot.BreakPoint2_SA_Offset = CInt(axisRows(0)("OffsetByte"))
                    pot.BreakPoint2_SA_Nbyte = CommonHelpers.GetTypeByteLength(axisRows(0))
                Else
                    ReDim axisRows(0)
                    axisRows(0) = row
                End If

                ' BreakPoint2_Exists is set only here; WriteCellValue and LoadFormulaScalings test
                ' it.
                pot.BreakPoint2_Exists = True
                pot.BreakPoint2_Count = CInt(axisRows(0)(prefix & "Count"))
                pot.BreakPoint2_Label = CStr(axisRows(0)(prefix & "Label"))
                pot.BreakPoint2_Format = CStr(axisRows(0)(prefix & "Format"))
                pot.BreakPoint2_Signed = CBool(axisRows(0)("Signed"))
                pot.BreakPoint2_ReferenceChannel.InitAsChannel(CStr(axisRows(0)(prefix & "ReferenceChannel")), ds, deviceKey, elfOriented, CInt(DisplayState.LanguageIndex), DisplayState.IsTooltipShown, "")

                Dim formulaId As String = ""
                Dim formula As String = ""
                If axisRows(0).Table.Columns.Contains("BreakPoint2_FormulaID") Then
                    formulaId = CStr(axisRows(0)("BreakPoint2_FormulaID"))
                    If formulaId <> "" Then
                        formula = ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, ds, CStr(axisRows(0)("CalibrationTypeID")))
                        If formula = "" Then formulaId = ""
                    End If
                End If

                If formulaId <> "" Then
                    pot.BreakPoint2_ScalingOrFormula.FormulaID = formulaId
                    pot.BreakPoint2_ScalingOrFormula.Formula = formula
                    pot.FormulaBasedCalibrationScalings = True
                Else
                    Dim scalingRows As DataRow() = ds.Tables("CalibrationScalings").Select("(ID='" & EscapeFilterValue(CStr(axisRows(0)(prefix & "ScalingID"))) & "')")
                    If scalingRows.Length > 0 Then
                        pot.BreakPoint2_ScalingOrFormula.ScalingID = CStr(axisRows(0)(prefix & "ScalingID"))
                        pot.BreakPoint2_ScalingOrFormula.LimitType = CInt(Val(CStr(scalingRows(0)("LimitType"))))
                        pot.BreakPoint2_ScalingOrFormula.LimitMode = CInt(Val(CStr(scalingRows(0)("LimitMode"))))
                        If pot.BreakPoint2_ScalingOrFormula.LimitType > 0 Then
                            pot.LimitBasedCalibrationScalings = True
                        Else
                            Dim g1 As Double = CDbl(scalingRows(0)("G1"))
                            Dim o1 As Double = CDbl(scalingRows(0)("O1"))
                            Dim g2 As Double = CDbl(scalingRows(0)("G2"))
                            Dim o2 As Double = CDbl(scalingRows(0)("O2"))
                            Dim g3 As Double
                            If scalingRows(0).Table.Columns.Contains("G3") Then
                                g3 = CDbl(scalingRows(0)("G3"))
                            Else
                                g3 = 1
                            End If
                            Dim o3 As Double
                            If scalingRows(0).Table.Columns.Contains("O3") Then
                                o3 = CDbl(scalingRows(0)("O3"))
                            Else
                                o3 = 0
                            End If
                            pot.BreakPoint2_ScalingOrFormula.scaling = New ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0)
                        End If
                    End If
                End If
            Else
                pot.BreakPoint2_Exists = False
                pot.BreakPoint2_Count = 1
                pot.BreakPoint2_Label = ""
                pot.BreakPoint2_Format = ""
                pot.BreakPoint2_ReferenceChannel.InitAsChannel("", Nothing, "", False, CInt(DisplayState.LanguageIndex), False, "")
                pot.BreakPoint2_ScalingOrFormula.FormulaID = ""
                pot.BreakPoint2_ScalingOrFormula.ScalingID = ""
                pot.BreakPoint2_ScalingOrFormula.LimitType = 0
                pot.BreakPoint2_ScalingOrFormula.scaling = New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
            End If
        End Sub

        ''' <summary>
        ''' Fills the BP3 definition from the matched row when it has a BreakPoint3_Label column,
        ''' choosing formula or scaling as for the other axes. Otherwise it marks the third axis
        ''' absent, with empty labels and a neutral ScaleConverter.
        ''' </summary>
        Private Sub LoadBreakPoint3Definition(ByVal ds As DataSet, ByVal deviceKey As String, ByRef pot As Controllo_tipo_potenziometro, ByVal row As DataRow, ByVal elfOriented As Boolean)
            If row.Table.Columns.Contains("BreakPoint3_Label") Then
                ' BreakPoint3_Exists selects the slice layout in BuildPotentiometerGrid and
                ' WriteCellValue.
                pot.BreakPoint3_Exists = True
                pot.BreakPoint3_Label = CStr(row("BreakPoint3_Label"))
                pot.BreakPoint3_Format = CStr(row("BreakPoint3_Format"))
                pot.BreakPoint3_Signed = CBool(row("Signed"))
                pot.BreakPoint3_ReferenceChannel.InitAsChannel(CStr(row("BreakPoint3_ReferenceChannel")), ds, deviceKey, elfOriented, CInt(DisplayState.LanguageIndex), DisplayState.IsTooltipShown, "")

                Dim formulaId As String = ""
                Dim formula As String = ""
                If row.Table.Columns.Contains("BreakPoint3_FormulaID") Then
                    formulaId = CStr(row("BreakPoint3_FormulaID"))
                    If formulaId <> "" Then
                        formula = ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, ds, CStr(row("CalibrationTypeID")))
                        If formula = "" Then formulaId = ""
                    End If
                End If

                If formulaId <> "" Then
                    pot.BreakPoint3_ScalingOrFormula.FormulaID = formulaId
                    pot.BreakPoint3_ScalingOrFormula.Formula = formula
                    pot.FormulaBasedCalibrationScalings = True
                Else
                    Dim scalingRows As DataRow() = ds.Tables("CalibrationScalings").Select("(ID='" & EscapeFilterValue(CStr(row("BreakPoint3_ScalingID"))) & "')")
                    If scalingRows.Length > 0 Then
                        pot.BreakPoint3_ScalingOrFormula.ScalingID = CStr(row("BreakPoint3_ScalingID"))
                        pot.BreakPoint3_ScalingOrFormula.LimitType = CInt(Val(CStr(scalingRows(0)("LimitType"))))
                        pot.BreakPoint3_ScalingOrFormula.LimitMode = CInt(Val(CStr(scalingRows(0)("LimitMode"))))
                        If pot.BreakPoint3_ScalingOrFormula.LimitType > 0 Then
                            pot.LimitBasedCalibrationScalings = True
                        Else
                            Dim g1 As Double = CDbl(scalingRows(0)("G1"))
                            Dim o1 As Double = CDbl(scalingRows(0)("O1"))
                            Dim g2 As Double = CDbl(scalingRows(0)("G2"))
                            Dim o2 As Double = CDbl(scalingRows(0)("O2"))
                            Dim g3 As Double
                            If scalingRows(0).Table.Columns.Contains("G3") Then
                                g3 = CDbl(scalingRows(0)("G3"))
                            Else
                                g3 = 1
                            End If
                            Dim o3 As Double
                            If scalingRows(0).Table.Columns.Contains("O3") Then
                                o3 = CDbl(scalingRows(0)("O3"))
                            Else
                                o3 = 0
                            End If
                            pot.BreakPoint3_ScalingOrFormula.scaling = New ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0)
                        End If
                    End If
                End If
            Else
                pot.BreakPoint3_Exists = False
                pot.BreakPoint3_Label = ""
                pot.BreakPoint3_Format = ""
                pot.BreakPoint3_ReferenceChannel.InitAsChannel("", Nothing, "", False, CInt(DisplayState.LanguageIndex), False, "")
                pot.BreakPoint3_ScalingOrFormula.FormulaID = ""
                pot.BreakPoint3_ScalingOrFormula.ScalingID = ""
                pot.BreakPoint3_ScalingOrFormula.LimitType = 0
                pot.BreakPoint3_ScalingOrFormula.scaling = New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
            End If
        End Sub

        ''' <summary>
        ''' Reads a record of quoted fields starting at stack(filepoint) into buf. Row 1 holds the
        ''' first line's fields at columns 1..n, and each following line with LineType 3 fills the
        ''' next row. buf's second dimension is reset and grown as needed, but its first dimension
        ''' must already cover every row. On return filepoint is the last line consumed; running
        ''' past lastIndex shows message 36 and leaves filepoint at lastIndex + 1.
        ''' </summary>
        Public Sub ParseDelimitedLines(ByRef stack() As ParsedLine, ByRef filepoint As Integer, ByVal lastIndex As Integer, ByRef buf(,) As String)
            Dim ExitAns As MsgBoxResult
            Dim pre_leggio_SubScript As Integer
            Dim pre_leggio_1rigaProgetAREE As String = ""
            Dim xx As Integer
            Dim primo As Integer
            Dim ultimo As Integer
            Dim indpre As Integer

            ReDim buf(UBound(buf, 1), 0)
            ' Only the first line is upper-cased; continuation lines are parsed as they stand.
            Dim currentLine As String = UCase(stack(filepoint).LineText)
            While True
                ' The row subscript starts at 1 and goes up once per line read.
                pre_leggio_SubScript = CShort(pre_leggio_SubScript + 1)
                indpre = 1
                xx = 0
                Do
                    ' Each call finds the next text between double quotes from position indpre.
                    ' primo > 0 means one was found, and ultimo gives its end.
                    StringModule.EstrapolaStringaFraDelimitatori(indpre, currentLine, StringModule.Virgolette(), StringModule.Virgolette(), pre_leggio_1rigaProgetAREE, primo, ultimo, StringComparison.Ordinal)

                    If primo > 0 Then
                        xx = CShort(xx + 1)
                        ' Columns are added one at a time, keeping the fields already stored.
                        If UBound(buf, 2) < xx Then ReDim Preserve buf(UBound(buf, 1), xx)
                        buf(pre_leggio_SubScript, xx) = Trim(pre_leggio_1rigaProgetAREE)
                        ' The next search starts two characters past ultimo.
                        indpre = ultimo + 2
                    End If
                Loop While primo > 0

                ' Looks ahead one line: a continuation line is consumed, and any other line is
                ' given back by the decrement below.
                filepoint = filepoint + 1
                If filepoint > lastIndex Then
                    ExitAns = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 36, New String() {Str(filepoint)})
                Else
                    currentLine = stack(filepoint).LineText

                    If stack(filepoint).LineType = 3 Then
                        Continue While
                    End If

                    filepoint = filepoint - 1
                End If
                Exit While
            End While

        End Sub

        ''' <summary>
        ''' Reads lines from file number io_file until one starts with @ or #, leaves it in buffriga
        ''' and returns True. Empty lines and all others are skipped. Reaching end of file returns
        ''' False.
        ''' </summary>
        Public Function ReadNextDataLine(ByRef io_file As Short, ByRef buffriga As String) As Boolean
            Dim codeline As Boolean
            codeline = False

            While True

                ' EOF is checked before each read, so an exhausted file returns False at once.
                If EOF(io_file) Then Exit While
                buffriga = LineInput(io_file)

                If Len(buffriga) > 0 Then
                    Select Case Left(buffriga, 1)
                        Case "@"
                            codeline = True
                            Exit While
                        Case "#"
                            codeline = True
                            Exit While
                        Case Else
                    End Select
                End If
            End While
            ReadNextDataLine = codeline
        End Function

        ''' <summary>
        ''' When the channel's last reading succeeded, copies it into dato_tmp and turns any "no"
        ''' marker into an empty string, so the next HighlightNearestCell comparison differs and
        ''' repaints. When the reading failed and the window is loaded, it reloads permissions,
        ''' updates the server label, clears the highlight and sets the markers to "no", which makes
        ''' UpdateChartsFromAnimation skip highlighting. dato_tmp is left unchanged on failure.
        ''' </summary>
        Public Sub RefreshReferenceChannelValue(ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro, ByRef dato_tmp As Double, ByRef Channel As OnTheFlyChannel)

            If Channel.EsitoUltimaLettura Then
                dato_tmp = Channel.GetUltimoValoreNumericoLetto()

                If pot.Lastdato1 = "no" Then pot.Lastdato1 = ""
                If pot.Lastdato2 = "no" Then pot.Lastdato2 = ""

            Else 'variabile non valutabile nella situazione attuale
                If DisplayState.FormStates(ctrl.windowindex).Loaded Then

                    hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)
                    MdiController.UpdateServerIpLabel()

                    ClearHighlightedCell(ctrl, pot, pot.MySideGrid, ctrl.windowindex)
                    pot.Lastdato1 = "no"                   'variabile che tiene in memoria l'ultimo dato scritto
                    pot.Lastdato2 = "no"                   'variabile che tiene in memoria l'ultimo dato scritto
                    pot.UltimaRigaModificata = 0
                    pot.UltimaColonnaModificata = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns one byte of table data. When refreshmem is True it comes from mem_buff.
        ''' Otherwise it is read from the device at startaddress + byteoffset and, when writemem is
        ''' True, also stored in mem_buff. A failed device read returns -1, which the Short return
        ''' type keeps apart from byte values 0..255.
        ''' </summary>
        Public Function ReadByteWithCache(ByVal DeviceName As String, ByVal startaddress As ULong, ByVal byteoffset As Long, ByVal refreshmem As Boolean, ByVal writemem As Boolean, ByVal mem_buff() As Byte) As Short

            Dim retvalue As Short
            Dim loc_byte As Byte
            If refreshmem Then
                retvalue = mem_buff(CInt(byteoffset))
            Else
                If ReadSingleByteFromEcu(DeviceName, CULng(startaddress + byteoffset), loc_byte) Then
                    retvalue = loc_byte
                    If writemem Then
                        mem_buff(CInt(byteoffset)) = loc_byte
                    End If
                Else
                    retvalue = -1   'valore non autorizzato a seguito di una rilettura fallita
                End If
            End If
            Return retvalue

        End Function

        ''' <summary>
        ''' Forces a full reload of a potentiometer's binding. Zeroing Iniziotabella and the loaded
        ''' flag meets RefreshCalibrationWindow's entry condition and makes it reload addresses,
        ''' while setting the password flag lets it load the table definition. Runs only when the
        ''' control is found.
        ''' </summary>
        Public Sub ResetPasswordPotentiometer(ByVal ctrl As CtrlWinClass)
            CommonModuleAC.SuperDebugPrint("reset password pot")
            Dim varvarvar As Boolean
            With DisplayState.DisplayForms(ctrl.windowindex).GetPotentiometerControl(ctrl.MyKeyInCollection, varvarvar)
                If varvarvar Then
                    .Iniziotabella = 0
                    .TabellaCollegatacaricataCorrettamente = False
                    ctrl.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True
                    RefreshCalibrationWindow(False, ctrl, 1100)
                    ' The range is reconfigured after the reload. With the link enabled and
                    ' PotSliderID 7, the slider is then set to the current pointer value.
                    DeviceLinkModule.ConfigurePotRange(ctrl.windowindex, ctrl)

                    If DeviceLinkModule.LinkEnabled Then
                        If ctrl.PotSliderID = 7 Then
                            DisplayState.DisplayForms(ctrl.windowindex).SetPotentiometerValue(ctrl, DisplayState.DisplayForms(ctrl.windowindex).GetPointerValue(ctrl))
                        End If
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Shows message 33 with the device name as its only argument.
        ''' </summary>
        Public Sub ShowWriteError(ByVal wrong_device As String)
            Dim myAns As MsgBoxResult

            Dim cmdLineSplit(0) As String
            cmdLineSplit(0) = wrong_device
            myAns = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 33, cmdLineSplit)

        End Sub

        ''' <summary>
        ''' Splits sourceInt into one or two bytes in trgByteArray(1) and (2). With LSB_MSByteFirst
        ''' the low byte comes first, so 0x1234 gives 0x34, 0x12; otherwise 0x12, 0x34. For one byte
        ''' only the low byte is kept, so 300 gives 44. Two-byte values above 65535 set
        ''' valOBJELF_OUTOFLIMITS and leave both bytes 0; 70000, for example, has a high part of
        ''' 273.
        ''' </summary>
        Public Sub SplitValueToBytes(ByVal sourceInt As ULong, ByVal numBytes As Byte, ByRef trgByteArray() As Byte, ByVal LSB_MSByteFirst As Boolean, ByRef valOBJELF_OUTOFLIMITS As Boolean)
            Dim Tmp1LONG As UInt64
            Dim Tmp2LONG As Long

            valOBJELF_OUTOFLIMITS = False

            ' Both bytes are cleared first, so the out-of-range exit leaves zeros.
            trgByteArray(1) = 0
            trgByteArray(2) = 0

            ' Tmp1LONG is the low byte.
            Tmp1LONG = CULng(sourceInt Mod 256)

            If numBytes = 1 Then
                trgByteArray(1) = CByte(Tmp1LONG)
                trgByteArray(2) = 0
            Else
                ' Tmp2LONG is the part above the low byte, divided by 256.
                Tmp2LONG = CLng((sourceInt - Tmp1LONG) / 256)

                If Tmp2LONG > 255 Then
                    valOBJELF_OUTOFLIMITS = True
                    Exit Sub
                End If

                Tmp2LONG = CLng((sourceInt - Tmp1LONG) / 256)
                If Not LSB_MSByteFirst Then
                    trgByteArray(1) = CByte(Tmp2LONG)
                    trgByteArray(2) = CByte(Tmp1LONG)
                Else
                    trgByteArray(1) = CByte(Tmp1LONG)
                    trgByteArray(2) = CByte(Tmp2LONG)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads one byte from the device at absaddr when DisplayState.IsTooltipShown is True. The
        ''' read must report a count of 1, and the byte is taken from index 1. Otherwise rdata is 0
        ''' and False is returned.
        ''' </summary>
        Public Function ReadSingleByteFromEcu(ByVal eCANname As String, ByVal absaddr As ULong, ByRef rdata As Byte) As Boolean

            Dim canbus_is_busy As Boolean
            Dim px0Buf As Byte()
            If DisplayState.IsTooltipShown Then

                px0Buf = New Byte() {}
                If MdiController.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(DisplayState.IsTooltipShown, eCANname, absaddr, 1, px0Buf, canbus_is_busy) = 1 Then
                    rdata = px0Buf(1)
                    ReadSingleByteFromEcu = True
                Else
                    rdata = &H0
                    ReadSingleByteFromEcu = False
                End If
            Else
                rdata = &H0
                ReadSingleByteFromEcu = False
            End If
        End Function

        ''' <summary>
        ''' Resets a row's fields to empty values and a neutral ScaleConverter, built with the same
        ''' arguments used for absent axes.
        ''' </summary>
        Public Sub ResetRowData(ByRef rowinfo As RigaClassFromDatabase)

            rowinfo.Assoluto = False
            rowinfo.VarName = ""
            rowinfo.TMP_PRO_DES_ParaDes0 = 0
            rowinfo.Scaling = New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)

            rowinfo.ReferenceChannelStatTabOFactoryName = ""
            rowinfo.MinEdit = 0
            rowinfo.MaxEdit = 0
            rowinfo.indice_correlato = 0

        End Sub

        ''' <summary>
        ''' Converts a raw value with the control's CustomScaling, using the byte count returned for
        ''' this control and the sign taken from its representation type.
        ''' </summary>
        Public Function GetCustomScaledValue(ByRef ctrl As CtrlWinClass, ByRef var_value As ULong) As Double
            Dim NumBytesFiltro As Integer

            NumBytesFiltro = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
            GetCustomScaledValue = ctrl.CustomScaling.BintoingDouble_X(var_value, NumBytesFiltro, GallaNor.EvneZa.IsSigned(ctrl.RepresentationAndControlType))

        End Function

        ''' <summary>
        ''' Calls SetSwitchStatus on each loaded display form.
        ''' </summary>
        Public Sub RefreshAllControllers()

            Dim myindex As Short
            For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                If DisplayState.FormStates(myindex).Loaded Then DisplayState.DisplayForms(myindex).SetSwitchStatus()
            Next
        End Sub

        ''' <summary>
        ''' For every visible side grid of an updatable potentiometer with a calibration password,
        ''' clears the highlight and resets the tracking state. Highlighting then resumes only after
        ''' RefreshReferenceChannelValue next reads a channel successfully.
        ''' </summary>
        Public Sub ReapplyColumnLayouts()

            Dim myindex As Short
            Dim errore_var As Boolean

            For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                If DisplayState.FormStates(myindex).Loaded Then
                    For Each myctrl As CtrlWinClass In DisplayState.ControlCache(myindex).Values
                        If myctrl.CtrlAggiornabile = True Then

                            If myctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then

                                If DeviceLinkModule.HasCalibrationPassword(myctrl) Then
                                    Dim pot As Controllo_tipo_potenziometro = DisplayState.DisplayForms(myctrl.windowindex).GetPotentiometerControl(myctrl.MyKeyInCollection, errore_var)

                                    If pot.MySideGrid.Visible Then

                                        ClearHighlightedCell(myctrl, pot, pot.MySideGrid, myindex)

                                        pot.Lastdato1 = "no"
                                        pot.Lastdato2 = "no"
                                        pot.UltimaRigaModificata = 0
                                        pot.UltimaColonnaModificata = 0

                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            Next
        End Sub

        ''' <summary>
        ''' Per-cycle animation update over all loaded windows. Type 104 controls follow the BP1
        ''' reference channel, type 105 controls follow BP1 and BP2, and type 6 potentiometers with
        ''' a password highlight their side grid and switch cuboid slices when the nearest BP3
        ''' changes. Whenever a channel is missing or its last read failed, the grid highlight is
        ''' restored, the window's tracking values are reset to "no" and 0, and the chart marker is
        ''' cleared once, guarded by SymbolClearingStatus.
        ''' </summary>
        Public Sub UpdateChartsFromAnimation()
            Dim myindex As Short
            Dim data As Double
            Dim data1 As Double
            Dim data2 As Double
            Dim data_3d As Double
            Dim errore_var_ui As Boolean
            Dim temp3d As Integer

            For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                If DisplayState.FormStates(myindex).Loaded Then
                    For Each myctrl As CtrlWinClass In DisplayState.ControlCache(myindex).Values
                        ' Only updatable controls take part.
                        If myctrl.CtrlAggiornabile Then

                            Select Case myctrl.tipo

                                Case 104
                                    'array di calibrazione a una dimensione (curva)
                                    Dim calibrationArray As Controllo_tipo_CalibrationArray = DisplayState.DisplayForms(myctrl.windowindex).GetCalibrationArrayControl(myctrl.MyKeyInCollection, errore_var_ui)

                                    ' Animation runs only when online, active and available, and a
                                    ' BP1 channel exists.
                                    If DisplayState.IsTooltipShown And calibrationArray.animation_is_active And calibrationArray.animation_is_available And DisplayState.FormStates(myindex).ReferenceChannel_BP1 IsNot Nothing Then

                                        If DisplayState.FormStates(myindex).ReferenceChannel_BP1.EsitoUltimaLettura Then

                                            calibrationArray.AnalizzaPuntoAnimazione(DisplayState.IsTooltipShown, 1, DisplayState.FormStates(myindex).ReferenceChannel_BP1, data)
                                            data1 = data
                                            calibrationArray.AnalizzaReferenceChannelCollegatoAArray(DisplayState.IsTooltipShown, DisplayState.FormStates(myindex).ReferenceChannel_VAR, data_3d)
                                            ' The table type in the element row picks
                                            ' Aggiorna_breakpoint_attivo_in_Grid or its _gradoni
                                            ' variant. Both are skipped while LastDato1_Grid is
                                            ' "no".
                                            Select Case CInt(DisplayState.FormStates(myindex).CalibrationArrayElementValuesDataRow("Type"))
                                                Case 2, 4, 62, 64
                                                    If DisplayState.FormStates(myindex).LastDato1_Grid <> "no" Then
                                                        calibrationArray.Aggiorna_breakpoint_attivo_in_Grid(data1, data2)
                                                        calibrationArray.RefreshCurveAxisValue(data1, data_3d)
                                                    End If

                                                Case 7, 67
                                                    If DisplayState.FormStates(myindex).LastDato1_Grid <> "no" Then
                                                        calibrationArray.Aggiorna_breakpoint_attivo_in_Grid_gradoni(data1, data2)
                                                        calibrationArray.RefreshCurveAxisValue(data1, data_3d)
                                                    End If

                                            End Select

                                        Else

                                            calibrationArray.Ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                            DisplayState.FormStates(myindex).LastDato1_Grid = "no"
                                            DisplayState.FormStates(myindex).LastDato2_Grid = "no"
                                            DisplayState.FormStates(myindex).Lastr_trovato = 0
                                            DisplayState.FormStates(myindex).Lastc_trovato = 0

                                            ' SymbolClearingStatus makes the chart clearing run
                                            ' once per lost reading rather than on every cycle.
                                            If myctrl.TwoDChartType > 0 Then
                                                If DisplayState.FormStates(myindex).SymbolClearingStatus = False Then

                                                    DisplayState.FormStates(myindex).SymbolClearingStatus = True
                                                    DisplayState.FormStates(myindex).LastDato_Graph = "no"

                                                    calibrationArray.StripGrafico.Labels(1).Visible = False

                                                    Try
                                                        If calibrationArray.StripGrafico.Charts(0).Axis(StandardAxis.Depth).ConstLines.Count > 0 Then
                                                            Dim constLine As NAxisConstLine = calibrationArray.StripGrafico.Charts(0).Axis(StandardAxis.Depth).ConstLines(0)
                                                            ' The depth-axis line is moved to 1000 below
                                                            ' AssexGraficoMin; any error is only logged.
                                                            constLine.Value = DisplayState.FormStates(myindex).AssexGraficoMin - 1000
                                                        End If
                                                    Catch ex As Exception
                                                        CommonModuleAC.SuperDebugPrint(ex.Message)
                                                    End Try

                                                    calibrationArray.StripGrafico.Refresh()

                                                End If
                                            End If

                                            ' The chart's animation point is marked invalid after
                                            ' the reading is lost.
                                            calibrationArray.ChartVar_ValidAnimationPoint = False
                                        End If
                                    Else

                                        ' Grid colors are restored only when animation was active.
                                        If calibrationArray.animation_is_active Then calibrationArray.Ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                        DisplayState.FormStates(myindex).LastDato1_Grid = "no"
                                        DisplayState.FormStates(myindex).LastDato2_Grid = "no"
                                        DisplayState.FormStates(myindex).Lastr_trovato = 0
                                        DisplayState.FormStates(myindex).Lastc_trovato = 0

                                        If myctrl.TwoDChartType > 0 Then
                                            If DisplayState.FormStates(myindex).SymbolClearingStatus = False Then

                                                DisplayState.FormStates(myindex).SymbolClearingStatus = True
                                                DisplayState.FormStates(myindex).LastDato_Graph = "no"

                                                ' The second label's text is cleared only when the
                                                ' chart has two labels and the first one is not
                                                ' empty.
                                                If calibrationArray.StripGrafico.Labels.Count = 2 Then
                                                    If calibrationArray.StripGrafico.Labels(0).Text <> "" Then
                                                        calibrationArray.StripGrafico.Labels(1).Text = ""
                                                        calibrationArray.StripGrafico.Labels(1).Visible = False
                                                    End If
                                                End If

                                                With calibrationArray.StripGrafico.Charts(0)
                                                    ' The depth-axis line is moved only when the chart
                                                    ' has more than two axes.
                                                    If .Axes.Count > 2 Then
                                                        If .Axis(StandardAxis.Depth).ConstLines.Count > 0 Then
                                                            Dim constLine As NAxisConstLine = .Axis(StandardAxis.Depth).ConstLines(0)
                                                            constLine.Value = DisplayState.FormStates(myindex).AssexGraficoMin - 1000
                                                        End If
                                                    End If
                                                End With

                                                calibrationArray.StripGrafico.Refresh()
                                            End If
                                        End If
                                    End If

                                Case 105
                                    'array di calibrazione a due dimensioni (mappa)
                                    Dim calibrationMap As Controllo_tipo_CalibrationArray = DisplayState.DisplayForms(myctrl.windowindex).GetCalibrationArrayControl(myctrl.MyKeyInCollection, errore_var_ui)

                                    ' Map animation needs both the BP1 and BP2 channels to exist.
                                    If DisplayState.IsTooltipShown And calibrationMap.animation_is_active And calibrationMap.animation_is_available And DisplayState.FormStates(myindex).ReferenceChannel_BP1 IsNot Nothing And DisplayState.FormStates(myindex).ReferenceChannel_BP2 IsNot Nothing Then

                                        If DisplayState.FormStates(myindex).ReferenceChannel_BP1.EsitoUltimaLettura And DisplayState.FormStates(myindex).ReferenceChannel_BP2.EsitoUltimaLettura Then

                                            calibrationMap.AnalizzaPuntoAnimazione(DisplayState.IsTooltipShown, 1, DisplayState.FormStates(myindex).ReferenceChannel_BP1, data)
                                            data1 = data
                                            calibrationMap.AnalizzaPuntoAnimazione(DisplayState.IsTooltipShown, 2, DisplayState.FormStates(myindex).ReferenceChannel_BP2, data)
                                            data2 = data
                                            calibrationMap.AnalizzaReferenceChannelCollegatoAArray(DisplayState.IsTooltipShown, DisplayState.FormStates(myindex).ReferenceChannel_VAR, data_3d)
                                            Select Case CInt(DisplayState.FormStates(myindex).CalibrationArrayElementValuesDataRow("Type"))
                                                Case 3, 5, 63, 65
                                                    If DisplayState.FormStates(myindex).LastDato1_Grid <> "no" And DisplayState.FormStates(myindex).LastDato2_Grid <> "no" Then
                                                        calibrationMap.Aggiorna_breakpoint_attivo_in_Grid(data1, data2)
                                                        calibrationMap.RefreshMapAxisValue(data1, data2, data_3d)
                                                        ' For 3D views, the chart is updated only when the
                                                        ' animated value or breakpoint indices differ from
                                                        ' their pre values, which are copied into the
                                                        ' current ones first.
                                                        If calibrationMap.GetVisualizzazione3d() Then
                                                            calibrationMap.ChartVar_ValidAnimationPoint = True
                                                            If calibrationMap.ChartVar_animated_C_Val <> calibrationMap.ChartVar_animated_pre_C_Val Or calibrationMap.ChartVar_animated_R_Val <> calibrationMap.ChartVar_animated_pre_R_Val Then
                                                                calibrationMap.ChartVar_animated_C_Val = calibrationMap.ChartVar_animated_pre_C_Val
                                                                calibrationMap.ChartVar_animated_R_Val = calibrationMap.ChartVar_animated_pre_R_Val
                                                                calibrationMap.Chart3D_MostraValoriDeiBP()
                                                            End If
                                                            If calibrationMap.ChartVar_animated_C_BP <> calibrationMap.ChartVar_animated_pre_C_BP Or calibrationMap.ChartVar_animated_R_BP <> calibrationMap.ChartVar_animated_pre_R_BP Then
                                                                calibrationMap.ChartVar_animated_C_BP = calibrationMap.ChartVar_animated_pre_C_BP
                                                                calibrationMap.ChartVar_animated_R_BP = calibrationMap.ChartVar_animated_pre_R_BP
                                                                calibrationMap.Chart3D_aggiorna_grafico3d(False)
                                                            End If
                                                        End If
                                                    End If

                                                Case 8, 68
                                                    If DisplayState.FormStates(myindex).LastDato1_Grid <> "no" And DisplayState.FormStates(myindex).LastDato2_Grid <> "no" Then
                                                        calibrationMap.Aggiorna_breakpoint_attivo_in_Grid_gradoni(data1, data2)
                                                        calibrationMap.RefreshMapAxisValue(data1, data2, data_3d)
                                                    End If

                                            End Select

                                        Else

                                            calibrationMap.Ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                            DisplayState.FormStates(myindex).LastDato1_Grid = "no"
                                            DisplayState.FormStates(myindex).LastDato2_Grid = "no"
                                            DisplayState.FormStates(myindex).Lastr_trovato = 0
                                            DisplayState.FormStates(myindex).Lastc_trovato = 0

                                            If myctrl.TwoDChartType > 0 Then
                                                If DisplayState.FormStates(myindex).SymbolClearingStatus = False Then

                                                    DisplayState.FormStates(myindex).SymbolClearingStatus = True
                                                    DisplayState.FormStates(myindex).LastDato_Graph = "no"

                                                    calibrationMap.StripGrafico.Labels(1).Visible = False

                                                    Try
                                                        If calibrationMap.StripGrafico.Charts(0).Axis(StandardAxis.Depth).ConstLines.Count > 0 Then
                                                            Dim constLine As NAxisConstLine = calibrationMap.StripGrafico.Charts(0).Axis(StandardAxis.Depth).ConstLines(0)
                                                            constLine.Value = DisplayState.FormStates(myindex).AssexGraficoMin - 1000
                                                        End If
                                                    Catch ex As Exception
                                                        CommonModuleAC.SuperDebugPrint(ex.Message)
                                                    End Try

                                                    calibrationMap.StripGrafico.Refresh()

                                                End If
                                            End If

                                            ' Breakpoint indices of -1 with ValidAnimationPoint
                                            ' False remove the 3D marker. The redraw happens once
                                            ' because the flag is cleared here.
                                            If calibrationMap.GetVisualizzazione3d() Then
                                                If calibrationMap.ChartVar_ValidAnimationPoint Then
                                                    calibrationMap.ChartVar_ValidAnimationPoint = False
                                                    calibrationMap.ChartVar_animated_C_BP = -1
                                                    calibrationMap.ChartVar_animated_R_BP = -1
                                                    calibrationMap.Chart3D_aggiorna_grafico3d(False)
                                                End If
                                            End If
                                        End If
                                    Else

                                        If calibrationMap.animation_is_active Then calibrationMap.Ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                        DisplayState.FormStates(myindex).LastDato1_Grid = "no"
                                        DisplayState.FormStates(myindex).LastDato2_Grid = "no"
                                        DisplayState.FormStates(myindex).Lastr_trovato = 0
                                        DisplayState.FormStates(myindex).Lastc_trovato = 0

                                        If myctrl.TwoDChartType > 0 Then
                                            If DisplayState.FormStates(myindex).SymbolClearingStatus = False Then

                                                DisplayState.FormStates(myindex).SymbolClearingStatus = True
                                                DisplayState.FormStates(myindex).LastDato_Graph = "no"

                                                If calibrationMap.StripGrafico.Labels.Count = 2 Then
                                                    If calibrationMap.StripGrafico.Labels(0).Text <> "" Then
                                                        calibrationMap.StripGrafico.Labels(1).Text = ""
                                                        calibrationMap.StripGrafico.Labels(1).Visible = False
                                                    End If
                                                End If

                                                With calibrationMap.StripGrafico.Charts(0)
                                                    If .Axes.Count > 2 Then
                                                        If .Axis(StandardAxis.Depth).ConstLines.Count > 0 Then
                                                            Dim constLine As NAxisConstLine = .Axis(StandardAxis.Depth).ConstLines(0)
                                                            constLine.Value = DisplayState.FormStates(myindex).AssexGraficoMin - 1000
                                                        End If
                                                    End If
                                                End With

                                                calibrationMap.StripGrafico.Refresh()
                                            End If
                                        End If

                                        If calibrationMap.GetVisualizzazione3d() Then
                                            If calibrationMap.ChartVar_ValidAnimationPoint Then
                                                calibrationMap.ChartVar_ValidAnimationPoint = False
                                                calibrationMap.ChartVar_animated_C_BP = -1
                                                calibrationMap.ChartVar_animated_R_BP = -1
                                                calibrationMap.Chart3D_aggiorna_grafico3d(False)
                                            End If
                                        End If
                                    End If

                                Case 6
                                    If DeviceLinkModule.HasCalibrationPassword(myctrl) Then
                                        Dim pot As Controllo_tipo_potenziometro = DisplayState.DisplayForms(myctrl.windowindex).GetPotentiometerControl(myctrl.MyKeyInCollection, errore_var_ui)

                                        ' Types 2, 4, 62 and 64 follow BP1 only; types 3, 5, 63
                                        ' and 65 follow both axes.
                                        Select Case pot.PotArrayType
                                            Case 2, 4, 62, 64
                                                RefreshReferenceChannelValue(myctrl, pot, data, pot.BreakPoint1_ReferenceChannel)
                                                data1 = data
                                                ' Highlighting is skipped while Lastdato1 is "no",
                                                ' that is, until RefreshReferenceChannelValue sees a
                                                ' successful reading.
                                                If pot.Lastdato1 <> "no" Then
                                                    If DisplayState.FormStates(myindex).Loaded Then
                                                        HighlightNearestCell(myctrl, pot, pot.MySideGrid, myindex, data1, data2)
                                                    End If
                                                End If

                                            Case 3, 5, 63, 65
                                                RefreshReferenceChannelValue(myctrl, pot, data, pot.BreakPoint1_ReferenceChannel)
                                                data1 = data
                                                RefreshReferenceChannelValue(myctrl, pot, data, pot.BreakPoint2_ReferenceChannel)
                                                data2 = data

                                                ' When the nearest BP3 slice changes, the grid is
                                                ' rebuilt for the new slice and highlight tracking
                                                ' is reset. The control is placed again if its grid
                                                ' is hidden.
                                                If pot.BreakPoint3_Exists Then
                                                    temp3d = FindNearestBreakPoint3Index(myctrl)
                                                    If temp3d <> pot.Bp_3d_corrente Then
                                                        pot.Bp_3d_corrente = temp3d
                                                        pot.TabellaCollegatacaricataCorrettamente = LoadTableIntoGrid(myindex, myctrl, pot, pot.MySideGrid)
                                                        If pot.TabellaCollegatacaricataCorrettamente Then
                                                            pot.Lastdato1 = "no"
                                                            pot.Lastdato2 = "no"
                                                            pot.UltimaRigaModificata = 0
                                                            pot.UltimaColonnaModificata = 0
                                                            If Not pot.MySideGrid.Visible Then
                                                                Dim placed As Boolean = False
                                                                DisplayState.DisplayForms(myindex).PlaceControl(True, myctrl, -1, placed, True, True, False)
                                                                DisplayState.FormStates(myindex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If pot.Lastdato1 <> "no" And pot.Lastdato2 <> "no" Then
                                                    If DisplayState.FormStates(myindex).Loaded Then
                                                        HighlightNearestCell(myctrl, pot, pot.MySideGrid, myindex, data1, data2)
                                                    End If
                                                End If
                                        End Select
                                    End If
                            End Select
                        End If
                    Next

                End If
            Next

        End Sub

        ''' <summary>
        ''' True only when ECTCalibrationMethods.CalibrazioniValide accepts the dataset and
        ''' CalibrationTypes has exactly one row whose ID equals StoreDescriptorName.
        ''' </summary>
        Public Function HasValidCalibrationType(ByVal Dataset As DataSet, ByVal ctrl As CtrlWinClass) As Boolean
            Dim res As Boolean

            res = False

            'per le calibrazioni la categoria della tabella è il nome del descrittore
            Dim CategoriaTabella As String = ctrl.StoreDescriptorName

            ' Leaving here before res is assigned returns False.
            If Not ECTCalibrationMethods.CalibrazioniValide(Dataset) Then Exit Function

            If Dataset.Tables.Contains("CalibrationTypes") Then

                Dim myrows As DataRow()

                myrows = Dataset.Tables("CalibrationTypes").Select("ID=" & "'" & EscapeFilterValue(CategoriaTabella) & "'")
                If myrows.Length = 1 Then res = True
            End If

            HasValidCalibrationType = res
        End Function

        ''' <summary>
        ''' Completes scalings that depend on live device data, at most once per table definition.
        ''' Formula scalings read the macro table, find the variables each formula uses, read their
        ''' values online and compute each formula's scaling. Limit scalings read a limits table and
        ''' apply ApplyLimitScaling to each axis. FormulaData and LimitsData record success, and a
        ''' failed online read leaves them False so the next call tries again.
        ''' LoadCalibrationMetadata clears both.
        ''' </summary>
        Public Sub LoadFormulaScalings(ByVal ctrl As CtrlWinClass, ByRef pot As Controllo_tipo_potenziometro)
            Dim min As Double
            Dim max As Double

            'calibrazione a formula
            If pot.FormulaBasedCalibrationScalings And Not pot.FormulaData Then
                Dim Variabiliutilizzateinformula As New Dictionary(Of String, CalibrationValueStructureAndContent)
                Dim TableRowsClone As New DataSet

                Dim RowVarLocal As Boolean
                Dim RowBreakPoint1Local As Boolean = False
                Dim RowBreakPoint2Local As Boolean = False

                Dim varTypeCurentVar As String = ""

                Dim wwww As Boolean = False
                Dim qqqq As Boolean = False

                ' The device macro table is read into TableRowsClone for the formula variable
                ' lookup.
                If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, TableRowsClone, ECTDeviceFunctions.CleanMultiDeviceSuffix(ctrl.DbMisCompleto_get()), RowVarLocal, RowBreakPoint1Local, RowBreakPoint2Local, varTypeCurentVar, False, wwww, qqqq, False, True) Then

                    GallaNor.EvneZa.RicavaVariabiliFormule(TableRowsClone, Variabiliutilizzateinformula, Trim(ctrl.StoreDescriptorName))

                    Dim MyDeviceRead_Snapshot_ligthDF As ECTLimitsClass = New ECTLimitsClass(MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CalibrationEditor, MdiController.MenuDataSet, DisplayState.TitleText)

                    ' The values of the formula variables are read online into
                    ' Variabiliutilizzateinformula.
                    If MyDeviceRead_Snapshot_ligthDF.Leggi_valori_formula_on_line(MdiController.MdiForm.Text, WindowMessageNotifier.DisplayMessageManagerName(), MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, ctrl.DbMisCompleto_get(), LorneNex.SoftwareCategory.CalibrationType_Map, Variabiliutilizzateinformula) Then

                        ' Every formula scaling uses NByteSingleValue as its byte width.
                        If pot.DataRow_Var_ScalingOrFormula.FormulaID <> "" Then GallaNor.EvneZa.GetFormulaScaling(pot.DataRow_Var_ScalingOrFormula.Formula, Variabiliutilizzateinformula, pot.NByteSingleValue, min, max, pot.DataRow_Var_ScalingOrFormula.scaling)

                        If pot.BreakPoint1_ScalingOrFormula.FormulaID <> "" Then GallaNor.EvneZa.GetFormulaScaling(pot.BreakPoint1_ScalingOrFormula.Formula, Variabiliutilizzateinformula, pot.NByteSingleValue, min, max, pot.BreakPoint1_ScalingOrFormula.scaling)

                        If pot.BreakPoint2_Exists And pot.BreakPoint2_ScalingOrFormula.FormulaID <> "" Then GallaNor.EvneZa.GetFormulaScaling(pot.BreakPoint2_ScalingOrFormula.Formula, Variabiliutilizzateinformula, pot.NByteSingleValue, min, max, pot.BreakPoint2_ScalingOrFormula.scaling)

                        If pot.BreakPoint3_Exists And pot.BreakPoint3_ScalingOrFormula.FormulaID <> "" Then GallaNor.EvneZa.GetFormulaScaling(pot.BreakPoint3_ScalingOrFormula.Formula, Variabiliutilizzateinformula, pot.NByteSingleValue, min, max, pot.BreakPoint3_ScalingOrFormula.scaling)

                        pot.FormulaData = True
                    End If
                    ' The reader is disposed whether or not the online read succeeded, and
                    ' TableRowsClone is disposed even when the macro read fails.
                    MyDeviceRead_Snapshot_ligthDF.Dispose()
                End If

                TableRowsClone.Dispose()
            End If

            'calibrazione a limiti
            If pot.LimitBasedCalibrationScalings And Not pot.LimitsData Then

                Dim MyDeviceRead_Snapshot_ligth As ECTLimitsClass = New ECTLimitsClass(MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CalibrationEditor, MdiController.MenuDataSet, DisplayState.TitleText)

                ' cmd_tab_val has indices 0..30, which ApplyLimitScaling reads at LimitType and
                ' LimitType + 10.
                Dim cmd_tab_val(30) As Double

                If MyDeviceRead_Snapshot_ligth.Leggi_limiti_on_line(MdiController.MdiForm.Text, WindowMessageNotifier.DisplayMessageManagerName(), MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, ctrl.DbMisCompleto_get(), Trim(ctrl.StoreDescriptorName), LorneNex.SoftwareCategory.CalibrationType_Map, cmd_tab_val) Then

                    ' Any False from ApplyLimitScaling skips the LimitsData latch and goes
                    ' straight to disposal.
                    If pot.DataRow_Var_ScalingOrFormula.LimitType > 0 Then If Not ApplyLimitScaling(pot.DataRow_Var_ScalingOrFormula, cmd_tab_val) Then GoTo close_disp_limit_AnyMsg

                    If pot.BreakPoint1_ScalingOrFormula.LimitType > 0 Then If Not ApplyLimitScaling(pot.BreakPoint1_ScalingOrFormula, cmd_tab_val) Then GoTo close_disp_limit_AnyMsg

                    If pot.BreakPoint2_Exists And pot.BreakPoint2_ScalingOrFormula.LimitType > 0 Then If Not ApplyLimitScaling(pot.BreakPoint2_ScalingOrFormula, cmd_tab_val) Then GoTo close_disp_limit_AnyMsg

                    If pot.BreakPoint3_Exists And pot.BreakPoint3_ScalingOrFormula.LimitType > 0 Then If Not ApplyLimitScaling(pot.BreakPoint3_ScalingOrFormula, cmd_tab_val) Then GoTo close_disp_limit_AnyMsg
                    pot.LimitsData = True
                End If

' Reached on success and after any failed axis, so the limits reader is always disposed.
close_disp_limit_AnyMsg:
                MyDeviceRead_Snapshot_ligth.Dispose()

            End If
        End Sub

        ''' <summary>
        ''' Builds a linear scaling from the limits table: mtmp = (cmd_tab_val(LimitType) -
        ''' cmd_tab_val(LimitType + 10)) / 256. LimitMode 1 uses offset 0, mode 2 uses -mtmp * 128,
        ''' and any other mode uses cmd_tab_val(LimitType + 10). Example: LimitType 2 with values
        ''' 5120 and 0 gives mtmp 20 and offset 0, -2560 or 0. LimitType must be at most 20 to stay
        ''' inside the 31-element table.
        ''' </summary>
        Public Function ApplyLimitScaling(ByRef pot As DtbScalingOrFormula, ByVal cmd_tab_val() As Double) As Boolean

            Dim mtmp As Double
            Dim otmp As Double

            mtmp = (cmd_tab_val(pot.LimitType) - cmd_tab_val(pot.LimitType + 10)) / 256
            If pot.LimitMode = 1 Then
                otmp = 0
            ElseIf pot.LimitMode = 2 Then
                otmp = -(mtmp * 128)
            Else
                otmp = cmd_tab_val(pot.LimitType + 10)
            End If

            pot.scaling = New ScaleConverter(mtmp, otmp, 0.0, 1.0, 1.0, 0.0, 1, 0, 0, 0, 0)
            ApplyLimitScaling = True
        End Function

        ''' <summary>
        ''' Combines nbyte bytes from the 1-based bytearray into an integer. With LSB_MSByteFirst,
        ''' bytearray(1) is least significant, so (0x12, 0x34) gives 0x3412; otherwise bytearray(1)
        ''' is most significant and the same bytes give 0x1234. This matches the order
        ''' SplitValueToBytes produces.
        ''' </summary>
        Public Function BytesToLong(ByVal bytearray() As Byte, ByVal nbyte As Integer, ByVal LSB_MSByteFirst As Boolean) As Int64
            Dim temp_id As Int64

            If LSB_MSByteFirst Then

                ' Each higher byte is added and then shifted up by one byte, so the lowest byte is
                ' added last without a shift.
                For idi = nbyte To 2 Step -1
                    temp_id = temp_id + bytearray(idi)
                    temp_id = temp_id * &H100&
                Next idi
                temp_id = temp_id + bytearray(1)

            Else

                For idi = 1 To nbyte - 1
                    temp_id = temp_id + bytearray(idi)
                    temp_id = temp_id * &H100&
                Next idi
                temp_id = temp_id + bytearray(nbyte)

            End If
            Return temp_id

        End Function

        ''' <summary>
        ''' Returns True when two different potentiometer controls, on any windows, point to the
        ''' same database (ignoring case) and the same variable address. Each pair is checked in
        ''' both orders. Exit For leaves only the innermost loop, so the scan goes on, but found
        ''' cannot return to False.
        ''' </summary>
        Public Function HasDuplicateOpenedVariable() As Boolean
            Dim found As Boolean = False

            For Each windowControls As Dictionary(Of Integer, CtrlWinClass) In DisplayState.ControlCache.Values
                For Each myctrl As CtrlWinClass In windowControls.Values
                    If myctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                        For Each otherWindowControls As Dictionary(Of Integer, CtrlWinClass) In DisplayState.ControlCache.Values
                            For Each otherCtrl As CtrlWinClass In otherWindowControls.Values
                                If otherCtrl.MyKeyInCollection <> myctrl.MyKeyInCollection Then
                                    If otherCtrl.tipo = myctrl.tipo And otherCtrl.DbMisCompleto_get().ToUpper() = myctrl.DbMisCompleto_get().ToUpper() And SameVariableAddress(otherCtrl.VarAddressAndSize, myctrl.VarAddressAndSize) Then
                                        found = True
                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            Next

            Return found
        End Function

        ''' <summary>
        ''' Addresses match only when their address types match. Full addresses compare by numeric
        ''' value, static table entries by index, and factory names by exact text; any other type
        ''' compares as different.
        ''' </summary>
        Public Function SameVariableAddress(ByVal first As MyVarAddressAndSize, ByVal second As MyVarAddressAndSize) As Boolean
            If Not (first.VarSource.Type = second.VarSource.Type) Then
                Return False
            Else
                Select Case first.VarSource.Type
                    Case LorneNex.AddressType.FullAddress
                        Return first.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue() = second.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue()
                    Case LorneNex.AddressType.StaticTableIndex
                        Return first.VarSource.StaticTableIndex = second.VarSource.StaticTableIndex
                    Case LorneNex.AddressType.FactoryName
                        Return first.VarSource.FactoryName = second.VarSource.FactoryName
                End Select
                Return False
            End If
        End Function

        ''' <summary>
        ''' Scans the loaded windows. hasPotentiometers becomes True on any potentiometer.
        ''' hasWritablePotentiometers becomes True on the first one that has a password, is
        ''' updatable, read successfully last time, has storing enabled and its map visible, and is
        ''' not read-only; the scan then stops.
        ''' </summary>
        Public Sub CheckCalibrationFlags(ByRef hasPotentiometers As Boolean, ByRef hasWritablePotentiometers As Boolean)
            hasPotentiometers = False
            hasWritablePotentiometers = False
            Dim myctrl As CtrlWinClass
            Dim myindex As Integer
            Dim errore_var As Boolean

            For myindex = 0 To CShort(UBound(DisplayState.FormStates))
                If DisplayState.FormStates(myindex).Loaded Then
                    For Each myctrl In DisplayState.ControlCache(myindex).Values
                        If myctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                            hasPotentiometers = True
                            If DeviceLinkModule.HasCalibrationPassword(myctrl) And myctrl.CtrlAggiornabile And myctrl.RisultatoUltimaLettura And myctrl.StoreToCalibration1Enable And myctrl.StoreMapVisibility Then
                                Dim pot As Controllo_tipo_potenziometro = DisplayState.DisplayForms(myctrl.windowindex).GetPotentiometerControl(myctrl.MyKeyInCollection, errore_var)
                                If Not pot.ReadOnlyCalibration Then
                                    hasWritablePotentiometers = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' The scan stops at the first window that holds a writable control.
                    If hasWritablePotentiometers Then Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' When a potentiometer's StoreDescriptorName is not found in CalibrationTypes, it is
        ''' rebound to the single Category 1 type if exactly one exists (message 37), or cleared
        ''' otherwise (message 38). Either way the form is marked as modified.
        ''' </summary>
        Public Sub ResolveCalibrationType(ByVal window_index As Integer, ByVal ds As DataSet, ByRef ctrl As CtrlWinClass)
            If ctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT And ctrl.StoreDescriptorName <> "" Then
                If ds.Tables.Contains("CalibrationTypes") Then
                    Dim typeRows As DataRow() = ds.Tables("CalibrationTypes").Select("ID='" & EscapeFilterValue(ctrl.StoreDescriptorName) & "'")
                    If typeRows.Length = 0 Then
                        ' Falls back to the Category 1 types only when the descriptor has no row
                        ' of its own.
                        typeRows = ds.Tables("CalibrationTypes").Select("Category=" & CStr(1))
                        If typeRows.Length = 1 Then
                            Dim messageArgs As String() = New String() {ctrl.StoreDescriptorName.Trim(), ctrl.CustomTitle.Trim() & " (" & ctrl.CustomDescription.Trim() & ")", CStr(typeRows(0)("ID")).Trim()}
                            Dim answer As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 37, messageArgs)
                            ctrl.StoreDescriptorName = CStr(typeRows(0)("ID"))
                            DisplayState.DisplayForms(window_index).DataModified = True
                        Else
                            Dim messageArgs As String() = New String() {ctrl.StoreDescriptorName.Trim(), ctrl.CustomTitle.Trim() & " (" & ctrl.CustomDescription.Trim() & ")"}
                            Dim answer As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 38, messageArgs)
                            ctrl.StoreDescriptorName = ""
                            DisplayState.DisplayForms(window_index).DataModified = True
                        End If
                    End If
                End If
            End If
        End Sub

    End Module
End Namespace
