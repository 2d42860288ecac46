' Adds clipboard and key handling to one DataGridViewX, using its editor's index in
' ApplicationState.CalibrationEditors. Ctrl+C copies through CalibrationGridModule. Ctrl+V pastes
' clipboard text into the selected cells from their top-left corner and then rebuilds that
' editor's BP headers, as every finished cell edit also does. Before writing, the paste turns
' decimal separators into dots and reshapes the text by whether this grid is the editor's row grid
' or column grid. Tab moves focus to the editor's PARTI control.
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid2
Imports GallaNor
Imports LandaVik

Namespace DalmeTra
Public Class Grid_BP_Column0_Filter
    Private WithEvents Grid_BP_Column0 As DevComponents.DotNetBar.Controls.DataGridViewX

    'Altezza Standard Righe
    Dim StandardRowHeight As Integer
    'Finestra di riferimento
    Dim PuntatoreFinestra As Integer

    ''' <summary>
    ''' StandardRowHeight is the font height plus 3, so a 13-pixel font gives 16.
    ''' </summary>
    Public Sub New(ByVal Grid_BP_Column0 As DevComponents.DotNetBar.Controls.DataGridViewX, window As Integer)
        Me.Grid_BP_Column0 = Grid_BP_Column0
        PuntatoreFinestra = window
        StandardRowHeight = Grid_BP_Column0.Font.Height + 3
    End Sub

    ''' <summary>
    ''' The target header height is font height + 6, and it is written only when it differs.
    ''' </summary>
    Public Sub SetStandardColumnHeaderHeight()
        If Grid_BP_Column0.ColumnHeadersHeight <> StandardRowHeight + 3 Then Grid_BP_Column0.ColumnHeadersHeight = StandardRowHeight + 3
    End Sub
    Public Sub Grid_Copia_Codice()
        '// Copy to clipboard
        CalibrationGridModule.CopyGridWithDecimalSeparator(Grid_BP_Column0)
    End Sub

    Public Sub Grid_Incolla_Codice()
        Dim Finestra = PuntatoreFinestra
        If Grid_BP_Column0.SelectedCells.Count = 0 Then Return
        '// paste from clipboard
        '// calculate coordinates for placing clipboard items
        Dim minRow As Integer = 0
        Dim minCol As Integer = 0
        Dim maxRow As Integer = Grid_BP_Column0.Rows.Count - 1
        Dim maxCol As Integer = Grid_BP_Column0.Columns.Count - 1
        Dim cell As DataGridViewCell

        ' Despite their names, maxRow and maxCol end as the smallest selected row and smallest
        ' selected column, each found on its own; cells (row 2, col 3) and (row 4, col 1) give
        ' origin row 2, column 1.
        For Each cell In Grid_BP_Column0.SelectedCells
            If cell.RowIndex < maxRow And cell.RowIndex >= minRow Then maxRow = cell.RowIndex
            If cell.ColumnIndex < maxCol And cell.ColumnIndex >= minCol Then maxCol = cell.ColumnIndex
        Next

        '// copy from clipboard
        Dim result As String = ""
        Try
            ' A clipboard failure is logged and the paste stops; non-text content leaves result
            ' empty, so no cell is written.
            Dim iData As IDataObject = Clipboard.GetDataObject
            If iData.GetDataPresent(DataFormats.Text) Then
                result = iData.GetData(DataFormats.Text)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return
        End Try
        'Transform all COMMA into DOT
        SostituisciStringa(result, ",", ".")
        'Translate in general
        SostituisciStringa(result, SeparatoreDecimali(), ".")

        'Tento riconoscimento struttura
        Select Case Grid_BP_Column0.Name
            ' For the row grid, text without tabs is laid out as one row, so "1\r\n2" becomes
            ' "1\t2".
            Case ApplicationState.CalibrationEditors(Finestra).BPGrid_Row0.Name
                'Torno a tab
                If Not result.Contains(vbTab) Then
                    'Trasformo
                    result = result.Replace(vbCrLf, vbTab)
                End If
            ' For the column grid, a single line (trailing CR/LF ignored) is laid out as one
            ' column, so "1\t2\r\n" becomes "1\r\n2\r\n".
            Case ApplicationState.CalibrationEditors(Finestra).BPGrid_Column0.Name
                'Torno a CrLf
                If Not result.TrimEnd(ControlChars.Cr, ControlChars.Lf).Contains(vbCrLf) Then
                    'Trasformo
                    result = result.Replace(vbTab, vbCrLf)
                End If
        End Select



        ' Splitting on CR alone leaves each LF at the start of the next piece, and a final CRLF
        ' yields one extra piece; every piece moves crow down one row.
        Dim rows_ As String() = result.Split(vbCr)
        'Current rowIndex
        Dim crow As Integer = maxRow
        ' The flag stays raised while cells are written; the Ctrl+V handler then rebuilds headers
        ' once.
        CalibrationCommands.IsRebuildSuppressed = True
        For Each line As String In rows_
            If crow >= Grid_BP_Column0.RowCount Then Exit For
            'Ricavo il testo della riga
            If line.Length > 0 Then
                ' Field i targets column maxCol + i of row crow; a field that cleans to empty is
                ' skipped but still takes its column.
                Dim items() As String = line.Split(vbTab)
                For i As Integer = 0 To items.GetLength(0) - 1
                    If Not PULISCI_STRINGA(items(i), False, False) = "" Then
                        Try
                            ' The first field whose target cell is not selected ends that line, so
                            ' the selection clips the pasted block. A failed type conversion or a
                            ' column past the grid's end is logged and the paste goes on.
                            If Grid_BP_Column0.SelectedCells.Contains(Grid_BP_Column0.Item(maxCol + i, crow)) Then
                                'Define new value with old value
                                Grid_BP_Column0.Item(maxCol + i, crow).Value = Convert.ChangeType(PULISCI_STRINGA(items(i), False, False), Grid_BP_Column0.Item(maxCol + i, crow).ValueType)
                            Else
                                Exit For
                            End If
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Next
            End If
            crow += 1
            If crow >= Grid_BP_Column0.RowCount Then Exit For
        Next
        CalibrationCommands.IsRebuildSuppressed = False

    End Sub

    Private Sub Handles__Grid_BP_Column0_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_BP_Column0.CellEndEdit
        CalibrationCommands.RebuildBpHeaders(PuntatoreFinestra)
    End Sub


    Private Sub Handles__Grid_BP_Column0_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid_BP_Column0.KeyDown

        Dim Finestra = PuntatoreFinestra

        ' Enter is swallowed. Tab moves focus to PARTI rather than the next cell, and any failure
        ' is logged.
        Select Case e.KeyCode
            Case Keys.C
                If e.Control Then
                    Grid_Copia_Codice()
                    e.Handled = True
                End If
            Case Keys.V
                If e.Control Then
                    'Incolla
                    Grid_Incolla_Codice()
                    'anche rigore
                    CalibrationCommands.RebuildBpHeaders(PuntatoreFinestra)
                    e.Handled = True
                End If
            Case Keys.Enter
                e.Handled = True
            Case Keys.Tab
                e.Handled = True
                Try
                    ApplicationState.CalibrationEditors(Finestra).PARTI.Select()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
        End Select
    End Sub

End Class
End Namespace
