' Controls which views of a calibration array control are shown, and how its grid is labelled,
' coloured and scrolled. The 2D chart, the 3D chart and the grid sit in the split containers
' SplitGridE2D and SplitGridE3d. Whether a chart panel is collapsed is the visibility state
' itself: Is2dVisible and GetVisualizzazione3d read it back, and neither setter opens its chart
' while the other chart is open. The visibility setters first look up the window's CtrlWinClass
' entry by CtrlWinKey and copy the new state into it as ThreeDChartIsVisible, TwoDChartType or
' GridIsVisible. Grid helpers take 1-based indices where 0 means a header, so index n maps to grid
' row or column n-1, and VerificaBPUtili uses them to hide or grey repeated breakpoints and to
' record the active breakpoint row and column.
Imports TalvaLor
Imports VallaLin
Imports GallaNor
Imports LandaVik

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl

    'Identifying the control windows

    'Specifing the controllo.


    Sub RefreshGraphs()
        If Is2dVisible() Then
        ElseIf GetVisualizzazione3d() Then
        End If
    End Sub


    'Impostazione visualizzazione 3d
    Private Sub SetThreeDVisibility(b As Boolean)

        Dim maincontrolwindow_key As String, maincontrolwindow As CtrlWinClass
        ' If the window entry cannot be found, the error is only logged and the method returns
        ' before touching the split panels, so panel state and the stored ThreeDChartIsVisible
        ' stay in step.
        Try
            maincontrolwindow_key = CtrlWinKey
            maincontrolwindow = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(maincontrolwindow_key, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        If b Then
            ' The 3D chart opens only while the 2D chart is collapsed, so the two charts are never
            ' shown together. A request to show 3D while 2D is open is silently ignored and
            ' ThreeDChartIsVisible keeps its old value.
            If Not Is2dVisible() Then
                Try
                    SplitGridE3d.Panel2Collapsed = False
                    ' The grid side follows the current grid setting, so opening the chart does
                    ' not bring back a grid the user hid.
                    SplitGridE3d.Panel1Collapsed = Not IsGridVisible()
                    maincontrolwindow.ThreeDChartIsVisible = True

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        Else
            ' Hiding needs no check on the 2D state; it always collapses the chart panel and
            ' clears the stored flag.
            SplitGridE3d.Panel2Collapsed = True
            maincontrolwindow.ThreeDChartIsVisible = False
        End If
    End Sub


    'Lettura visualizzazione 3d
    Public Function GetVisualizzazione3d() As Boolean
        ' The 3D view counts as visible exactly when the chart panel of SplitGridE3d is expanded;
        ' no separate flag is kept.
        GetVisualizzazione3d = Not (SplitGridE3d.Panel2Collapsed)
    End Function


    'Impostazione visualizzazione 2d
    Private Sub SetTwoDVisibility(b As Boolean)


        Dim maincontrolwindow_key As String, maincontrolwindow As CtrlWinClass
        ' The lookup comes first, for the same reason as in SetThreeDVisibility: a failed lookup
        ' leaves the panels and the stored chart type untouched.
        Try
            maincontrolwindow_key = CtrlWinKey
            maincontrolwindow = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(maincontrolwindow_key, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        If b Then
            ' This mirrors the 3D setter: 2D opens only when 3D is collapsed, otherwise the
            ' request changes nothing except the final Refresh.
            If Not GetVisualizzazione3d() Then

                Try
                    ' CInt rounds half to even, so a height of 301 gives 150.5 and a splitter
                    ' distance of 150, while a height of 300 gives 150 as well. A failure here is
                    ' logged and the panels are still expanded.
                    SplitGridE2D.SplitterDistance = CInt(SplitGridE2D.Height / 2)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

                SplitGridE2D.Panel2Collapsed = False
                SplitGridE2D.Panel1Collapsed = Not (IsGridVisible())

                ' The chart type comes from whichever toolbar button is highlighted, checked in
                ' the order BUTTON11 (1), BUTTON13 (3), BUTTON12 (2). If none is highlighted,
                ' TwoDChartType keeps its previous value.
                If ToolStripHighlighting.ToolStripHighlighter.IsHighlighted(ToolStripVettore.Items("BUTTON11")) Then
                    maincontrolwindow.TwoDChartType = 1
                Else
                    If ToolStripHighlighting.ToolStripHighlighter.IsHighlighted(ToolStripVettore.Items("BUTTON13")) Then
                        maincontrolwindow.TwoDChartType = 3
                    Else
                        If ToolStripHighlighting.ToolStripHighlighter.IsHighlighted(ToolStripVettore.Items("BUTTON12")) Then
                            maincontrolwindow.TwoDChartType = 2
                        End If
                    End If
                End If
            End If
        Else
            SplitGridE2D.Panel2Collapsed = True
            ' Type 0 is what this method stores when the 2D chart is hidden.
            maincontrolwindow.TwoDChartType = 0
        End If

        ' Refresh dell'intero controllo
        Refresh()

    End Sub

    'Lettura visualizzazione 2d
    Private Function Is2dVisible() As Boolean
        ' As with the 3D view, the collapsed state of the SplitGridE2D chart panel is the only
        ' record of 2D visibility.
        Is2dVisible = Not (SplitGridE2D.Panel2Collapsed)
    End Function

    'Visibilita' del vettore.
    Public Sub SetToolStripArrayVisibility(visibile As Boolean)
        ' Shows or hides the whole array toolbar that holds BUTTON11 to BUTTON13 and BUTTON01 to
        ' BUTTON03.
        ToolStripVettore.Visible = visibile

    End Sub
    Public Sub SetToolOnLineVisibility(visibile As Boolean)
        ' Shows or hides the on-line toolbar that holds the animation buttons BUTTON20, BUTTON201
        ' and BUTTON23.
        ToolStripOnLine.Visible = visibile
    End Sub


    'Impostazione visibilita' della griglia.
    Public Sub SetGridVisible(visibile As Boolean)

        Dim maincontrolwindow_key As String, maincontrolwindow As CtrlWinClass
        ' As in the chart setters, a failed lookup returns before any panel changes.
        Try
            maincontrolwindow_key = CtrlWinKey
            maincontrolwindow = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(maincontrolwindow_key, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try


        SetGridPanelVisible(visibile)

        If visibile Then
            ' Only the container of a chart that is currently open is changed. A closed container
            ' is left alone, because SetThreeDVisibility and SetTwoDVisibility read IsGridVisible
            ' when they open it.
            If GetVisualizzazione3d() Then SplitGridE3d.Panel1Collapsed = False
            If Is2dVisible() Then SplitGridE2D.Panel1Collapsed = False
        Else
            If GetVisualizzazione3d() Then SplitGridE3d.Panel1Collapsed = True
            If Is2dVisible() Then SplitGridE2D.Panel1Collapsed = True
        End If

        ' The stored flag is written last, after the panels, so it records the state that was just
        ' applied.
        maincontrolwindow.GridIsVisible = visibile
    End Sub

    Private Function GetGridFont() As System.Drawing.Font
        ' Returns the live font object of Grid_New, not a copy made here.
        GetGridFont = Grid_New.Font
    End Function

    Private Function GetFirstDisplayedRowNumber() As Integer
        Try
            ' Converts the 0-based scroll index to the 1-based numbering of the other helpers: a
            ' top row at index 4 gives 5. Any exception gives 0.
            GetFirstDisplayedRowNumber = (Grid_New.FirstDisplayedScrollingRowIndex + 1)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            GetFirstDisplayedRowNumber = 0
        End Try
    End Function

    'Impostazione indice della riga top della griglia.
    Public Sub SetGridTopRow(Optional riga As Integer = -1)
        ' riga is 1-based. The default -1, or any negative value, means scroll so that the current
        ' cell's row is at the top.
        If riga >= 0 Then
            Try
                ' Mono's grid takes an index past the last row, which .NET refuses: refused here too.
                If riga > Grid_New.RowCount Then Throw New ArgumentOutOfRangeException(NameOf(riga))
                ' riga 5 puts grid row index 4 at the top. An exception from the range check or
                ' from the grid is caught and only logged, so a bad row leaves the scroll position
                ' unchanged.
                Grid_New.FirstDisplayedScrollingRowIndex = riga - 1
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Else
            Try
                ' Throws, and is logged, when the grid has no current cell.
                Grid_New.FirstDisplayedScrollingRowIndex = Grid_New.CurrentCell.RowIndex
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub


    'Visualizzazione dell'indice di colonna specificato
    'nell'intestazione del punto breakpoint dell'indice di riga specificato
    Private Sub SetCalibrationLabel(index_row As Integer, index_col As Integer, valore As Double)

        ' v2, t1 and t2 receive the cell bounds from GetCellBounds but only v1, the lower bound,
        ' is used here.
        Dim v1 As Double, v2 As Double, s1 As String, s2 As String
        Dim min1 As Double, max1 As Double, min2 As Double, max2 As Double
        Dim valore_letto As Double
        Dim t1 As ULong, t2 As ULong


        Dim calibrationarrayelementscalingobject As ScaleConverter
        Dim calibrationarrayelementvaluesbpdatarow As DataRow
        Dim calibrationarrayelementvaluesbpprefix As String

        ' Row 0 is tested first, so the top-left corner (0,0) takes the first-breakpoint source.
        ' Column headers use breakpoint 1, row headers use breakpoint 2, and value cells use the
        ' values row with the fixed prefix "Var_". The prefix picks the format column, for example
        ' "Var_Format".
        If index_row = 0 Then
            calibrationarrayelementscalingobject = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object
            calibrationarrayelementvaluesbpdatarow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
            calibrationarrayelementvaluesbpprefix = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1Prefix


        ElseIf index_col = 0 Then
            calibrationarrayelementscalingobject = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object
            calibrationarrayelementvaluesbpdatarow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
            calibrationarrayelementvaluesbpprefix = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2Prefix

        Else
            calibrationarrayelementscalingobject = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject
            calibrationarrayelementvaluesbpdatarow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow
            calibrationarrayelementvaluesbpprefix = "Var_"


        End If

        ' The case is chosen by the Type of the values row even when a header is being labelled.
        Select Case CInt(AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow("Type"))

            Case 7, 8, 67, 68
                'It is possible to show the min and max of the value or the value selected
                'to be calculated.

                If index_row = 0 Then
                    ' The header at index RowLimit() takes its lower bound from
                    ' MinMaxIngCalcolato, run on the breakpoint's scaling with its byte length,
                    ' its Signed flag and whether ELFVarType is 3. Every other header uses the
                    ' lower bound of the header to its left.
                    If index_col = RowLimit() Then
                        ' Da visualizzare il min e max della colonna complessiva
                        'Nome della variabile y. 

                        GallaNor.EvneZa.MinMaxIngCalcolato(calibrationarrayelementscalingobject, Dialogs.CommonHelpers.GetTypeByteLength(calibrationarrayelementvaluesbpdatarow), 0, CBool(calibrationarrayelementvaluesbpdatarow("Signed")), CByte(calibrationarrayelementvaluesbpdatarow("ELFVarType")) = 3, min1, max1, 0, 0)
                        valore_letto = min1
                    Else
                        GetCellBounds(index_row, index_col - 1, v1, v2, t1, t2)
                        valore_letto = v1
                    End If

                    s1 = Trim(FORMATTA_VALORE(valore_letto, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))))
                    s2 = Trim(FORMATTA_VALORE(valore, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))))
                    ' The first column shows a closed interval and the others a left-open one:
                    ' with a previous breakpoint of 10 and this one of 20 the tooltip is "]10 ,
                    ' 20]", while the caption is just "20".
                    If index_col = 1 Then
                        SetHeaderText(index_row, index_col, s2, "[" & s1 & " , " & s2 & "]")
                    Else
                        SetHeaderText(index_row, index_col, s2, "]" & s1 & " , " & s2 & "]")
                    End If
                ElseIf index_col = 0 Then
                    ' This is the row-header counterpart: index ColumnLimit() uses the computed
                    ' minimum, and other rows use the lower bound of the header above.
                    If index_row = ColumnLimit() Then
                        ' Visualizza min e max della colonna complessiva
                        'Nome della variabile y. 
                        GallaNor.EvneZa.MinMaxIngCalcolato(calibrationarrayelementscalingobject, Dialogs.CommonHelpers.GetTypeByteLength(calibrationarrayelementvaluesbpdatarow), 0, CBool(calibrationarrayelementvaluesbpdatarow("Signed")), CByte(calibrationarrayelementvaluesbpdatarow("ELFVarType")) = 3, min2, max2, 0, 0)
                        valore_letto = min2
                    Else
                        GetCellBounds(index_row - 1, index_col, v1, v2, t1, t2)
                        valore_letto = v1
                    End If

                    s1 = Trim(FORMATTA_VALORE(valore_letto, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))))
                    s2 = Trim(FORMATTA_VALORE(valore, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))))
                    If index_row = 1 Then
                        SetHeaderText(index_row, index_col, s2, "[" & s1 & " , " & s2 & "]")
                    Else
                        SetHeaderText(index_row, index_col, s2, "]" & s1 & " , " & s2 & "]")
                    End If
                Else

                    ' For these types, value cells get only their formatted value. An empty
                    ' tooltip leaves any tooltip already on the cell unchanged.
                    SetHeaderText(index_row, index_col, FORMATTA_VALORE(valore, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))), "")

                End If




            Case 72, 73, 74, 75

                ' Value cells are formatted with the "Var_Format" column. Breakpoint headers show
                ' the plain CStr of the number with no format applied.
                If calibrationarrayelementvaluesbpprefix = "Var_" Then
                    SetHeaderText(index_row, index_col, FORMATTA_VALORE(valore, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))), "")

                Else

                    SetHeaderText(index_row, index_col, CStr(valore), "")
                End If

            Case Else
                SetHeaderText(index_row, index_col, FORMATTA_VALORE(valore, CStr(calibrationarrayelementvaluesbpdatarow(calibrationarrayelementvaluesbpprefix & "Format"))), "")

        End Select

    End Sub


    'Inizializzazione del colore dei breakpoint e dei valori
    Private Sub ColorCalibrationGrid()

        ' Loops run from 0 to the counts inclusive because index 0 is the header line and 1 to N
        ' map to grid rows and columns.
        Dim i As Integer, j As Integer, numero_colonne As Integer, numero_righe As Integer

        numero_righe = GetRowCount()
        For i = 0 To numero_righe
            ' The column count is read again for every row, although nothing in the loop changes
            ' it.
            numero_colonne = GetColumnCount()

            For j = 0 To numero_colonne
                ' The corner (0,0) is skipped and keeps whatever colour it has.
                If Not (i = 0 And j = 0) Then
                    If i = 0 Or j = 0 Then
                        ' Header cells are coloured both in plane 0 of Vettore_colori and on the
                        ' grid itself.
                        ArrayContent.Vettore_colori(0, i, j) = LorneNex.COLORE_INTESTAZIONI
                        SetHeaderForeColor(Grid_New, i, j, Color.Black)
                        SetGridHeaderColor(Grid_New, i, j, LorneNex.COLORE_INTESTAZIONI)

                    Else
                        ' Value cells are only recorded in Vettore_colori; their grid style is not
                        ' changed here.
                        ArrayContent.Vettore_colori(0, i, j) = LorneNex.COLORE_VALORI
                    End If
                End If
            Next j
        Next i

    End Sub

    'Set del valore di default
    Private Sub ResetCalibrationVectors()


        'It does not exists a default value.

        Dim i As Integer, j As Integer, k As Integer, l As Integer

        ' Both the default array and the displayed array are cleared over the bounds of the
        ' default array, so the displayed array must be at least that large in dimensions 2 and 3.
        ' Only plane 0 is written.
        k = ArrayContent.UBound_vettore_default(2)

        For i = 0 To k
            j = ArrayContent.UBound_vettore_default(3)
            For l = 0 To j
                ArrayContent.Vettore_default(0, i, l) = 0
                ArrayContent.Vettore_visualizzato(0, i, l) = 0
            Next l
        Next i
    End Sub

    ''' <summary>
    ''' Index 0 means a header: (0,0) is the top-left cell, (0,c) the header of column c-1, (r,0)
    ''' the header of row r-1, and (r,c) the cell at row r-1, column c-1. Text and tooltip are
    ''' assigned only when they differ from the current ones, so repeated calls with the same text
    ''' change nothing. An empty tooltip never clears an existing one.
    ''' </summary>
    Private Sub SetHeaderText(index_row As Integer, index_col As Integer, caption As String, Optional tooltipstring As String = "")

        Select Case index_row
            Case 0
                'Segmento intestazione colonna
                If Grid_New.Columns.Count > 0 Then
                    Select Case index_col
                        Case 0

                            ' CStr turns a Nothing header value into an empty string, so an empty
                            ' caption on an empty header causes no write.
                            If CStr(Grid_New.TopLeftHeaderCell.Value) <> caption Then Grid_New.TopLeftHeaderCell.Value = caption
                            If tooltipstring <> "" Then
                                If Grid_New.TopLeftHeaderCell.ToolTipText <> tooltipstring Then Grid_New.TopLeftHeaderCell.ToolTipText = tooltipstring
                            End If

                        Case Else


                            If Grid_New.Columns(index_col - 1).HeaderText <> caption Then Grid_New.Columns(index_col - 1).HeaderText = caption
                            If tooltipstring <> "" Then
                                If Grid_New.Columns(index_col - 1).ToolTipText <> tooltipstring Then Grid_New.Columns(index_col - 1).ToolTipText = tooltipstring
                            End If

                    End Select


                End If


            Case Else
                'Segmento intestazione riga
                If Grid_New.Rows.Count > 0 Then
                    Select Case index_col
                        Case 0

                            If CStr(Grid_New.Rows(index_row - 1).HeaderCell.Value) <> caption Then Grid_New.Rows(index_row - 1).HeaderCell.Value = caption
                            If tooltipstring <> "" Then
                                If Grid_New.Rows(index_row - 1).HeaderCell.ToolTipText <> tooltipstring Then Grid_New.Rows(index_row - 1).HeaderCell.ToolTipText = tooltipstring
                            End If
                        Case Else


                            If CStr(Grid_New.Rows(index_row - 1).Cells(index_col - 1).Value) <> caption Then Grid_New.Rows(index_row - 1).Cells(index_col - 1).Value = caption
                            If tooltipstring <> "" Then
                                If Grid_New.Rows(index_row - 1).Cells(index_col - 1).ToolTipText <> tooltipstring Then Grid_New.Rows(index_row - 1).Cells(index_col - 1).ToolTipText = tooltipstring
                            End If
                    End Select
                End If

        End Select

    End Sub
#Region "Funzioni generiche"

    Private Function GetColumnCount() As Integer
        ' Counts come straight from Grid_New, so they match the 1-based indices used by the other
        ' helpers: a count of N means valid indices 1 to N.
        GetColumnCount = Grid_New.Columns.Count
    End Function

    Private Function GetRowCount() As Integer
        GetRowCount = Grid_New.Rows.Count
    End Function

#End Region

    'Colorazione delle celle
    Public Sub SetGridRowForeColor(Riga As Integer, Colore As Color, FirstColumn As Integer)

        ' Riga and FirstColumn are 1-based. Row 0, rows beyond the count and an empty grid are
        ' ignored, and FirstColumn is raised to at least 1. Riga 3 with FirstColumn 2 on five
        ' columns recolours grid row 2, cells 1 to 4.
        Dim i As Integer

        If Riga <= 0 Then Exit Sub
        If Grid_New.Rows.Count <= 0 Then Exit Sub
        If Riga > Grid_New.Rows.Count Then Exit Sub
        If FirstColumn < 1 Then FirstColumn = 1
        For i = FirstColumn To Grid_New.Columns.Count
            ' The colour is set only where it differs, so unchanged cells keep their style as it
            ' is.
            If Grid_New.Rows(Riga - 1).Cells(i - 1).Style.ForeColor <> Colore Then
                Grid_New.Rows(Riga - 1).Cells(i - 1).Style.ForeColor = Colore
            End If
        Next i
    End Sub

    'Colorazione delle celle
    Public Sub SetGridColForeColor(Colonna As Integer, Colore As Color, FirstRow As Integer)

        Dim i As Integer

        ' This is the column counterpart of SetGridRowForeColor: Colonna and FirstRow are 1-based,
        ' column 0 and out-of-range columns are ignored, and FirstRow is raised to 1. A FirstRow
        ' above the row count recolours nothing.
        If Colonna <= 0 Then Exit Sub
        If Grid_New.Columns.Count <= 0 Then Exit Sub
        If Colonna > Grid_New.Columns.Count Then Exit Sub
        If FirstRow < 1 Then FirstRow = 1
        For i = FirstRow To Grid_New.Rows.Count
            If Grid_New.Rows(i - 1).Cells(Colonna - 1).Style.ForeColor <> Colore Then
                Grid_New.Rows(i - 1).Cells(Colonna - 1).Style.ForeColor = Colore
            End If
        Next i
    End Sub


    'Determinates the active break points for an equispaced curve.
    Public Sub VerificaBPUtili()

        ' Shared-axis, virtual-breakpoint and equispaced arrays are left alone; for those, no row
        ' or column is hidden or greyed here.
        If AppState.DisplayState.FormStates(ArrayIndex).CalibrationSharedAxesBased Then Exit Sub
        If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then Exit Sub

        Dim i As Integer, j As Integer, k As Integer, numero_colonne As Integer, numero_righe As Integer, valore_riga_prec As Integer, valore_colonna_prec As Integer

        Dim calibrationarrayelementvaluesdatarow As DataRow
        Dim equispaced As Boolean


        Dim cur_row As Integer, cur_col As Integer

        calibrationarrayelementvaluesdatarow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow

        'The routine does not applied  when the curve has linear points.
        equispaced = CBool(calibrationarrayelementvaluesdatarow.Item("EquiSpaced"))
        If equispaced Then Exit Sub


        ' The row pass colours from column 1 because _breakPointColumnIndex is 1 until the column
        ' pass below updates it.
        _breakPointRowIndex = 1
        _breakPointColumnIndex = 1
        ' Each later row is compared with the breakpoint of row 1, captured once here and not
        ' updated inside the loop.
        valore_riga_prec = ArrayContent.Vettore_visualizzato(0, 1, 0)

        'Visualizzazione prima riga contenente 
        SetRowVisible(1, True)
        ' With nothing selected, repeated breakpoints are hidden. When SelectedCount is not zero
        ' they stay visible and are greyed instead.
        If AppState.DisplayState.SelectedCount = 0 Then
            SetRowVisible(1, True)
        Else
            SetGridRowForeColor(1, Color.Black, 1)
        End If


        numero_righe = GetRowCount()
        If numero_righe > 0 Then
            ' -1 marks that no repeated row has been found yet; it falls back to 1 after the loop.
            _breakPointRowIndex = -1 ' Non c'è una riga breakpoint.
            For i = 2 To numero_righe
                ' Rows whose breakpoint equals row 1's are merged: each new match hides or greys
                ' the row before it and becomes the active breakpoint row. With row breakpoints
                ' 0,0,0,5,10, rows 1 and 2 are hidden or greyed and row 3 becomes active.
                If ArrayContent.Vettore_visualizzato(0, i, 0) = valore_riga_prec Then
                    'Spostamento colori


                    If AppState.DisplayState.SelectedCount = 0 Then
                        SetRowVisible(i - 1, False)
                        SetRowVisible(i, True)
                    Else
                        SetGridRowForeColor(i - 1, Color.LightGray, _breakPointColumnIndex)
                        SetGridRowForeColor(i, Color.Black, _breakPointColumnIndex)
                    End If

                    'Inizializzazione anteprima punto 
                    _breakPointRowIndex = i
                    ' Every row above the active one takes the active row's values column by
                    ' column, and only cells that actually change are recomputed with
                    ' ComputeCellDisplayValue.
                    For j = 1 To i - 1

                        numero_colonne = GetColumnCount()
                        For k = 1 To numero_colonne
                            ' Non è una riga breakpoint
                            If ArrayContent.Vettore_visualizzato(0, j, k) <> ArrayContent.Vettore_visualizzato(0, i, k) Then
                                ArrayContent.Vettore_visualizzato(0, j, k) = ArrayContent.Vettore_visualizzato(0, i, k)
                                ComputeCellDisplayValue(j, k, False)

                            End If
                        Next k
                    Next j
                Else
                    If AppState.DisplayState.SelectedCount = 0 Then
                        SetRowVisible(i, True)
                    Else
                        SetGridRowForeColor(i, Color.Black, _breakPointColumnIndex)
                    End If


                End If

            Next i
            If _breakPointRowIndex = -1 Then
                _breakPointRowIndex = 1
            End If

            ' The row header at the active row is recomputed with the flag set to True only when
            ' the values table has a BreakPoint2_Count column.
            If calibrationarrayelementvaluesdatarow.Table.Columns.Contains("BreakPoint2_Count") Then
                ComputeCellDisplayValue(_breakPointRowIndex, 0, True)
            End If
        End If

        'Colonne
        valore_colonna_prec = ArrayContent.Vettore_visualizzato(0, 0, 1)

        If AppState.DisplayState.SelectedCount = 0 Then
            SetColumnVisible(1, True)
        Else
            ' From here on, the column colouring starts at _breakPointRowIndex, so rows above the
            ' active row keep the grey set in the row pass.
            SetGridColForeColor(1, Color.Black, _breakPointRowIndex)
        End If

        numero_colonne = GetColumnCount()
        If numero_colonne > 0 Then
            _breakPointColumnIndex = -1 ' Non c'è una colonna breakpoint.
            For i = 2 To numero_colonne

                ' Columns follow the same rule as rows: each column whose breakpoint equals column
                ' 1's greys or hides the previous one and becomes the active column. The columns
                ' to its left then copy its values row by row.
                If ArrayContent.Vettore_visualizzato(0, 0, i) = valore_colonna_prec Then
                    If AppState.DisplayState.SelectedCount = 0 Then
                        SetColumnVisible(i - 1, False)
                        SetColumnVisible(i, True)

                    Else
                        SetGridColForeColor(i - 1, Color.LightGray, _breakPointRowIndex)
                        SetGridColForeColor(i, Color.Black, _breakPointRowIndex)


                    End If

                    _breakPointColumnIndex = i
                    For j = 1 To i - 1

                        numero_righe = GetRowCount()
                        For k = 1 To numero_righe
                            ' Non è una coppia breakpoint
                            If ArrayContent.Vettore_visualizzato(0, k, j) <> ArrayContent.Vettore_visualizzato(0, k, i) Then
                                ArrayContent.Vettore_visualizzato(0, k, j) = ArrayContent.Vettore_visualizzato(0, k, i)
                                ComputeCellDisplayValue(k, j, False)
                            End If
                        Next k
                    Next j
                Else
                    If AppState.DisplayState.SelectedCount = 0 Then

                        SetColumnVisible(i, True)
                    Else
                        SetGridColForeColor(i, Color.Black, _breakPointRowIndex)
                    End If


                End If

            Next i
            ' If no repeated column was found, column 1 is the active breakpoint column again.
            If _breakPointColumnIndex = -1 Then _breakPointColumnIndex = 1

            ComputeCellDisplayValue(0, _breakPointColumnIndex, True)
            ' For types 8 and 68, every row header and every column header is recomputed with the
            ' flag set to True, not just the active ones.
            Select Case CInt(calibrationarrayelementvaluesdatarow("Type"))
                Case 8, 68
                    For k = 1 To GetRowCount()
                        ComputeCellDisplayValue(k, 0, True)
                    Next k
                    For k = 1 To GetColumnCount()
                        ComputeCellDisplayValue(0, k, True)
                    Next k
            End Select


        End If

        calibrationarrayelementvaluesdatarow = Nothing

        ' If the current cell lies above or left of the limits, it is moved onto them: a row below
        ' ColumnLimit() is raised to it, and a column below RowLimit() is moved to it. A cell
        ' already inside both limits is kept.
        GetCurrentCellPosition(cur_row, cur_col)
        If cur_row < ColumnLimit() And cur_col < RowLimit() Then
            SelectCell(ColumnLimit(), RowLimit())
        ElseIf cur_row < ColumnLimit() Then
            SelectCell(ColumnLimit(), cur_col)
        ElseIf cur_col < RowLimit() Then
            SelectCell(cur_row, RowLimit())
        End If
    End Sub

    ''' <summary>
    ''' Index 0, the header line, and an empty grid are ignored. Other indices map to grid row
    ''' index_row-1 and are not checked against the count.
    ''' </summary>
    Private Sub SetRowVisible(index_row As Integer, visible As Boolean)
        'Coloration 
        If index_row > 0 And Grid_New.Rows.Count > 0 Then
            Grid_New.Rows(index_row - 1).Visible = visible
        End If
    End Sub
    ''' <summary>
    ''' This is the column counterpart of SetRowVisible, with the same 1-based mapping and the same
    ''' guards.
    ''' </summary>
    Private Sub SetColumnVisible(index_col As Integer, visible As Boolean)
        'Coloration 
        If index_col > 0 And Grid_New.Columns.Count > 0 Then
            Grid_New.Columns(index_col - 1).Visible = visible
        End If

    End Sub

    ''' <summary>
    ''' The index is 1-based with no range check, so 0 or a value past the count throws.
    ''' </summary>
    Private Function IsColumnVisible2(index_col As Integer) As Boolean
        'Coloration 

        Return Grid_New.Columns(index_col - 1).Visible


    End Function

    ''' <summary>
    ''' The index is 1-based with no range check, so 0 or a value past the count throws.
    ''' </summary>
    Private Function IsRowVisible2(index_row As Integer) As Boolean
        'Coloration 

        Return Grid_New.Rows(index_row - 1).Visible


    End Function


    'Grid toolbar management

    Private Sub UpdateToolbarVisibility()

        ' BUTTON01 to BUTTON03 are shown only when the array is neither read-only nor frozen.
        SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON01"), Not AppState.DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag And Not (AppState.DisplayState.FormStates(ArrayIndex).Frozen))
        SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON02"), Not AppState.DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag And Not (AppState.DisplayState.FormStates(ArrayIndex).Frozen))
        SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON03"), Not AppState.DisplayState.FormStates(ArrayIndex).Base.ReadOnlyFlag And Not (AppState.DisplayState.FormStates(ArrayIndex).Frozen))
        ' BUTTON03 is disabled every time this runs, even when it is shown.
        SetToolbarItemEnable(ToolStripVettore.Items("BUTTON03"), False)
        SetToolbarItemVisibility(ToolStripOnLine.Items("BUTTON23"), True)

    End Sub

    Private Sub SetAnimationAvailable(b As Boolean)
        ' The flag is stored before the button is updated, so BUTTON20 is visible exactly when
        ' animation is available.
        animation_is_available = b
        SetToolbarItemVisibility(ToolStripOnLine.Items("BUTTON20"), animation_is_available)

    End Sub

    Private Sub SetAnimationActive(b As Boolean)

        ' BUTTON20 is highlighted while animation runs, and BUTTON201 is shown only while it runs.
        animation_is_active = b
        If b Then
            ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripOnLine.Items("BUTTON20"))
        Else
            ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripOnLine.Items("BUTTON20"))
        End If

        SetToolbarItemVisibility(ToolStripOnLine.Items("BUTTON201"), b)

        ' Called last, after animation_is_active and the highlight on BUTTON20 have been updated.
        SetVisibilityOfAnimationRelatedCommandAndValues()


    End Sub


End Class
End Namespace
