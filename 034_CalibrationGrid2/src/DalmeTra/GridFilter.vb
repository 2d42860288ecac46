' Wraps a DataGridViewX that shows one two-dimensional table of values addressed by two 1-based
' indexes, Bp2 and Bp1, and turns every read, write, colour, visibility and selection request made
' with those indexes into grid rows and columns. Index 0 on either axis addresses a header: Bp2 =
' 0 is the column-header row, Bp1 = 0 the row-header column, and both 0 the top-left cell. Grid
' events are forwarded to the per-window state in ApplicationState.CalibrationEditors and
' ApplicationState.Calibrations through CommonChartIndex, and most handlers return early while
' that editor's eventEnabled is False. When the window's BPsInFaseEditazione flag is set, the
' current position and the selection are kept in the editor's Bp2_Selezionato_Base1 and
' Bp1_Selezionato_Base1 and shown through header colours instead of grid selection. SetBPsCount
' builds the rows and columns, so it must run before the indexed members have any cell to address.
Imports DevComponents.DotNetBar.Controls
Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule
Imports LandaVik.StringModule
Imports App.Data
Imports App.State
Imports App.Messages
Imports BpGridLayout
Imports CalibrationGrid2
Imports Chart3dEditor
Imports CalibrationViewHelper

Namespace DalmeTra
''' <summary>
''' protonicRev decides the axis mapping for the indexed members: when False, Bp2 is the row and Bp1
''' the column; when True, Bp2 is the column and Bp1 the row. The two-index members take Bp2 first
''' and swap their local copies when reversed, so callers keep the same argument order in both
''' orientations.
''' </summary>
Public Class GridFilter

    ''' <summary>
    ''' Read on every call rather than when the grid is built, so changing it without calling
    ''' SetBPsCount again makes later calls address the other axis of the rows and columns already
    ''' present.
    ''' </summary>
    Private protonicRev As Boolean
    ''' <summary>
    ''' Font height plus 3 pixels; it becomes the row template height in SetBPsCount, and
    ''' SetStandardColumnHeaderHeight adds another 3 for the header row. It is recomputed whenever
    ''' the Font property is set.
    ''' </summary>
    Private StandardColumnHeaderHeight As Integer
    ''' <summary>
    ''' Window index used for every lookup into ApplicationState.CalibrationEditors and
    ''' ApplicationState.Calibrations and for the CalibrationGridModule queries, so one instance
    ''' only ever reads and writes the state of its own window.
    ''' </summary>
    Private CommonChartIndex As Integer

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever grid the constructor
    ''' stores.
    ''' </summary>
    Private WithEvents Grid As DataGridViewX

    ''' <summary>
    ''' Stores the grid and window index and derives the base row height from the grid's current
    ''' font.
    ''' </summary>
    Public Sub New(ByVal Grid_New As DataGridViewX, ByVal IN_window As Integer)
        protonicRev = False
        Grid = Grid_New
        CommonChartIndex = IN_window
        ' Example: a font 13 pixels high gives 16 here, so rows built by SetBPsCount start 16 high
        ' and the header row set by SetStandardColumnHeaderHeight becomes 19.
        StandardColumnHeaderHeight = Grid.Font.Height + 3
        protonicRev = False
    End Sub

    ''' <summary>
    ''' Only stores the flag; existing rows and columns are not rebuilt, so set it before
    ''' SetBPsCount.
    ''' </summary>
    Public Property ProtonicReversal() As Boolean
        Get
            Return protonicRev
        End Get
        Set(ByVal value As Boolean)
            protonicRev = value
        End Set
    End Property

    ''' <summary>
    ''' Needs a current cell: with none, Grid.CurrentCell is Nothing and the assignment raises a
    ''' NullReferenceException to the caller.
    ''' </summary>
    Public Sub SetCurrentCellValue(ByVal value As Object)
        Grid.CurrentCell.Value = value
    End Sub

    ''' <summary>
    ''' Works on raw grid cells, so the value is in row and column terms and no protonicRev swap
    ''' applies here.
    ''' </summary>
    Public Property CurrentCell() As DataGridViewCell
        Get
            Return Grid.CurrentCell
        End Get
        Set(value As DataGridViewCell)
            Grid.CurrentCell = value
        End Set
    End Property

    ''' <summary>
    ''' Runs one immediate resize pass with the given mode, leaving the grid's AutoSizeColumnsMode
    ''' unchanged.
    ''' </summary>
    Public Sub AutoResizeColumns(ByVal dg As DataGridViewAutoSizeColumnsMode)
        Grid.AutoResizeColumns(dg)
    End Sub

    Public Property AutoSizeColumnsMode As DataGridViewAutoSizeColumnsMode
        Get
            Return Grid.AutoSizeColumnsMode()
        End Get
        Set(value As DataGridViewAutoSizeColumnsMode)
            Grid.AutoSizeColumnsMode = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return Grid.Visible
        End Get
        Set(value As Boolean)
            Grid.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Grid.SelectedCells is read again on each pass and shrinks as cells are deselected, so
    ''' walking from the last index down keeps index i within the current count.
    ''' </summary>
    Public Sub ClearSelection()
        For i = Grid.SelectedCells.Count - 1 To 0 Step -1
            Grid.SelectedCells(i).Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Reached from the Ctrl+C branch of Grid_KeyDown; the conversion of the copied text is done in
    ''' CalibrationGridModule.
    ''' </summary>
    Public Sub Grid_Copia_Codice()
        CalibrationGridModule.CopyGridWithDecimalSeparator(Grid)
    End Sub

    ''' <summary>
    ''' Copies the selection including header text: the grid puts its content on the clipboard, the
    ''' plain text is read back, passed to SostituisciStringa with "." and the value of
    ''' SeparatoreDecimali(), and written back as text, after which the copy mode returns to the one
    ''' without headers. With no selected cells GetClipboardContent gives Nothing,
    ''' Clipboard.SetDataObject then throws, and the catch logs the message and shows the clipboard
    ''' error box.
    ''' </summary>
    Public Sub Copiatuttomenu()
        Try
            'tutto attraverso il clipboard
            Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            Dim ss As DataObject
            ss = Grid.GetClipboardContent
            Clipboard.SetDataObject(ss)
            Dim s As String = Clipboard.GetText(TextDataFormat.Text)
            SostituisciStringa(s, ".", SeparatoreDecimali())
            Clipboard.SetText(s, TextDataFormat.Text)
            Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            GeneralUtilities.ShowMessage(My.Forms.MainForm, "Clipboard error!", MsgBoxStyle.OkOnly, "Attention!")
        End Try
    End Sub

    Public Sub SetEnabled(ByVal enabled As Boolean)
        Grid.Enabled = enabled
    End Sub

    Public Function GetEnabled() As Boolean
        Return Grid.Enabled
    End Function

    Public Property Top As Integer
        Get
            Return Grid.Top
        End Get
        Set(ByVal value As Integer)
            Grid.Top = value
        End Set
    End Property

    ''' <summary>
    ''' The header row is always set to StandardColumnHeaderHeight + 3, i.e. font height plus 6; the
    ''' early return skips the assignment when the height already matches, so repeated calls cause
    ''' no header relayout.
    ''' </summary>
    Public Sub SetStandardColumnHeaderHeight()
        If Grid.ColumnHeadersHeight = StandardColumnHeaderHeight + 3 Then Return
        Grid.ColumnHeadersHeight = StandardColumnHeaderHeight + 3
    End Sub

    ''' <summary>
    ''' Draws the top-left header cell's value itself, 5 pixels from the left and roughly centred in
    ''' the header row.
    ''' </summary>
    Private Sub Grid_Paint(sender As Object, e As PaintEventArgs) Handles Grid.Paint

        Dim dg As DataGridViewX = DirectCast(sender, DataGridViewX)

        Dim x As Single = 5
        ' Example: header height 19 and font height 13 give y = 1 + (9.5 - 6.5) = 4.
        Dim y As Single = 1 + ((dg.ColumnHeadersHeight / 2) - (dg.ColumnHeadersDefaultCellStyle.Font.Height / 2))

        Try

            ' CStr of an empty value gives an empty string, so a top-left cell without text draws
            ' nothing; any drawing error is only logged so painting carries on.
            Dim s As String = CStr(dg.TopLeftHeaderCell.Value)
            e.Graphics.DrawString(s, dg.ColumnHeadersDefaultCellStyle.Font, Brushes.Black, x, y)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Gives the grid keyboard focus on any click, so Grid_KeyDown and Grid_KeyPress receive the
    ''' keys that follow.
    ''' </summary>
    Private Sub Grid_MouseDown(sender As Object, e As MouseEventArgs) Handles Grid.MouseDown
        Grid.Select()
    End Sub

    ''' <summary>
    ''' Scrolling only marks the window's data as needing a grid refresh; the refresh itself is left
    ''' to whoever reads MandatoryGridRefresh.
    ''' </summary>
    Private Sub Grid_Scroll(sender As Object, e As ScrollEventArgs) Handles Grid.Scroll

        Dim IndiceFinestra As Integer = CommonChartIndex

        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub

        ApplicationState.Calibrations(IndiceFinestra).MandatoryGridRefresh = True

    End Sub

    ''' <summary>
    ''' Keeps the rest of the window in step with the current cell: after the guards pass, the
    ''' stored cell indexes are updated first, then the 3D surface edit points for the selected
    ''' indice_oggetto are refreshed, then the strip chart is rebuilt from that state.
    ''' </summary>
    Private Sub Grid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellEnter

        Dim IndiceFinestra As Integer = CommonChartIndex

        If (ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False) Then Exit Sub

        ' Dentro_Grid_EnterCell is a window-level flag; while it is True this handler does
        ' nothing, so code that moves the current cell with the flag set does not trigger the
        ' updates below.
        If ApplicationState.Calibrations(IndiceFinestra).Dentro_Grid_EnterCell = True Then Exit Sub

        'recuperare oggetto selezionato
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto
        ' indice_oggetto = 0 is treated as no table loaded, and nothing is updated.
        If indice_oggetto = 0 Then Exit Sub

        If Not ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled Then Exit Sub

        Dim curbp2 As Integer, curbp1 As Integer
        GetCurrentCellBPsIndexes(curbp2, curbp1)
        ' Both indexes are 0 when there is no current cell outside BP edit mode, or when the
        ' stored edit-mode position is the top-left header; since the test uses And, a header row
        ' or column position with one nonzero index still goes on.
        If curbp2 = 0 And curbp1 = 0 Then Exit Sub

        CalibrationCommands.UpdateCurrentCellIndexes(IndiceFinestra)

        Surface3dEditor.RefreshEditPoints(IndiceFinestra, indice_oggetto)

        StripChartHelper.BuildStripChart(IndiceFinestra)

    End Sub

    ''' <summary>
    ''' Enter (character 13) is marked handled so the grid does not act on it, but the key is still
    ''' forwarded below.
    ''' </summary>
    Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Grid.KeyPress

        If (e.KeyChar = ChrUNICODE(13)) Then e.Handled = True

        Dim IndiceFinestra As Integer = CommonChartIndex

        If ApplicationState.CalibrationEditors(CommonChartIndex).eventEnabled = False Then Exit Sub
        If Not ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled Then Exit Sub

        ' The character is turned into a code by ASCUnicode and cast to Keys, so a character
        ' forwards the Keys member with the same numeric value; for Enter, 13 is Keys.Return.
        CalibrationCommands.HandleGridKeyDown(CType(ASCUnicode(CType(e.KeyChar, String)), Keys), IndiceFinestra)

    End Sub

    ''' <summary>
    ''' Refreshes the toolbar for each selection change made by the user; SetSelectedCells sets
    ''' extern_inibisci_evento_modifica_selezione while it changes the selection and makes one
    ''' refresh itself afterwards, so programmatic changes do not refresh once per cell.
    ''' </summary>
    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs) Handles Grid.SelectionChanged

        Dim IndiceFinestra As Integer = CommonChartIndex

        If ApplicationState.CalibrationEditors(IndiceFinestra).extern_inibisci_evento_modifica_selezione Then Exit Sub
        If Not ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled Then Exit Sub

        CalibrationCommands.RefreshGridToolbarState(IndiceFinestra)

    End Sub

    ''' <summary>
    ''' True when GetCurrentCellBPsIndexes reports 0 for both indexes: the top-left header stored in
    ''' BP edit mode, or no current cell outside that mode.
    ''' </summary>
    Public Function GetTopLeftPosition() As Boolean
        Dim bp1 As Integer, bp2 As Integer
        GetCurrentCellBPsIndexes(bp2, bp1)
        Return (bp1 = 0 And bp2 = 0)
    End Function

    ''' <summary>
    ''' Counts raw grid selection only, so in BP edit mode, where the selection is kept in editor
    ''' state, the result follows the grid and not the editor.
    ''' </summary>
    Public Function GetOnlyOneSelected() As Boolean
        Return Grid.SelectedCells.Count = 1
    End Function

    ''' <summary>
    ''' Setting the font also refreshes StandardColumnHeaderHeight, but existing rows and the header
    ''' keep their heights until SetBPsCount or SetStandardColumnHeaderHeight runs again.
    ''' </summary>
    Public Property Font As Font
        Get
            Return Grid.Font
        End Get
        Set(ByVal value As Font)
            Grid.Font = value
            StandardColumnHeaderHeight = Grid.Font.Height + 3
        End Set
    End Property

    ''' <summary>
    ''' Rows are cleared before columns; afterwards every indexed member finds an empty grid until
    ''' SetBPsCount rebuilds it.
    ''' </summary>
    Public Sub ClearAll()
        Grid.Rows.Clear()
        Grid.Columns.Clear()
    End Sub

    Public Function IsCurrentCellInEditMode() As Boolean
        Return Grid.IsCurrentCellInEditMode()
    End Function

    ''' <summary>
    ''' Goes through the CurrentCell property, so it needs a current cell just like
    ''' SetCurrentCellValue.
    ''' </summary>
    Public Property CurrentCell_ReadOnly() As Boolean
        Get
            Return CurrentCell.ReadOnly
        End Get
        Set(value As Boolean)
            CurrentCell.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the grid for a table of Bp2count by Bp1Count values, discarding all existing rows,
    ''' columns, values and cell styles.
    ''' </summary>
    Public Sub SetBPsCount(ByVal Bp2count As Integer, ByVal Bp1Count As Integer, ByVal formato As String)

        ' After the swap Bp1Count always holds the number of columns to build and Bp2count the
        ' number of rows. Example: reversed with Bp2count = 4 and Bp1Count = 10 builds 4 columns
        ' and 10 rows.
        If protonicRev Then Swap(Bp1Count, Bp2count)

        Grid.Columns.Clear()

        ' AllCells autosizing is turned on only while the grid is visible; a hidden grid keeps
        ' whatever mode it had.
        If Grid.Visible Then Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        ' Sized Bp1Count - 1, so with Bp1Count = 0 the array is empty, the loop does not run and
        ' no columns are added.
        Dim columnList(Bp1Count - 1) As DataGridViewColumn
        For col = 1 To Bp1Count

            ' Columns are named "1", "2", ...: Str(3) gives " 3" with a sign space and Trim drops
            ' it. Header text starts empty and sorting is off, so header clicks reach the
            ' selection handlers below without reordering rows.
            Dim c As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn With {
                .Name = Trim(Str(col)),
                .HeaderText = "",
                .SortMode = DataGridViewColumnSortMode.NotSortable
            }
            'è una casella di testo
            With c
                'formatta per avere 3 cifre virgola 3 decimali
                .DefaultCellStyle.Format = formato
                ' The DataGridView rejects a total FillWeight above 65535, so 65500 is split
                ' evenly among the columns to stay under that cap. Example: 10 columns get 6550
                ' each, 65500 in total.
                .FillWeight = 65500 / Bp1Count
            End With
            columnList(col - 1) = c
        Next

        ' All columns are added in one AddRange call instead of one Add per column.
        Grid.Columns.AddRange(columnList)

        Grid.Rows.Clear()
        ' The row template is set before the rows are added, so every new row starts at
        ' StandardColumnHeaderHeight. Rows.Add(count) throws for a count of 0, hence the Bp2count
        ' > 0 test on the next line.
        Grid.RowTemplate.Height = StandardColumnHeaderHeight
        'aumenta la lunghezza @parametro Bp2count

        If Bp2count > 0 Then Grid.Rows.Add(Bp2count)
        ' Under Mono rows lower than their text are drawn empty: they take the text's height.
        Grid.AutoResizeRows()

    End Sub

    ''' <summary>
    ''' Takes the first visible Bp2 and Bp1 indexes, 1-based, and deselects every selected cell that
    ''' lies before either of them, leaving cells from those indexes onward selected.
    ''' </summary>
    Public Sub DeselectCellsOnInvisibleCoordinates(ByVal primo_BP2_visibile As Integer, ByVal primo_BP1_visibile As Integer)
        ' After the swap primo_BP2_visibile is compared with rows and primo_BP1_visibile with
        ' columns in both orientations.
        If protonicRev Then Swap(primo_BP1_visibile, primo_BP2_visibile)
        Try
            ' Walks backward for the same reason as ClearSelection: SelectedCells is re-read on
            ' each pass and shrinks as cells are deselected.
            For i = Grid.SelectedCells.Count - 1 To 0 Step -1
                ' Example: with first visible Bp2 = 2, a selected cell in row 0 gives 0 + 1 < 2
                ' and is deselected, while one in row 1 gives 2 and stays unless its column is
                ' also before the first visible Bp1.
                If Grid.SelectedCells(i).RowIndex + 1 < primo_BP2_visibile Then
                    Grid.SelectedCells(i).Selected = False
                ElseIf Grid.SelectedCells(i).ColumnIndex + 1 < primo_BP1_visibile Then
                    Grid.SelectedCells(i).Selected = False
                End If
            Next
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the cell-level fore colour of every cell sharing one Bp2 index: a whole row when not
    ''' reversed, a whole column when reversed. Out-of-range indexes, including 0, are skipped by
    ''' the bounds tests, and the colour is written only where it differs.
    ''' </summary>
    Public Sub SetAllBp1CellOfBp2ForeColor(ByVal IndiceBp2 As Integer, ByVal Colore As Color)
        Try
            If protonicRev Then
                If IndiceBp2 > 0 And Grid.Columns.Count >= IndiceBp2 Then
                    For k = 1 To Grid.Rows.Count
                        If Grid.Rows(k - 1).Cells(IndiceBp2 - 1).Style.ForeColor <> Colore Then Grid.Rows(k - 1).Cells(IndiceBp2 - 1).Style.ForeColor = Colore
                    Next
                End If
            Else
                If IndiceBp2 > 0 And Grid.Rows.Count >= IndiceBp2 Then
                    For k = 1 To Grid.Columns.Count
                        If Grid.Rows(IndiceBp2 - 1).Cells(k - 1).Style.ForeColor <> Colore Then Grid.Rows(IndiceBp2 - 1).Cells(k - 1).Style.ForeColor = Colore
                    Next
                End If

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Bp1 counterpart of the method above: colours every cell of one Bp1 line, the column when
    ''' not reversed and the row when reversed. The guard only requires a positive index and a
    ''' non-empty grid, so an index past the end throws inside the loop and the outer catch logs it.
    ''' </summary>
    Public Sub SetAllBp2CellOfBp1ForeColor(ByVal indiceBp1 As Integer, ByVal Colore As Color)
        Try
            If protonicRev Then
                If indiceBp1 > 0 And Grid.Rows.Count > 0 Then
                    For k = 1 To Grid.Columns.Count
                        If Grid.Rows(indiceBp1 - 1).Cells(k - 1).Style.ForeColor <> Colore Then Grid.Rows(indiceBp1 - 1).Cells(k - 1).Style.ForeColor = Colore
                    Next
                End If
            Else
                If indiceBp1 > 0 And Grid.Columns.Count > 0 Then
                    For k = 1 To Grid.Rows.Count
                        If Grid.Rows(k - 1).Cells(indiceBp1 - 1).Style.ForeColor <> Colore Then Grid.Rows(k - 1).Cells(indiceBp1 - 1).Style.ForeColor = Colore
                    Next
                End If
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Colours a whole Bp1 line through its DefaultCellStyle (the column when not reversed, the row
    ''' when reversed) instead of cell by cell. In DataGridView style inheritance a cell's own Style
    ''' wins over row and column defaults, so cells coloured by the two methods above or by
    ''' SetFilteredCellForeColor keep their own colour.
    ''' </summary>
    Public Sub SetBp1ForeColor(ByVal IndiceBp1 As Integer, ByVal Colore As Color)
        Try
            If protonicRev Then
                If IndiceBp1 > 0 And Grid.Rows.Count >= IndiceBp1 Then
                    Try
                        If Grid.Rows(IndiceBp1 - 1).DefaultCellStyle.ForeColor <> Colore Then Grid.Rows(IndiceBp1 - 1).DefaultCellStyle.ForeColor = Colore
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else
                If IndiceBp1 > 0 And Grid.ColumnCount >= IndiceBp1 Then
                    Try
                        If Grid.Columns(IndiceBp1 - 1).DefaultCellStyle.ForeColor <> Colore Then Grid.Columns(IndiceBp1 - 1).DefaultCellStyle.ForeColor = Colore
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the back colour of one position: Bp2 = 0 addresses the column-header row, Bp1 = 0 the
    ''' row-header column, and both 0 the top-left header cell. The swap happens first, so after it
    ''' IndiceBp2 is always a row index and IndiceBp1 a column index.
    ''' </summary>
    Public Sub SetFilteredCellBackColor(ByVal IndiceBp2 As Integer, ByVal IndiceBp1 As Integer, ByVal BackColor As Color)

        If protonicRev Then Swap(IndiceBp1, IndiceBp2)

        Try
            ' An index is in range when it does not exceed the count. Example: with 5 rows,
            ' IndiceBp2 = 5 passes (5 > 4) but 6 fails and only "out" is logged.
            If Grid.Rows.Count > IndiceBp2 - 1 And Grid.Columns.Count > IndiceBp1 - 1 Then
                Select Case IndiceBp2
                    Case 0
                        Select Case IndiceBp1
                            Case 0
                                Grid.TopLeftHeaderCell.Style.BackColor = BackColor
                            Case Else
                                Grid.Columns(IndiceBp1 - 1).HeaderCell.Style.BackColor = BackColor
                        End Select
                    Case Else
                        Select Case IndiceBp1
                            Case 0
                                Grid.Rows(IndiceBp2 - 1).HeaderCell.Style.BackColor = BackColor
                            Case Else
                                Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).Style.BackColor = BackColor
                        End Select
                End Select
            Else
                SuperDebugPrint("out")
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same addressing and bounds as SetFilteredCellBackColor for the fore colour, except that an
    ''' out-of-range position is skipped silently.
    ''' </summary>
    Public Sub SetFilteredCellForeColor(ByVal IndiceBp2 As Integer, ByVal IndiceBp1 As Integer, ByVal ForeColor As Color)

        If protonicRev Then Swap(IndiceBp1, IndiceBp2)

        Try

            If Grid.Rows.Count > IndiceBp2 - 1 And Grid.ColumnCount > IndiceBp1 - 1 Then
                Select Case IndiceBp2
                    Case 0
                        Select Case IndiceBp1
                            Case 0
                                Grid.TopLeftHeaderCell.Style.ForeColor = ForeColor
                            Case Else
                                Grid.Columns(IndiceBp1 - 1).HeaderCell.Style.ForeColor = ForeColor
                        End Select
                    Case Else
                        Select Case IndiceBp1
                            Case 0
                                Grid.Rows(IndiceBp2 - 1).HeaderCell.Style.ForeColor = ForeColor
                            Case Else
                                Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).Style.ForeColor = ForeColor
                        End Select
                End Select
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Addresses body cells only: an index of 0 gives a row or cell index of -1, which throws and
    ''' is only logged, so header tooltips go through SetCelltext instead.
    ''' </summary>
    Public Sub SetCellToolTipText(ByVal indiceBp2 As Integer, ByVal indiceBp1 As Integer, ByVal tooltiptext As String)

        If protonicRev Then Swap(indiceBp1, indiceBp2)

        Try
            Grid.Rows(indiceBp2 - 1).Cells(indiceBp1 - 1).ToolTipText = tooltiptext
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Writes display text to one position using the same 0-means-header addressing as the colour
    ''' setters: the top-left cell's value, a column's HeaderText, a row header's value, or a body
    ''' cell's value. The text and the tooltip are written only when they differ from what is there,
    ''' and an empty ToolTippo leaves any existing tooltip in place, so this method cannot clear a
    ''' tooltip.
    ''' </summary>
    Public Sub SetCelltext(ByVal IndiceBp2 As Integer, ByVal IndiceBp1 As Integer, ByVal Testo As String, Optional ByVal ToolTippo As String = "")

        If protonicRev Then Swap(IndiceBp1, IndiceBp2)

        Try

            Select Case IndiceBp2
                Case 0
                    If Grid.Columns.Count > 0 Then
                        Select Case IndiceBp1
                            Case 0
                                ' The top-left value written here is what Grid_Paint draws in the
                                ' corner.
                                If CStr(Grid.TopLeftHeaderCell.Value) <> Testo Then Grid.TopLeftHeaderCell.Value = Testo
                                If ToolTippo <> "" Then
                                    If Grid.TopLeftHeaderCell.ToolTipText <> ToolTippo Then Grid.TopLeftHeaderCell.ToolTipText = ToolTippo
                                End If
                            Case Else
                                If Grid.Columns(IndiceBp1 - 1).HeaderText <> Testo Then Grid.Columns(IndiceBp1 - 1).HeaderText = Testo
                                If ToolTippo <> "" Then
                                    If Grid.Columns(IndiceBp1 - 1).ToolTipText <> ToolTippo Then Grid.Columns(IndiceBp1 - 1).ToolTipText = ToolTippo
                                End If

                        End Select
                    End If
                Case Else
                    ' The row and body branches only check that the grid has rows; an index beyond
                    ' them throws and the outer catch logs it, leaving the grid unchanged.
                    If Grid.Rows.Count > 0 Then
                        Select Case IndiceBp1
                            Case 0
                                If CStr(Grid.Rows(IndiceBp2 - 1).HeaderCell.Value) <> Testo Then Grid.Rows(IndiceBp2 - 1).HeaderCell.Value = Testo
                                If ToolTippo <> "" Then
                                    If Grid.Rows(IndiceBp2 - 1).HeaderCell.ToolTipText <> ToolTippo Then Grid.Rows(IndiceBp2 - 1).HeaderCell.ToolTipText = ToolTippo
                                End If
                            Case Else
                                If CStr(Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).Value) <> Testo Then Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).Value = Testo
                                If ToolTippo <> "" Then
                                    If Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).ToolTipText <> ToolTippo Then Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).ToolTipText = ToolTippo
                                End If

                        End Select
                    End If
            End Select
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Reads back what SetCelltext writes, using the same swap and addressing, and returns an empty
    ''' string whenever an index is out of range.
    ''' </summary>
    Public Function GetCelltext(ByVal IndiceBp2 As Integer, ByVal IndiceBp1 As Integer) As String

        If protonicRev Then Swap(IndiceBp1, IndiceBp2)

        Try
            If IndiceBp1 = 0 And IndiceBp2 = 0 Then Return CStr(Grid.TopLeftHeaderCell.Value)
            If IndiceBp2 = 0 Then Return Grid.Columns(IndiceBp1 - 1).HeaderText
            If IndiceBp1 = 0 Then Return CStr(Grid.Rows(IndiceBp2 - 1).HeaderCell.Value)
            Return CStr(Grid.Rows(IndiceBp2 - 1).Cells(IndiceBp1 - 1).Value)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the current position as 1-based Bp2 and Bp1 through the ByRef arguments, with 0,0
    ''' meaning no position. In BP edit mode the editor's stored selection is returned as it is,
    ''' already in Bp terms and not swapped; otherwise the grid's current cell is converted.
    ''' </summary>
    Public Sub GetCurrentCellBPsIndexes(ByRef CURBp2 As Integer, ByRef CURBp1 As Integer)

        CURBp2 = 0
        CURBp1 = 0

        If ApplicationState.Calibrations(CommonChartIndex).BPsInFaseEditazione Then
            Try
                CURBp2 = ApplicationState.CalibrationEditors(CommonChartIndex).Bp2_Selezionato_Base1
                CURBp1 = ApplicationState.CalibrationEditors(CommonChartIndex).Bp1_Selezionato_Base1

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            Exit Sub
        End If

        If Grid.CurrentCell Is Nothing Then
            Exit Sub
        End If

        Try
            ' Grid indexes are 0-based, hence +1. Example reversed: a current cell at row 2,
            ' column 5 gives 3 and 6, which the swap turns into CURBp2 = 6 and CURBp1 = 3.
            CURBp2 = Grid.CurrentCell.RowIndex + 1
            CURBp1 = Grid.CurrentCell.ColumnIndex + 1
            If protonicRev Then Swap(CURBp1, CURBp2)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current position for the table indice_oggetto. In BP edit mode it only stores the
    ''' indexes in the editor and recolours the headers; otherwise it clamps each index to the range
    ''' from the first visible index to that axis's count in the object's descriptor before moving
    ''' the grid's current cell.
    ''' </summary>
    Public Sub SetCurrentCellCoordinates(ByVal indice_oggetto As Integer, ByVal indiceBp2 As Integer, ByVal indiceBp1 As Integer)

        Dim primo_Bp2_visibile As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(CommonChartIndex, indice_oggetto)
        Dim primo_Bp1_visibile As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(CommonChartIndex, indice_oggetto)

        If ApplicationState.Calibrations(CommonChartIndex).BPsInFaseEditazione Then
            ApplicationState.CalibrationEditors(CommonChartIndex).Bp2_Selezionato_Base1 = indiceBp2
            ApplicationState.CalibrationEditors(CommonChartIndex).Bp1_Selezionato_Base1 = indiceBp1
            VerificaSoloUnBpSelezionato(indice_oggetto)
        Else
            ' Example: first visible Bp2 = 2 and Bp2Count = 8; a request for 0 becomes 2 and a
            ' request for 12 becomes 8.
            If indiceBp2 < primo_Bp2_visibile Then indiceBp2 = primo_Bp2_visibile
            If indiceBp1 < primo_Bp1_visibile Then indiceBp1 = primo_Bp1_visibile
            If indiceBp2 > CType(ApplicationState.Calibrations(CommonChartIndex).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count Then indiceBp2 = CType(ApplicationState.Calibrations(CommonChartIndex).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
            If indiceBp1 > CType(ApplicationState.Calibrations(CommonChartIndex).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count Then indiceBp1 = CType(ApplicationState.Calibrations(CommonChartIndex).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
            SetCurrentCellByBPs(indiceBp2, indiceBp1)
        End If

    End Sub

    ''' <summary>
    ''' Moves the grid's current cell to a Bp position, but only when both its row and column are
    ''' visible, because the DataGridView refuses to make a cell in a hidden row or column current.
    ''' An index of 0 throws on the -1 lookup and the catch only logs it.
    ''' </summary>
    Public Sub SetCurrentCellByBPs(ByVal indiceBp2 As Integer, ByVal indiceBp1 As Integer)

        If protonicRev Then Swap(indiceBp1, indiceBp2)

        Try
            If Grid.Columns.Count > 0 Then
                If Grid.Columns(indiceBp1 - 1).Visible Then
                    If Grid.Rows(indiceBp2 - 1).Visible Then
                        Grid.CurrentCell = Grid.Rows(indiceBp2 - 1).Cells(indiceBp1 - 1)
                    End If
                End If
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an in-place edit may start, cancelling it when events are disabled, in BP
    ''' edit mode, with no table selected, on any header position, with more or fewer than one
    ''' selected cell, when the one selected cell is not the current cell, or when RiordinaSelezione
    ''' reports its edit-mode tooltip as visible.
    ''' </summary>
    Private Sub Grid_k_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit

        Dim IndiceFinestra As Integer = CommonChartIndex
        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then
            e.Cancel = True
            Exit Sub
        End If

        If CalibrationGridModule.AreBpsInEditPhase(IndiceFinestra) Then
            e.Cancel = True
            Exit Sub
        End If

        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto = 0 Then
            e.Cancel = True
            Exit Sub
        End If

        Dim CurrentCell As DataGridViewCell = Grid.CurrentCell
        Dim curbp2 As Integer, curbp1 As Integer
        GetCurrentCellBPsIndexes(curbp2, curbp1)

        ' Uses Or, unlike Grid_CellEnter: a 0 on either axis means a header position, and headers
        ' are never edited in place.
        If curbp2 = 0 Or curbp1 = 0 Then 'disabilita editing se mi trovo nella prima cella di intestazione
            e.Cancel = True
            Exit Sub
        End If

        If Grid.SelectedCells.Count <> 1 Then
            e.Cancel = True
            Exit Sub
        End If

        Dim Primo_available_to_editing As Boolean = False
        ' With exactly one selected cell this loop checks that it is the current cell, so a
        ' selection that has moved away from the current cell cancels the edit.
        For Each cell As DataGridViewCell In Grid.SelectedCells
            If cell.RowIndex = CurrentCell.RowIndex And cell.ColumnIndex = CurrentCell.ColumnIndex Then
                Primo_available_to_editing = True
                Exit For
            End If
        Next

        If Not Primo_available_to_editing Then
            e.Cancel = True
            Exit Sub
        End If

        Dim in_edit_mode_Tooltip_is_visible As Boolean = False
        Dim SelectionChangePoint2Select As New List(Of GridBPsIndexes)

        ' The selection is gathered in Bp terms and handed to RiordinaSelezione, which reports
        ' through its second argument whether its tooltip is showing.
        GetSelectedCells(SelectionChangePoint2Select)
        StartupModule.ActiveCalibrationModifier.RiordinaSelezione(SelectionChangePoint2Select, in_edit_mode_Tooltip_is_visible)

        If in_edit_mode_Tooltip_is_visible Then
            e.Cancel = True
            Exit Sub
        End If

        ' The ToolStripVettore toolbar stays disabled while the cell is being edited;
        ' Grid_CellEndEdit enables it again.
        ApplicationState.CalibrationEditors(IndiceFinestra).ToolStripVettore.Enabled = False

    End Sub

    ''' <summary>
    ''' Commits an in-place edit: the grid selection is saved first, then the typed value is
    ''' converted, clamped and written to the table data for the current Bp position, and
    ''' Apply_SettaggioBP is run for the object.
    ''' </summary>
    Private Sub Grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellEndEdit

        Dim IndiceFinestra As Integer = CommonChartIndex
        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub
        CalibrationCommands.SaveGridSelection(IndiceFinestra)

        Dim CURBP2 As Integer
        Dim CURBP1 As Integer

        GetCurrentCellBPsIndexes(CURBP2, CURBP1)

        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto > 0 Then

            ' GetDimensionKind works out a kind for this position, which ClampAndWriteValue
            ' receives together with the indexes and the value.
            Dim bpgn As Integer = CalibrationGridModule.GetDimensionKind(IndiceFinestra, indice_oggetto, CURBP2, CURBP1)
            ' Val reads the leading number of the cell's text and gives 0 for text that does not
            ' start with a number, so such input is passed on as 0.
            Dim valore As Double = Val(Grid.CurrentCell.Value)

            CalibrationGridModule.ClampAndWriteValue(IndiceFinestra, indice_oggetto, bpgn, CURBP2, CURBP1, valore, True)
            CalibrationCommands.Apply_SettaggioBP(IndiceFinestra, indice_oggetto, True, False)
        End If

        ApplicationState.CalibrationEditors(IndiceFinestra).ToolStripVettore.Enabled = True

    End Sub


    ''' <summary>
    ''' Handles grid shortcuts while events are enabled: Ctrl+C copies through Grid_Copia_Codice,
    ''' Ctrl+V pastes, Enter is swallowed, and Tab moves focus to the editor's PARTI control instead
    ''' of moving between cells.
    ''' </summary>
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles Grid.KeyDown

        If ApplicationState.CalibrationEditors(CommonChartIndex).eventEnabled = False Then Exit Sub

        Select Case e.KeyCode

            Case Keys.C
                If e.Control Then
                    Grid_Copia_Codice()
                    e.Handled = True
                End If


            Case Keys.V
                If e.Control Then
                    ' Pasting is refused in BP edit mode; the key is still marked handled so the
                    ' grid does not act on it.
                    If ApplicationState.Calibrations(CommonChartIndex).BPsInFaseEditazione Then
                        e.Handled = True
                        Exit Sub
                    End If
                    ' The selection is saved before any cell changes; after Grid_Incolla_Codice
                    ' writes the values, ClampGridValues runs over the window's grid and only then
                    ' is Apply_SettaggioBP called, so the applied values are the clamped ones.
                    CalibrationCommands.SaveGridSelection(CommonChartIndex)
                    Grid_Incolla_Codice()
                    CalibrationGridModule.ClampGridValues(CommonChartIndex)
                    Dim indice_oggetto As Integer = ApplicationState.Calibrations(CommonChartIndex).indice_oggetto
                    If indice_oggetto > 0 Then
                        CalibrationCommands.Apply_SettaggioBP(CommonChartIndex, indice_oggetto, True, False)
                    End If
                    e.Handled = True
                End If

            Case Keys.Return
                e.Handled = True

            Case Keys.Tab

                e.Handled = True
                Try
                    ' A failure to focus PARTI is only logged; Tab is already marked handled
                    ' either way.
                    ApplicationState.CalibrationEditors(CommonChartIndex).PARTI.Select()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Opens the value editor for the current cell: TryLoadCellEditData fills the many ByRef locals
    ''' below, and if it succeeds ActiveCalibrationModifier is initialised with the window's state
    ''' and shown through Grid_key_filter.
    ''' </summary>
    Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick

        Dim IndiceFinestra As Integer = CommonChartIndex

        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub

        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto = 0 Then Exit Sub

        ' These locals start empty and are filled by TryLoadCellEditData and Grid_key_filter,
        ' which take them by reference.
        Dim CR_obj As OggettoDescrittoreClassFromDatabase = Nothing
        Dim DX_CurBp2 As Integer, DX_CurBp1 As Integer
        Dim DX_Psc As New ScaleConverter
        Dim DX_global_correction As Double
        Dim DX_last_corrected_value As Double
        Dim DX_ZpPoint As String = ""
        Dim DX_title_Y As String = ""
        Dim Dx_points_X_value As String = ""
        Dim Dx_Grid_Bps_indexes As New List(Of GridBPsIndexes)
        Dim sx_BpMaxValueY As Double
        Dim sx_BpMinValueY As Double
        Dim sx_NamePoint As String = ""
        Dim sx_ZpPoint As String = ""
        Dim sx_title_Y As String = ""
        Dim sx_global_correction_Vector() As Double = {}
        Dim sx_points_x_value As String = ""
        Dim sx_points_x_nameZ As String = ""
        Dim sx_points_y_name As String = ""
        Dim sx_ZpPoint_values_vector() As Double = {}

        CalibrationCommands.SaveGridSelection(IndiceFinestra)

        ' Here the two coordinate arguments are -1, while the header double-click handlers pass
        ' header coordinates in the same places.
        If CalibrationCommands.TryLoadCellEditData(IndiceFinestra, indice_oggetto, CR_obj, -1, -1, DX_CurBp2, DX_CurBp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector) Then

            ' selchange_proibito stays True from before InizializzaDati until Grid_key_filter has
            ' returned, and is cleared on both the accept and the cancel path.
            ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = True
            ' updatechartdata starts as the window's table-modified flag, is passed by reference
            ' through InizializzaDati and RecuperaDatiModificati, and is stored back only when the
            ' dialog is accepted.
            Dim updatechartdata As Boolean = ApplicationState.GetTableModified(IndiceFinestra)
            StartupModule.ActiveCalibrationModifier.InizializzaDati(IndiceFinestra, ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj, ApplicationState.Calibrations(IndiceFinestra).CalibJalvaNoObj, ApplicationState.CalibrationEditors(IndiceFinestra), CType(CR_obj, OggettoDescrittoreClass), StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto), CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto), CType(CR_obj, OggettoDescrittoreClass).Bp2Count, CType(CR_obj, OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(IndiceFinestra).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(IndiceFinestra).SessionDataLocalCopy)

            'lanciare un grid filter
            If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione, 7, DX_CurBp2, DX_CurBp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_assoluta_valore, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_percentuale_valore, ApplicationState.CalibrationEditors(IndiceFinestra).Valore_input_diretto) Then
                ' Only when Grid_key_filter returns True are the edited data taken back into
                ' ContentArray and the window's Calibration_0based_Array, and the object applied.
                StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo)
                ApplicationState.SetTableModified(IndiceFinestra, updatechartdata)
                CalibrationCommands.Apply_SettaggioBP(IndiceFinestra, indice_oggetto, True, False)
            End If

            ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = False

        End If

        Try

            ' Focus is handed back to the editor's Grid_New control; any error in doing so is
            ' ignored.
            ApplicationState.CalibrationEditors(IndiceFinestra).ActiveControl = ApplicationState.CalibrationEditors(IndiceFinestra).Grid_New

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Selects from a column header click. In BP edit mode a single header point is stored, with 0
    ''' on the axis the header does not name; otherwise every visible cell along the clicked column
    ''' is selected, from the first visible index of the other axis to that axis's count.
    ''' </summary>
    Private Sub Grid_header_MouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Grid.ColumnHeaderMouseClick

        Dim IndiceFinestra As Integer = CommonChartIndex
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto = 0 Then Exit Sub
        If Not ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled Then Exit Sub

        If ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione Then

            Dim Selezionati As New List(Of GridBPsIndexes)
            Dim punto As GridBPsIndexes
            If protonicRev Then
                punto.Bp2Index_Base1 = e.ColumnIndex + 1
                punto.Bp1Index_Base1 = 0
            Else
                punto.Bp2Index_Base1 = 0
                punto.Bp1Index_Base1 = e.ColumnIndex + 1
            End If

            Selezionati.Add(punto)
            SetSelectedCells(indice_oggetto, Selezionati)

        Else

            Dim Selezionati As New List(Of GridBPsIndexes)
            If protonicRev Then
                For i = 0 To CType(ApplicationState.Calibrations(IndiceFinestra).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count - CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto)
                    Dim bps As GridBPsIndexes
                    bps.Bp2Index_Base1 = e.ColumnIndex + 1
                    bps.Bp1Index_Base1 = CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto) + i
                    Selezionati.Add(bps)
                Next
            Else
                ' The loop runs Count - first + 1 times. Example: Bp2Count = 8 and first visible
                ' Bp2 = 3 give i = 0 to 5, selecting Bp2 indexes 3 to 8 in the clicked column.
                For i = 0 To CType(ApplicationState.Calibrations(IndiceFinestra).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count - CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto)
                    Dim bps As GridBPsIndexes
                    bps.Bp2Index_Base1 = CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto) + i
                    bps.Bp1Index_Base1 = e.ColumnIndex + 1
                    Selezionati.Add(bps)
                Next

            End If

            SetSelectedCells(indice_oggetto, Selezionati)

        End If

    End Sub

    ''' <summary>
    ''' Opens the value editor for a whole header line, and only in BP edit mode. The column index
    ''' is turned into a Bp position with 0 on the other axis, Bp2 when reversed and Bp1 otherwise.
    ''' </summary>
    Private Sub Grid_header_mouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Grid.ColumnHeaderMouseDoubleClick

        Dim IndiceFinestra As Integer = CommonChartIndex
        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub

        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto = 0 Then Exit Sub

        If ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione Then

            Dim CR_obj As OggettoDescrittoreClassFromDatabase = Nothing
            Dim DX_CurBp2 As Integer, DX_CurBp1 As Integer
            Dim DX_Psc As New ScaleConverter
            Dim DX_global_correction As Double
            Dim DX_last_corrected_value As Double
            Dim DX_ZpPoint As String = ""
            Dim DX_title_Y As String = ""
            Dim Dx_points_X_value As String = ""
            Dim Dx_Grid_Bps_indexes As New List(Of GridBPsIndexes)
            Dim sx_BpMaxValueY As Double
            Dim sx_BpMinValueY As Double
            Dim sx_NamePoint As String = ""
            Dim sx_ZpPoint As String = ""
            Dim sx_title_Y As String = ""
            Dim sx_global_correction_Vector() As Double = {}
            Dim sx_points_x_value As String = ""
            Dim sx_points_x_nameZ As String = ""
            Dim sx_points_y_name As String = ""
            Dim sx_ZpPoint_values_vector() As Double = {}

            CalibrationCommands.SaveGridSelection(IndiceFinestra)

            Dim bp2 As Integer, bp1 As Integer

            If protonicRev Then
                bp2 = e.ColumnIndex + 1
                bp1 = 0
            Else
                bp2 = 0
                bp1 = e.ColumnIndex + 1
            End If

            ' Unlike Grid_CellDoubleClick, the header position is passed to TryLoadCellEditData
            ' and also to Grid_key_filter in place of DX_CurBp2 and DX_CurBp1.
            If CalibrationCommands.TryLoadCellEditData(IndiceFinestra, indice_oggetto, CR_obj, bp2, bp1, DX_CurBp2, DX_CurBp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector) Then

                ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = True
                Dim updatechartdata As Boolean = ApplicationState.GetTableModified(IndiceFinestra)
                StartupModule.ActiveCalibrationModifier.InizializzaDati(IndiceFinestra, ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj, ApplicationState.Calibrations(IndiceFinestra).CalibJalvaNoObj, ApplicationState.CalibrationEditors(IndiceFinestra), CType(CR_obj, OggettoDescrittoreClass), StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto), CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto), CType(CR_obj, OggettoDescrittoreClass).Bp2Count, CType(CR_obj, OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(IndiceFinestra).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(IndiceFinestra).SessionDataLocalCopy)

                'lanciare un grid filter
                If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione, 7, bp2, bp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_assoluta_valore, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_percentuale_valore, ApplicationState.CalibrationEditors(IndiceFinestra).Valore_input_diretto) Then
                    StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo)
                    ApplicationState.SetTableModified(IndiceFinestra, updatechartdata)
                    CalibrationCommands.Apply_SettaggioBP(IndiceFinestra, indice_oggetto, True, False)
                End If

                ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = False

            End If

        End If

    End Sub


    ''' <summary>
    ''' Row header counterpart of Grid_header_MouseClick: in BP edit mode it stores one header point
    ''' with 0 on the other axis, otherwise it selects every visible cell of the clicked row from
    ''' the first visible index of the other axis to that axis's count.
    ''' </summary>
    Private Sub Grid_row_mouseclick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Grid.RowHeaderMouseClick

        Dim IndiceFinestra As Integer = CommonChartIndex
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto

        If indice_oggetto = 0 Then Exit Sub

        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub

        If ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione Then

            Dim Selezionati As New List(Of GridBPsIndexes)
            Dim punto As GridBPsIndexes

            If protonicRev Then
                punto.Bp2Index_Base1 = 0
                punto.Bp1Index_Base1 = e.RowIndex + 1
            Else
                punto.Bp2Index_Base1 = e.RowIndex + 1
                punto.Bp1Index_Base1 = 0
            End If

            Selezionati.Add(punto)
            SetSelectedCells(indice_oggetto, Selezionati)

        Else

            Dim Selezionati As New List(Of GridBPsIndexes)

            If protonicRev Then

                ' When reversed, rows are Bp1 lines, so the loop walks the Bp2 axis across the
                ' columns.
                For i = 0 To CType(ApplicationState.Calibrations(IndiceFinestra).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count - CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto)
                    Dim bps As GridBPsIndexes

                    bps.Bp2Index_Base1 = CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto) + i
                    bps.Bp1Index_Base1 = e.RowIndex + 1
                    Selezionati.Add(bps)
                Next

            Else
                For i = 0 To CType(ApplicationState.Calibrations(IndiceFinestra).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count - CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto)
                    Dim bps As GridBPsIndexes
                    bps.Bp2Index_Base1 = e.RowIndex + 1
                    bps.Bp1Index_Base1 = CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto) + i
                    Selezionati.Add(bps)
                Next

            End If

            SetSelectedCells(indice_oggetto, Selezionati)
        End If

    End Sub

    ''' <summary>
    ''' Row header counterpart of Grid_header_mouseDoubleClick, mapping the clicked row to Bp1 when
    ''' reversed and to Bp2 otherwise, with 0 on the other axis.
    ''' </summary>
    Private Sub Grid_row_mouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Grid.RowHeaderMouseDoubleClick

        Dim IndiceFinestra As Integer = CommonChartIndex
        If ApplicationState.CalibrationEditors(IndiceFinestra).eventEnabled = False Then Exit Sub
        Dim indice_oggetto As Integer = ApplicationState.Calibrations(IndiceFinestra).indice_oggetto
        If indice_oggetto = 0 Then Exit Sub

        If ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione Then

            Dim CR_obj As OggettoDescrittoreClassFromDatabase = Nothing
            Dim DX_CurBp2 As Integer, DX_CurBp1 As Integer
            Dim DX_Psc As New ScaleConverter
            Dim DX_global_correction As Double
            Dim DX_last_corrected_value As Double
            Dim DX_ZpPoint As String = ""
            Dim DX_title_Y As String = ""
            Dim Dx_points_X_value As String = ""
            Dim Dx_Grid_Bps_indexes As New List(Of GridBPsIndexes)
            Dim sx_BpMaxValueY As Double
            Dim sx_BpMinValueY As Double
            Dim sx_NamePoint As String = ""
            Dim sx_ZpPoint As String = ""
            Dim sx_title_Y As String = ""
            Dim sx_global_correction_Vector() As Double = {}
            Dim sx_points_x_value As String = ""
            Dim sx_points_x_nameZ As String = ""
            Dim sx_points_y_name As String = ""
            Dim sx_ZpPoint_values_vector() As Double = {}

            CalibrationCommands.SaveGridSelection(IndiceFinestra)

            Dim bp2 As Integer, bp1 As Integer
            If protonicRev Then
                bp2 = 0
                bp1 = e.RowIndex + 1
            Else
                bp2 = e.RowIndex + 1
                bp1 = 0
            End If

            If CalibrationCommands.TryLoadCellEditData(IndiceFinestra, indice_oggetto, CR_obj, bp2, bp1, DX_CurBp2, DX_CurBp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector) Then

                ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = True
                Dim updatechartdata As Boolean = ApplicationState.GetTableModified(IndiceFinestra)
                StartupModule.ActiveCalibrationModifier.InizializzaDati(IndiceFinestra, ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj, ApplicationState.Calibrations(IndiceFinestra).CalibJalvaNoObj, ApplicationState.CalibrationEditors(IndiceFinestra), CType(CR_obj, OggettoDescrittoreClass), StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(IndiceFinestra).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp1Index(IndiceFinestra, indice_oggetto), CalibrationGridModule.GetFirstVisibleBp2Index(IndiceFinestra, indice_oggetto), CType(CR_obj, OggettoDescrittoreClass).Bp2Count, CType(CR_obj, OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(IndiceFinestra).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(IndiceFinestra).SessionDataLocalCopy)

                'lanciare un grid filter
                If StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(IndiceFinestra).BPsInFaseEditazione, 7, bp2, bp1, DX_Psc, DX_global_correction, DX_last_corrected_value, DX_ZpPoint, DX_title_Y, Dx_points_X_value, Dx_Grid_Bps_indexes, sx_BpMaxValueY, sx_BpMinValueY, sx_NamePoint, sx_ZpPoint, sx_title_Y, sx_global_correction_Vector, sx_points_x_value, sx_points_x_nameZ, sx_points_y_name, sx_ZpPoint_values_vector, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_assoluta_valore, ApplicationState.CalibrationEditors(IndiceFinestra).correzione_percentuale_valore, ApplicationState.CalibrationEditors(IndiceFinestra).Valore_input_diretto) Then
                    StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(IndiceFinestra).Calibration_0based_Array, updatechartdata, ApplicationState.Calibrations(IndiceFinestra).StepChangedBufferInfo)
                    ApplicationState.SetTableModified(IndiceFinestra, updatechartdata)
                    CalibrationCommands.Apply_SettaggioBP(IndiceFinestra, indice_oggetto, True, False)
                End If

                ApplicationState.Calibrations(IndiceFinestra).selchange_proibito = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Pastes tab-separated clipboard text into the selection. The paste starts at the selected
    ''' cell with the lowest row and column among those at or beyond the first visible indexes; each
    ''' clipboard line fills one Bp2 line (one Bp1 line when reversed), and each tab-separated value
    ''' fills the next cell along it.
    ''' </summary>
    Public Sub Grid_Incolla_Codice()

        'Base 1
        Dim CommonWindow As Integer = CommonChartIndex
        Dim IndiceOggetto As Integer = ApplicationState.Calibrations(CommonWindow).indice_oggetto

        If Grid.SelectedCells.Count = 0 Then Exit Sub

        ' The first visible indexes are 1-based and turned into 0-based grid indexes; 0 becomes -1
        ' and is raised to 0.
        Dim primabp2 As Integer = CalibrationGridModule.GetFirstVisibleBp2Index(CommonWindow, IndiceOggetto) - 1
        If primabp2 < 0 Then primabp2 = 0
        Dim primabp1 As Integer = CalibrationGridModule.GetFirstVisibleBp1Index(CommonWindow, IndiceOggetto) - 1
        If primabp1 < 0 Then primabp1 = 0
        ' The start indexes begin at the last grid index and are lowered to the smallest selected
        ' index in the visible range. Example: selected rows 2 and 3 and columns 1 and 2, not
        ' reversed, give ultimabp2 = 2 and ultimabp1 = 1.
        Dim ultimabp2 As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).Bp2Count - 1
        Dim ultimabp1 As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).Bp1Count - 1

        For Each cell As DataGridViewCell In Grid.SelectedCells
            If protonicRev Then
                If cell.ColumnIndex < ultimabp2 And cell.ColumnIndex >= primabp2 Then ultimabp2 = cell.ColumnIndex
                If cell.RowIndex < ultimabp1 And cell.RowIndex >= primabp1 Then ultimabp1 = cell.RowIndex
            Else
                If cell.RowIndex < ultimabp2 And cell.RowIndex >= primabp2 Then ultimabp2 = cell.RowIndex
                If cell.ColumnIndex < ultimabp1 And cell.ColumnIndex >= primabp1 Then ultimabp1 = cell.ColumnIndex
            End If
        Next

        ' The clipboard text split on CR LF, one entry per line.
        Dim vec() As String = GeneralUtilities.GetClipboardLines(vbCrLf)
        'abbiamo un vettore lista di linee

        CalibrationCommands.IsRebuildSuppressed = True 'per non fare lampeggiare il grafico

        For Each line As String In vec

            'Analizza la linea di codice e scorre le colonne se necessario

            If protonicRev Then
                ' Stops at the first line that would fall past the last line of the table; a
                ' surplus of clipboard lines is ignored.
                If ultimabp1 < CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).Bp1Count Then
                    If line.Length > 0 Then

                        Dim vecline() As String = line.Split(ControlChars.Tab)
                        For k = 0 To vecline.GetLength(0) - 1
                            ' Empty values after PULISCI_STRINGA are skipped but still take a
                            ' position, so two tabs in a row leave that cell unchanged.
                            If PULISCI_STRINGA(vecline(k)) <> "" Then
                                Try
                                    ' Grid.Item takes the column first; writing stops for this
                                    ' line at the first target cell that is not selected, so a
                                    ' paste never spills outside the selection. Conversion to the
                                    ' cell's ValueType happens inside the Try, and any failure is
                                    ' only logged.
                                    If Grid.SelectedCells.Contains(Grid.Item(ultimabp2 + k, ultimabp1)) Then
                                        Grid.Item(ultimabp2 + k, ultimabp1).Value = Convert.ChangeType(PULISCI_STRINGA(vecline(k)), Grid.Item(ultimabp2 + k, ultimabp1).ValueType)
                                    Else
                                        Exit For
                                    End If

                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        Next
                    End If
                    ' The line index advances for every clipboard line, including empty ones, so a
                    ' blank line leaves a line of cells unchanged.
                    ultimabp1 += 1
                Else
                    Exit For
                End If
            Else
                If ultimabp2 < CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(IndiceOggetto), OggettoDescrittoreClass).Bp2Count Then
                    If line.Length > 0 Then

                        Dim vecline() As String = line.Split(ControlChars.Tab)
                        For k = 0 To vecline.GetLength(0) - 1
                            If PULISCI_STRINGA(vecline(k)) <> "" Then
                                Try
                                    ' Example: with the start at row 2, column 1 and clipboard
                                    ' text "1<TAB>2" then "3<TAB>4", row 2 gets 1 and 2 in columns
                                    ' 1 and 2, and row 3 gets 3 and 4, provided all four cells are
                                    ' selected.
                                    If Grid.SelectedCells.Contains(Grid.Item(ultimabp1 + k, ultimabp2)) Then
                                        Grid.Item(ultimabp1 + k, ultimabp2).Value = Convert.ChangeType(PULISCI_STRINGA(vecline(k)), Grid.Item(ultimabp1 + k, ultimabp2).ValueType)
                                    Else
                                        Exit For
                                    End If

                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                            End If

                        Next

                    End If
                    ultimabp2 += 1
                Else
                    Exit For
                End If
            End If

        Next

        ' IsRebuildSuppressed is cleared only here, after all lines have been written.
        CalibrationCommands.IsRebuildSuppressed = False ' per l'evento grafico

    End Sub

    ''' <summary>
    ''' Hides or shows one Bp2 line, a row when not reversed and a column when reversed; 0 and
    ''' out-of-range indexes are ignored.
    ''' </summary>
    Public Sub SetBp2Visible(ByVal Bp2Index As Integer, ByVal visible As Boolean)

        If protonicRev Then
            If Bp2Index > 0 And Grid.ColumnCount >= Bp2Index Then Grid.Columns(Bp2Index - 1).Visible = visible
        Else
            If Bp2Index > 0 And Grid.RowCount >= Bp2Index Then Grid.Rows(Bp2Index - 1).Visible = visible
        End If

    End Sub

    ''' <summary>
    ''' Bp1 counterpart of SetBp2Visible: a row when reversed, a column otherwise.
    ''' </summary>
    Public Sub SetBp1Visible(ByVal Bp1Index As Integer, ByVal visible As Boolean)

        If protonicRev Then
            If Bp1Index > 0 And Grid.RowCount >= Bp1Index Then Grid.Rows(Bp1Index - 1).Visible = visible
        Else
            If Bp1Index > 0 And Grid.ColumnCount > 0 Then Grid.Columns(Bp1Index - 1).Visible = visible
        End If
    End Sub

    ''' <summary>
    ''' Only when not reversed, where Bp1 lines are columns, is the given pixel width applied;
    ''' out-of-range indexes are ignored.
    ''' </summary>
    Public Sub SetBp1Size(ByVal Bp1Index As Integer, ByVal size As Integer)

        If protonicRev Then
            If Bp1Index > 0 And Grid.RowCount >= Bp1Index Then
            End If
        Else
            If Bp1Index > 0 And Grid.ColumnCount >= Bp1Index Then
                Grid.Columns(Bp1Index - 1).Width = size
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False for 0, for out-of-range indexes and on any error, so False does not tell a
    ''' hidden line from a missing one.
    ''' </summary>
    Public Function GetBp2IsVisible(ByVal Bp2Index As Integer) As Boolean
        Try
            If protonicRev Then
                If Bp2Index > 0 And Grid.ColumnCount >= Bp2Index Then
                    Return Grid.Columns(Bp2Index - 1).Visible
                End If
                Return False
            Else
                If Bp2Index > 0 And Grid.RowCount >= Bp2Index Then
                    Return Grid.Rows(Bp2Index - 1).Visible
                End If
                Return False
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Bp1 counterpart of GetBp2IsVisible with the same False results for missing lines.
    ''' </summary>
    Public Function GetBp1IsVisible(ByVal Bp1Index As Integer) As Boolean
        Try
            If protonicRev Then
                If Bp1Index > 0 And Grid.RowCount >= Bp1Index Then
                    Return Grid.Rows(Bp1Index - 1).Visible
                End If
                Return False
            Else
                If Bp1Index > 0 And Grid.ColumnCount >= Bp1Index Then
                    Return Grid.Columns(Bp1Index - 1).Visible
                End If
                Return False
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Column header text and HeaderCell.Value are the same text in a DataGridView, so this agrees
    ''' with the header case of SetCelltext.
    ''' </summary>
    Public Sub SetBp1HeaderText(ByVal Bp1Index As Integer, ByVal Text As String)


        If protonicRev Then
            If Bp1Index > 0 And Grid.RowCount >= Bp1Index Then Grid.Rows(Bp1Index - 1).HeaderCell.Value = Text
        Else

            If Bp1Index > 0 And Grid.ColumnCount >= Bp1Index Then Grid.Columns(Bp1Index - 1).HeaderCell.Value = Text
        End If

    End Sub

    ''' <summary>
    ''' The guard only checks that the grid is not empty; an index past the end throws and the catch
    ''' returns an empty string.
    ''' </summary>
    Public Function GetBp1HeaderText(ByVal Bp1Index As Integer) As String

        Try
            If protonicRev Then
                If Bp1Index > 0 And Grid.RowCount > 0 Then
                    Return CStr(Grid.Rows(Bp1Index - 1).HeaderCell.Value)
                End If
                Return ""
            Else
                If Bp1Index > 0 And Grid.ColumnCount > 0 Then
                    Return CStr(Grid.Columns(Bp1Index - 1).HeaderCell.Value)
                End If
                Return ""
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Bp2 counterpart of SetBp1HeaderText: a column header when reversed, a row header otherwise;
    ''' out-of-range indexes are ignored.
    ''' </summary>
    Public Sub SetBp2HeaderText(ByVal Bp2Index As Integer, ByVal Text As String)

        If protonicRev Then
            If Bp2Index > 0 And Grid.ColumnCount >= Bp2Index Then Grid.Columns(Bp2Index - 1).HeaderCell.Value = Text
        Else
            If Bp2Index > 0 And Grid.RowCount >= Bp2Index Then Grid.Rows(Bp2Index - 1).HeaderCell.Value = Text
        End If

    End Sub

    Public Function GetBp2HeaderText(ByVal Bp2Index As Integer) As String
        Try
            If protonicRev Then
                If Bp2Index > 0 And Grid.ColumnCount >= Bp2Index Then
                    Return CStr(Grid.Columns(Bp2Index - 1).HeaderCell.Value)
                End If
                Return ""
            Else
                If Bp2Index > 0 And Grid.RowCount >= Bp2Index Then
                    Return CStr(Grid.Rows(Bp2Index - 1).HeaderCell.Value)
                End If
                Return ""
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the 1-based index of the first Bp1 line scrolled into view. The grid reports -1 when
    ''' nothing is displayed, so the result is 0 in that case, as it is on error.
    ''' </summary>
    Public Function GetFirstDisplayedBp1() As Integer
        'Ritorna l'indice base 1 
        Try
            If protonicRev Then
                Return Grid.FirstDisplayedScrollingRowIndex + 1
            Else
                Return Grid.FirstDisplayedScrollingColumnIndex + 1
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Scrolls so that the given Bp1 line comes first; the default of -1 scrolls to the current
    ''' cell's line instead.
    ''' </summary>
    Public Sub SetFirstDisplayedBp1(Optional ByVal Bp1Index As Integer = -1)
        Try

            If protonicRev Then
                If Not (Bp1Index < 0) Then
                    ' Indexes past the end are clamped to the last line. Example: with 10 lines,
                    ' 15 becomes 10, i.e. grid index 9. An index of 0 looks up line -1, which
                    ' throws and is only logged.
                    If Bp1Index > Grid.RowCount Then Bp1Index = Grid.RowCount
                    Try
                        ' The grid refuses to scroll a hidden line to first place, so hidden
                        ' targets are skipped.
                        If Grid.Rows(Bp1Index - 1).Visible Then Grid.FirstDisplayedScrollingRowIndex = Bp1Index - 1
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Else
                    Try
                        Grid.FirstDisplayedScrollingRowIndex = Grid.CurrentCell.RowIndex
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else
                If Not (Bp1Index < 0) Then
                    If Bp1Index > Grid.ColumnCount Then Bp1Index = Grid.ColumnCount
                    Try
                        If Grid.Columns(Bp1Index - 1).Visible Then Grid.FirstDisplayedScrollingColumnIndex = Bp1Index - 1
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Else
                    Try
                        Grid.FirstDisplayedScrollingColumnIndex = Grid.CurrentCell.ColumnIndex
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Bp2 counterpart of GetFirstDisplayedBp1: 0 when nothing is displayed or on error.
    ''' </summary>
    Public Function GetFirstDisplayedBp2() As Integer

        Try
            If protonicRev Then
                Return Grid.FirstDisplayedScrollingColumnIndex + 1
            Else
                Return Grid.FirstDisplayedScrollingRowIndex + 1
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Scrolls the given Bp2 line to first place, or the current cell's line for the default -1;
    ''' hidden and invalid targets are skipped and any error is only logged.
    ''' </summary>
    Public Sub SetFirstDisplayedBp2(Optional ByVal Bp2Index As Integer = -1)
        Try
            If protonicRev Then

                If Not (Bp2Index < 0) Then
                    Try
                        If Grid.Columns(Bp2Index - 1).Visible Then Grid.FirstDisplayedScrollingColumnIndex = Bp2Index - 1
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Else
                    Try
                        Grid.FirstDisplayedScrollingColumnIndex = Grid.CurrentCell.ColumnIndex
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else

                If Not (Bp2Index < 0) Then
                    Try
                        If Grid.Rows(Bp2Index - 1).Visible Then Grid.FirstDisplayedScrollingRowIndex = Bp2Index - 1
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Else
                    Try
                        Grid.FirstDisplayedScrollingRowIndex = Grid.CurrentCell.RowIndex
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If

            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether a Bp2 line is shown in full. A hidden grid always answers True; otherwise the
    ''' line must be Displayed, and the cell where it meets the first displayed line of the other
    ''' axis must have the same display rectangle with and without clipping, which only happens when
    ''' no part of it is cut off.
    ''' </summary>
    Public Function GetBp2IsDisplayed(ByVal Bp2Index As Integer) As Boolean
        If Grid.Visible = False Then Return True

        Try
            Dim displayed As Boolean
            Dim cellsel As Rectangle, cell As Rectangle
            If protonicRev Then

                displayed = Grid.Columns(Bp2Index - 1).Displayed
                If displayed = False Then Return False
                If Grid.ColumnCount >= Bp2Index Then
                    cellsel = Grid.GetCellDisplayRectangle(Bp2Index - 1, Grid.FirstDisplayedScrollingRowIndex, True)
                    cell = Grid.GetCellDisplayRectangle(Bp2Index - 1, Grid.FirstDisplayedScrollingRowIndex, False)
                    Return (cellsel = cell)
                End If
                Return False

            Else

                displayed = Grid.Rows(Bp2Index - 1).Displayed
                If displayed = False Then Return False
                If Grid.RowCount >= Bp2Index Then
                    cellsel = Grid.GetCellDisplayRectangle(Grid.FirstDisplayedScrollingColumnIndex, Bp2Index - 1, True)
                    cell = Grid.GetCellDisplayRectangle(Grid.FirstDisplayedScrollingColumnIndex, Bp2Index - 1, False)
                    Return (cellsel = cell)
                End If
                Return False

            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Bp1 counterpart of GetBp2IsDisplayed, with two extra shortcuts answering True: a grid with a
    ''' single Bp1 line, and a grid too small to show the first line and the target side by side
    ''' with 30 pixels to spare.
    ''' </summary>
    Public Function GetBp1IsDisplayed(ByVal Bp1Index As Integer) As Boolean

        'visualizzato al primo posto
        If Grid.Visible = False Then Return True

        Try
            Dim displayed As Boolean
            Dim cellsel As Rectangle, cell As Rectangle
            If protonicRev Then
                If Grid.Rows.Count = 1 Then Return True
                If Grid.Height < Grid.Rows(0).Height + Grid.Rows(Bp1Index - 1).Height + 30 Then Return True
                displayed = Grid.Rows(Bp1Index - 1).Displayed
                If displayed = False Then Return False
                If Grid.RowCount >= Bp1Index Then
                    cellsel = Grid.GetCellDisplayRectangle(Grid.FirstDisplayedScrollingColumnIndex, Bp1Index - 1, True)
                    cell = Grid.GetCellDisplayRectangle(Grid.FirstDisplayedScrollingColumnIndex, Bp1Index - 1, False)
                    Return (cellsel = cell)
                End If
                Return False

            Else
                If Grid.Columns.Count = 1 Then Return True
                ' Example: width 120 with two 50-pixel columns gives 120 < 130, so True is
                ' returned without checking where the column is scrolled.
                If Grid.Width < Grid.Columns(0).Width + Grid.Columns(Bp1Index - 1).Width + 30 Then Return True
                'displayed significa che non è solo fuori dallo schermo ma che è visto dal controllo grid
                displayed = Grid.Columns(Bp1Index - 1).Displayed
                If displayed = False Then Return False
                If Grid.ColumnCount >= Bp1Index Then
                    cellsel = Grid.GetCellDisplayRectangle(Bp1Index - 1, Grid.FirstDisplayedScrollingRowIndex, True)
                    cell = Grid.GetCellDisplayRectangle(Bp1Index - 1, Grid.FirstDisplayedScrollingRowIndex, False)
                    Return (cellsel = cell)
                End If
                Return False
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the selection as 1-based Bp positions in a new list. In BP edit mode the list holds
    ''' just the editor's stored point; otherwise it has one entry per selected grid cell, in the
    ''' order SelectedCells gives them, mapped through protonicRev.
    ''' </summary>
    Public Sub GetSelectedCells(ByRef Selezionati As List(Of GridBPsIndexes))
        Dim indice_finestra As Integer = CommonChartIndex
        If ApplicationState.Calibrations(indice_finestra).BPsInFaseEditazione Then
            Selezionati = New List(Of GridBPsIndexes)
            Dim punto As GridBPsIndexes
            punto.Bp2Index_Base1 = ApplicationState.CalibrationEditors(indice_finestra).Bp2_Selezionato_Base1
            punto.Bp1Index_Base1 = ApplicationState.CalibrationEditors(indice_finestra).Bp1_Selezionato_Base1
            Selezionati.Add(punto)
        Else
            Selezionati = New List(Of GridBPsIndexes)
            For Each cella As DataGridViewCell In Grid.SelectedCells
                Dim punto As GridBPsIndexes
                If protonicRev Then
                    punto.Bp2Index_Base1 = cella.ColumnIndex + 1
                    punto.Bp1Index_Base1 = cella.RowIndex + 1
                Else
                    punto.Bp2Index_Base1 = cella.RowIndex + 1
                    punto.Bp1Index_Base1 = cella.ColumnIndex + 1
                End If
                Selezionati.Add(punto)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selection with the given Bp positions. The grid selection is cleared first; in
    ''' BP edit mode only Selezionati(0) is stored in the editor and shown through header colours,
    ''' so the list needs at least one entry, while in grid mode each position with both indexes
    ''' above 0 is selected and header positions are skipped.
    ''' </summary>
    Public Sub SetSelectedCells(ByVal indice_oggetto As Integer, ByVal Selezionati As List(Of GridBPsIndexes))
        Dim indice_finestra As Integer = CommonChartIndex
        'Base 1

        ApplicationState.CalibrationEditors(indice_finestra).extern_inibisci_evento_modifica_selezione = True

        For Each cell As DataGridViewCell In Grid.SelectedCells
            cell.Selected = False
        Next

        If ApplicationState.Calibrations(indice_finestra).BPsInFaseEditazione Then
            ApplicationState.CalibrationEditors(indice_finestra).Bp2_Selezionato_Base1 = Selezionati(0).Bp2Index_Base1
            ApplicationState.CalibrationEditors(indice_finestra).Bp1_Selezionato_Base1 = Selezionati(0).Bp1Index_Base1
            VerificaSoloUnBpSelezionato(indice_oggetto)
        Else
            'Base 1
            For Each p As GridBPsIndexes In Selezionati
                If protonicRev Then
                    If p.Bp1Index_Base1 > 0 And p.Bp2Index_Base1 > 0 Then
                        Grid.Rows(p.Bp1Index_Base1 - 1).Cells(p.Bp2Index_Base1 - 1).Selected = True
                    End If
                Else
                    If p.Bp1Index_Base1 > 0 And p.Bp2Index_Base1 > 0 Then
                        Grid.Rows(p.Bp2Index_Base1 - 1).Cells(p.Bp1Index_Base1 - 1).Selected = True
                    End If
                End If
            Next
        End If

        ' The suppress flag is cleared only after all changes, and the toolbar is refreshed once
        ' here in place of the per-change refreshes Grid_SelectionChanged skipped.
        ApplicationState.CalibrationEditors(indice_finestra).extern_inibisci_evento_modifica_selezione = False

        CalibrationCommands.RefreshGridToolbarState(indice_finestra)

    End Sub

    ''' <summary>
    ''' Shows the BP edit mode selection through header colours: each header from the first visible
    ''' index to the count on both axes gets its colour from ContentArray.Vettore_colori, except the
    ''' one matching the stored Bp2_Selezionato_Base1 or Bp1_Selezionato_Base1, which becomes
    ''' Moccasin. A stored 0 matches no header, so nothing is highlighted on that axis.
    ''' </summary>
    Public Sub VerificaSoloUnBpSelezionato(ByVal indice_oggetto As Integer)
        Dim CommonWindow As Integer = CommonChartIndex

        Dim Bp1_Count As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
        ' An axis whose first visible index is 0 is left as it is; the loop bounds also assume the
        ' grid has at least as many lines as the object's count.
        If CalibrationGridModule.GetFirstVisibleBp1Index(CommonWindow, indice_oggetto) > 0 Then
            For i = CalibrationGridModule.GetFirstVisibleBp1Index(CommonWindow, indice_oggetto) To Bp1_Count
                If i <> ApplicationState.CalibrationEditors(CommonWindow).Bp1_Selezionato_Base1 Then
                    If protonicRev Then
                        ' Bp1 headers use Vettore_colori(window, 0, i) and Bp2 headers use
                        ' Vettore_colori(window, i2, 0), the same 0-on-the-other-axis addressing
                        ' the grid uses for headers.
                        Grid.Rows(i - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, 0, i)
                    Else
                        Grid.Columns(i - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, 0, i)
                    End If
                Else
                    If protonicRev Then
                        Grid.Rows(i - 1).HeaderCell.Style.BackColor = Color.Moccasin
                    Else
                        Grid.Columns(i - 1).HeaderCell.Style.BackColor = Color.Moccasin
                    End If
                End If
            Next
        End If

        Dim Bp2_Count As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
        If CalibrationGridModule.GetFirstVisibleBp2Index(CommonWindow, indice_oggetto) > 0 Then
            For i2 = CalibrationGridModule.GetFirstVisibleBp2Index(CommonWindow, indice_oggetto) To Bp2_Count
                If i2 <> ApplicationState.CalibrationEditors(CommonWindow).Bp2_Selezionato_Base1 Then
                    If protonicRev Then
                        Grid.Columns(i2 - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, i2, 0)
                    Else
                        Grid.Rows(i2 - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, i2, 0)
                    End If
                Else
                    If protonicRev Then
                        Grid.Columns(i2 - 1).HeaderCell.Style.BackColor = Color.Moccasin
                    Else
                        Grid.Rows(i2 - 1).HeaderCell.Style.BackColor = Color.Moccasin
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Puts every visible header on both axes back to its Vettore_colori colour with no Moccasin
    ''' highlight, over the same ranges as VerificaSoloUnBpSelezionato.
    ''' </summary>
    Public Sub AzzeraColoreBpSelezionato(ByVal indice_oggetto As Integer)
        Dim CommonWindow As Integer = CommonChartIndex

        Dim Bp1_Count As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp1Count
        If CalibrationGridModule.GetFirstVisibleBp1Index(CommonWindow, indice_oggetto) > 0 Then
            For i = CalibrationGridModule.GetFirstVisibleBp1Index(CommonWindow, indice_oggetto) To Bp1_Count
                If protonicRev Then
                    Grid.Rows(i - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, 0, i)
                Else
                    Grid.Columns(i - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, 0, i)
                End If
            Next
        End If

        Dim Bp2_Count As Integer = CType(ApplicationState.Calibrations(CommonWindow).OGGETTI_ARRAY(indice_oggetto), OggettoDescrittoreClass).Bp2Count
        If CalibrationGridModule.GetFirstVisibleBp2Index(CommonWindow, indice_oggetto) > 0 Then
            For i2 = CalibrationGridModule.GetFirstVisibleBp2Index(CommonWindow, indice_oggetto) To Bp2_Count
                If protonicRev Then
                    Grid.Columns(i2 - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, i2, 0)
                Else
                    Grid.Rows(i2 - 1).HeaderCell.Style.BackColor = StartupModule.ContentArray.Vettore_colori(CommonWindow, i2, 0)
                End If
            Next

        End If

    End Sub


End Class
End Namespace
