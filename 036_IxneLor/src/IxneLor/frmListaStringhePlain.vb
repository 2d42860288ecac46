' A picker form that shows the rows of a caller-supplied DataTable in a grid and returns the rows
' the user selects. The caller fills the public My_ fields (list, filter, column name/title pairs,
' sort column, selection flags, preselected row, value to find) and calls CaricaValori before the
' form is shown. The first Paint then applies the preselection and lookup once. The OK button,
' Enter in the grid and a double-click call GetRecord, which fills My_Record and My_RecordsCount
' before closing; Escape and Cancel clear both. Enter in the search box runs Cercatesto, which
' scans cells onward from the one CellEnter last recorded.
Imports System.ComponentModel
Imports LandaVik

Namespace IxneLor
Public Class FrmListaStringhePlain

    ''' <summary>
    ''' Row and column of the last entered cell; Cercatesto starts its scan just after this cell and
    ''' moves it to each match.
    ''' </summary>
    Private CellaCorrente_Riga As Integer = 0
    Private CellaCorrente_Colonna As Integer = 0
    ''' <summary>
    ''' When False, CaricaValori hides the search strip and collapses the first layout row to zero
    ''' height.
    ''' </summary>
    Public SearchVisible As Boolean = True
    ''' <summary>
    ''' Grid column in which Paint looks for My_ElementToFind; the lookup runs only when both are
    ''' non-Nothing.
    ''' </summary>
    Public My_ElementToFindField As String

    Public My_ElementToFind As String
    Public My_MultiSelectFlag As Boolean
    Public My_MultiSelectSelectAll As Boolean
    ''' <summary>
    ''' Rows of (column name, header title) pairs; listed columns are shown in the array's row
    ''' order, the last one filling the remaining width.
    ''' </summary>
    Public My_ColumnNamesToShowInTheVariableList(,) As String
    Public My_ColumnNameToSort As String 'per ordinare as true
    ''' <summary>
    ''' Must be set before CaricaValori, which puts My_Rowfilter on this table's DefaultView, the
    ''' view the table itself holds.
    ''' </summary>
    Public My_List As DataTable
    Public My_PreSelectedRow As DataRow ' °°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
    ' °°° IMPOSTARE LA RIGA ISTANZIATA IN QUESTA PROPERTY RENDE LA RIGA SELEZIONATA SE OTTENNE LA VISIBILIO IN SCROLLING
    ' °°° LA RIGA DEVE ESSERE DEI DATI DELLA LISTA DI IN MY_LIST , QUE3STO IMPEDISCE LA SCELTA SI DI UN ITEM FUORI DALLA LISTA
    ' °°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°°
    Public My_Rowfilter As String
    ''' <summary>
    ''' Nothing after CaricaValori or a cancel; after GetRecord it holds one underlying table row
    ''' per selected grid row.
    ''' </summary>
    Public My_Record() As DataRow
    Public My_RecordsCount As Integer
    ''' <summary>
    ''' Read on every Paint to show or hide the Cancel button.
    ''' </summary>
    Public My_CancelVisibility As Boolean = True
    ''' <summary>
    ''' Created by CaricaValori and disposed on FormClosed, so CaricaValori has to run before the
    ''' form closes.
    ''' </summary>
    Private My_BindingSource As BindingSource


    Private Sub ListaStringhePlain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My_BindingSource.Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub ListaStringhePlain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = (e.KeyCode)
        Dim Shifting As Integer = (e.KeyData \ &H10000)

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Uscita_frmListaStringhePlain()
        End Select
    End Sub

    ''' <summary>
    ''' Indices outside the grid are ignored; with 5 rows, -1 or 5 does nothing.
    ''' </summary>
    Public Sub SetDefaultRow(ByVal IndiceRiga As Integer)
        If IndiceRiga < Me.valori_discreti.Rows.Count And IndiceRiga >= 0 Then
            Me.valori_discreti.Rows(IndiceRiga).Selected = True
        End If
    End Sub

    Public Sub SetCustomOkButtonText(ByVal testo As String)
        Me.ok.Text = testo
    End Sub

    ''' <summary>
    ''' Sizing columns to content; both this and AllowToResizeColums override the per-column modes
    ''' CaricaValori sets, so they belong after it.
    ''' </summary>
    Public Sub AdattaLarghezzaColonne()
        For Each cc As DataGridViewColumn In Me.valori_discreti.Columns
            cc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next
    End Sub
    Public Sub AllowToResizeColums()
        For Each cc As DataGridViewColumn In Me.valori_discreti.Columns
            cc.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
        Next
        Me.valori_discreti.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
    End Sub

    Public Sub CaricaValori()
        ' OK stays disabled while loading and is re-enabled at the end only if the filtered grid
        ' has rows.
        Me.ok.Enabled = False
        Me.My_BindingSource = New BindingSource
        Dim theDataView As DataView = Me.My_List.DefaultView
        theDataView.RowFilter = Me.My_Rowfilter
        Me.My_BindingSource.DataSource = theDataView
        ' The same filter on the binding source: Mono's BindingSource puts its own filter on the view.
        Me.My_BindingSource.Filter = Me.My_Rowfilter
        ' Mono's grid makes its columns anew when its window is created: the window is made first,
        ' so the column settings below stay.
        Dim gridWindow As IntPtr = Me.valori_discreti.Handle
        Me.valori_discreti.DataSource = Me.My_BindingSource
        ' An empty array becomes one name/title pair, and an empty first name then takes the first
        ' grid column, so at least one column is visible.
        If Me.My_ColumnNamesToShowInTheVariableList.Length = 0 Then
            ReDim My_ColumnNamesToShowInTheVariableList(0, 1)
        End If
        If Me.My_ColumnNamesToShowInTheVariableList(0, 0) = "" Then
            Me.My_ColumnNamesToShowInTheVariableList(0, 0) = Me.valori_discreti.Columns(0).Name
        End If

        '----------------------------------------------------
        'le mie variabili arrivano dentro gli array my_ColumnNamesToShowInTheVariableList
        'my_ColumnNamesToShowInTheVariableList(0, 0)=Nome della colonna
        'my_ColumnNamesToShowInTheVariableList(0, 1)=Titolo colonna
        'ECCO faccio vedere solo queste 
        '----------------------------------------------------
        For i = 0 To Me.valori_discreti.Columns.Count - 1
            ' Every column is hidden first; only names found in the list are shown again below.
            Me.valori_discreti.Columns(i).Visible = False
        Next
        ' UBound gives the last pair index; the i guard drops pairs beyond the grid's column
        ' count, e.g. 4 pairs on a 3-column grid never check the fourth, and names not in the grid
        ' are skipped.
        For i As Integer = 0 To UBound(Me.My_ColumnNamesToShowInTheVariableList)
            If i < Me.valori_discreti.Columns.Count Then
                For h = 0 To Me.valori_discreti.Columns.Count - 1
                    If Me.My_ColumnNamesToShowInTheVariableList(i, 0) = Me.valori_discreti.Columns(h).Name Then
                        Me.valori_discreti.Columns(h).HeaderText = Me.My_ColumnNamesToShowInTheVariableList(i, 1)
                        Me.valori_discreti.Columns(h).Visible = True
                        ' Only the last listed pair gets Fill; the others size to their cells.
                        If i = UBound(Me.My_ColumnNamesToShowInTheVariableList) Then
                            Me.valori_discreti.Columns(h).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        Else
                            Me.valori_discreti.Columns(h).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                        End If
                        Me.valori_discreti.Columns(h).DisplayIndex = i
                    End If
                Next
            End If
        Next
        ' The name must be a column of the bound data, since the grid sorts by that column object.
        If Me.My_ColumnNameToSort <> "" Then
            Me.valori_discreti.Sort(Me.valori_discreti.Columns(Me.My_ColumnNameToSort), ListSortDirection.Ascending)
        End If
        Me.valori_discreti.MultiSelect = Me.My_MultiSelectFlag
        If Me.My_MultiSelectFlag = True Then
            ' Row headers give multi-select users a place to click whole rows.
            Me.valori_discreti.RowHeadersVisible = True
        End If
        ' Reset so a reload drops the previous result and restarts search from the first cell.
        Me.My_Record = Nothing
        Me.CellaCorrente_Riga = 0
        Me.CellaCorrente_Colonna = 0
        Me.Ricercatostrip.Visible = Me.SearchVisible
        If Me.SearchVisible = False Then
            Me.ListLayout.RowStyles(0).Height = 0
        Else
            Me.ListLayout.RowStyles(0).Height = 31
        End If
        Me.ok.Enabled = (Me.valori_discreti.RowCount > 0)
        ' KeyPreview lets the form's KeyDown see Escape even while the grid has focus.
        KeyPreview = True
        Me.valori_discreti.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
    End Sub

    Private Sub frmListaStringhePlain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The Cancel flag is written back unchanged, so closing is never blocked here.
        Dim Cancel As Boolean = e.Cancel
        Dim CloseReason As System.Windows.Forms.CloseReason = e.CloseReason


        e.Cancel = Cancel
    End Sub

    Private Sub FrmListaStringhePlain_VarDescCurrentCellChanged(ByVal sender As Object, e As EventArgs) Handles valori_discreti.CellEnter
        Me.CellaCorrente_Riga = Me.valori_discreti.CurrentCell.RowIndex
        Me.CellaCorrente_Colonna = Me.valori_discreti.CurrentCell.ColumnIndex
    End Sub

    Private Sub FrmListaStringhePlain_VarDescDoubleClick(ByVal sender As Object, e As EventArgs) Handles valori_discreti.DoubleClick
        If Me.My_MultiSelectFlag = False Then
            ' The screen mouse position is turned into grid coordinates and hit-tested, so
            ' double-clicks on headers or empty area (RowIndex -1) don't confirm; exactly one
            ' selected row is needed.
            Dim mousepos As Point = Me.valori_discreti.PointToClient(New Point(Windows.Forms.Control.MousePosition.X, Windows.Forms.Control.MousePosition.Y))
            Dim hit As DataGridView.HitTestInfo = Me.valori_discreti.HitTest(mousepos.X, mousepos.Y)
            If hit.RowIndex >= 0 Then
                If Me.valori_discreti.SelectedRows.Count = 1 Or Me.My_MultiSelectFlag = True Then
                    Me.GetRecord()
                    Me.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Escape and Cancel share this path, so the caller sees My_Record Nothing and a count of 0.
    ''' </summary>
    Public Sub Uscita_frmListaStringhePlain()
        Me.My_Record = Nothing
        Me.My_RecordsCount = 0
        Me.Close()
    End Sub

    Private Sub Me_OKClick(ByVal sender As Object, ByVal e As EventArgs) Handles ok.Click
        Me.OkCode()
    End Sub

    ''' <summary>
    ''' If GetRecord throws, the exception is swallowed and the form still closes.
    ''' </summary>
    Public Sub OkCode()
        Try
            Me.GetRecord()
        Catch ex As Exception

        Finally
        End Try
        Me.Close()
    End Sub
    Private Sub Me_CancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles annulla.Click
        Me.Uscita_frmListaStringhePlain()
    End Sub

    Public Sub GetRecord()
        ' Sized to the selection; with no row selected the bounds are 0 To -1, giving an empty
        ' array and a count of 0.
        ReDim Me.My_Record(0 To Me.valori_discreti.SelectedRows.Count - 1)
        Dim current As Integer = -1
        For Each dr As DataGridViewRow In Me.valori_discreti.SelectedRows
            ' Each bound item is a DataRowView of the filtered view, and its Row is the original
            ' My_List row, not a copy of its values.
            Dim drv As DataRowView = dr.DataBoundItem
            current += 1
            Me.My_Record(current) = drv.Row
        Next
        Me.My_RecordsCount = Me.valori_discreti.SelectedRows.Count
    End Sub

    Private Sub Me_Paint(sender As [Object], e As PaintEventArgs) Handles Me.Paint
        Me.annulla.Visible = Me.My_CancelVisibility

        ' DataRowComparer.Default compares rows by their column values, so an equal-valued row
        ' matches too; the first match wins.
        Dim comparer As IEqualityComparer(Of DataRow) = System.Data.DataRowComparer.Default
        If Me.My_PreSelectedRow IsNot Nothing Then
            For index As Integer = 0 To Me.valori_discreti.Rows.Count - 1
                Dim row As DataGridViewRow = Me.valori_discreti.Rows(index)
                If comparer.Equals(DirectCast(row.DataBoundItem, DataRowView).Row, Me.My_PreSelectedRow) Then
                    Me.valori_discreti.FirstDisplayedScrollingRowIndex = index
                    Me.valori_discreti.Rows(index).Selected = True
                    Exit For
                End If
            Next
            ' Cleared after the first paint so later repaints don't scroll back to it.
            Me.My_PreSelectedRow = Nothing
        End If

        If (Me.My_ElementToFind IsNot Nothing) And (Me.My_ElementToFindField IsNot Nothing) Then
            For row As Integer = 0 To Me.valori_discreti.Rows.Count - 1
                ' Exact string comparison; only the first matching row is scrolled to and
                ' selected.
                If StringaNonNull(Me.valori_discreti.Rows(row).Cells(Me.My_ElementToFindField).Value) = Me.My_ElementToFind Then
                    Me.valori_discreti.FirstDisplayedScrollingRowIndex = row
                    Me.valori_discreti.Rows(row).Selected = True
                    Exit For
                End If
            Next
        End If
        ' Cleared on every paint, whether or not a match was found or the field was set.
        Me.My_ElementToFind = Nothing
    End Sub


    ''' <summary>
    ''' A literal "[" would start a Like character list, so it becomes "[[]": "A[1" turns into
    ''' "A[[]1"; *, ? and # stay wildcards.
    ''' </summary>
    Public Function RegolarizzaPerLike(ByVal stringa As String) As String
        Return Replace(stringa, "[", "[[]")
    End Function

    Public Sub Cercatesto()
        Dim stringa As String = Me.RICERCATO.Text
        Dim trovato As Boolean = False
        ' Like must match the whole cell, so without wildcards "ROSSI" finds a cell "Rossi" but
        ' not "Rossi Mario".
        stringa = RegolarizzaPerLike(UCase(Trim(stringa)))
        If Me.valori_discreti.Rows.Count = 0 Or Me.valori_discreti.Columns.Count = 0 Then Exit Sub
        ' Row starts one before the current row and column at the current column, so the first
        ' cell tried is the next one on the current row; e.g. in 3×2 from (1,0) the order is
        ' (1,1), (2,0), (2,1), (0,0), (0,1).
        Dim riga As Integer = Me.CellaCorrente_Riga - 1
        Dim colonna As Integer = Me.CellaCorrente_Colonna
        For i As Integer = 0 To Me.valori_discreti.Rows.Count - 1
            riga += 1
            If riga = Me.valori_discreti.Rows.Count Then
                riga = 0
            End If
            For k As Integer = 0 To Me.valori_discreti.Columns.Count - 1
                colonna += 1
                If colonna = Me.valori_discreti.Columns.Count Then
                    colonna = 0
                End If
                ' Only visible string-typed columns are searched.
                If Me.valori_discreti.Columns(colonna).Visible = True And Me.valori_discreti.Columns(colonna).ValueType.Equals(GetType(System.String)) Then
                    ' The current cell is skipped, so pressing Enter again moves on to the next
                    ' match.
                    If (riga <> Me.CellaCorrente_Riga) Or (colonna <> Me.CellaCorrente_Colonna) Then
                        If UCase(StringaNonNull(Me.valori_discreti.Rows(riga).Cells(colonna).Value)) Like UCase(stringa) Then
                            trovato = True
                            Me.valori_discreti.CurrentCell = Me.valori_discreti.Rows(riga).Cells(colonna)
                            Me.valori_discreti.FirstDisplayedScrollingRowIndex = riga
                            Me.valori_discreti.FirstDisplayedScrollingColumnIndex = colonna
                            Me.CellaCorrente_Riga = riga
                            Me.CellaCorrente_Colonna = colonna
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Each row after the first starts at column 0; the found flag ends the row loop after
            ' a match.
            colonna = -1
            If trovato Then Exit For
        Next
    End Sub

    Private Sub RICERCATO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
                Me.Cercatesto()
        End Select
    End Sub

    Public Sub InizializzaRicerca(ByVal stringa As String)
        ' Marking every key as an input key lets Enter reach the search box's KeyDown handler.
        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf RICERCATO_PreviewKeyDown
        RicercatoIcon.ToolTipText = stringa
    End Sub

    Private Sub RICERCATO_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        e.IsInputKey = True
    End Sub

    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles valori_discreti.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
                OkCode()
        End Select
    End Sub

    Private Sub Me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            ' All rows are selected each time the form becomes visible.
            If Me.My_MultiSelectSelectAll = True Then
                Me.valori_discreti.SelectAll()
            End If


        End If
    End Sub

    Private Sub valori_discreti_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles valori_discreti.CellFormatting
        ' Numeric values, numeric strings included, show at most five decimals: 3.14159265 shows
        ' as 3.14159 and "007" as 7.
        If IsNumeric(e.Value) Then
            e.Value = Format(CDbl(e.Value), "0.#####")
        End If
    End Sub

End Class
End Namespace
