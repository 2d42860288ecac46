' Handles copy, paste and keys for one DataGridViewX, using its editor's index in
' ApplicationState.CalibrationEditors. Ctrl+C goes to CalibrationGridModule. Ctrl+V writes
' clipboard text into the selection from its top-left cell, with decimal separators turned into
' dots and the text reshaped to match the editor's row or column grid. After a paste, and after
' every finished cell edit, that editor's BP headers are rebuilt. Tab moves focus to the editor's
' PARTI control.
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid2
Imports GallaNor
Imports LandaVik

Namespace DalmeTra
Public Class Grid_BP_Row0_Filter
    Private WithEvents Grid_BP_Row0 As DevComponents.DotNetBar.Controls.DataGridViewX

    'Altezza Standard Righe
    Dim StandardRowHeight As Integer
    'Finestra di riferimento
    Dim PuntatoreFinestra As Integer

    Public Sub New(ByVal Grid_BP_Row0 As DevComponents.DotNetBar.Controls.DataGridViewX, window As Integer)
        Me.Grid_BP_Row0 = Grid_BP_Row0
        PuntatoreFinestra = window
        ' The standard height is the font height plus 3 pixels.
        StandardRowHeight = Grid_BP_Row0.Font.Height + 3
    End Sub

    Public Sub SetStandardColumnHeaderHeight()
        ' The header height is set to font height + 6 and is written only when the current value
        ' differs.
        If Grid_BP_Row0.ColumnHeadersHeight <> StandardRowHeight + 3 Then Grid_BP_Row0.ColumnHeadersHeight = StandardRowHeight + 3
    End Sub
    Public Sub Grid_Copia_Codice()
        '// Copy to clipboard
        CalibrationGridModule.CopyGridWithDecimalSeparator(Grid_BP_Row0)
    End Sub

    Public Sub Grid_Incolla_Codice()
        Dim Finestra = PuntatoreFinestra
        If Grid_BP_Row0.SelectedCells.Count = 0 Then Return
        '// paste from clipboard
        '// calculate coordinates for placing clipboard items
        Dim minRow As Integer = 0
        Dim minCol As Integer = 0
        Dim maxRow As Integer = Grid_BP_Row0.Rows.Count - 1
        Dim maxCol As Integer = Grid_BP_Row0.Columns.Count - 1
        Dim cell As DataGridViewCell
        ' The loop keeps the lowest selected row and the lowest selected column, each on its own,
        ' so maxRow/maxCol are really the paste origin; cells (1,4) and (3,2) give row 1, column
        ' 2.
        For Each cell In Grid_BP_Row0.SelectedCells
            If cell.RowIndex < maxRow And cell.RowIndex >= minRow Then maxRow = cell.RowIndex
            If cell.ColumnIndex < maxCol And cell.ColumnIndex >= minCol Then maxCol = cell.ColumnIndex
        Next
        '// copy from clipboard
        Dim result As String = ""
        Try
            ' If the clipboard cannot be read, the error is logged and nothing is pasted;
            ' text-less content leaves result empty.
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
        Select Case Grid_BP_Row0.Name
            ' Pasting a vertical list into the row grid: without tabs, CRLFs become tabs, e.g.
            ' "4\r\n5" → "4\t5".
            Case ApplicationState.CalibrationEditors(Finestra).BPGrid_Row0.Name
                'Torno a tab
                If Not result.Contains(vbTab) Then
                    'Trasformo
                    result = result.Replace(vbCrLf, vbTab)
                End If
            ' Here the CRLF test is not trimmed, so "4\t5\r\n" keeps its CRLF and stays one row,
            ' while "4\t5" becomes "4\r\n5".
            Case ApplicationState.CalibrationEditors(Finestra).BPGrid_Column0.Name
                'Torno a CrLf
                If Not result.Contains(vbCrLf) Then
                    'Trasformo
                    result = result.Replace(vbTab, vbCrLf)
                End If
        End Select


        ' Pieces after the first start with the LF left by splitting on CR; each piece, even an
        ' empty one, advances crow.
        Dim rows_ As String() = result.Split(vbCr)
        'Current rowIndex
        Dim crow As Integer = maxRow
        ' The flag is raised during the writes and cleared after them, and the Ctrl+V handler
        ' performs one header rebuild afterwards.
        CalibrationCommands.IsRebuildSuppressed = True
        For Each line As String In rows_
            If crow >= Grid_BP_Row0.RowCount Then Exit For
            'Ricavo il testo della riga
            If line.Length > 0 Then
                Dim items() As String = line.Split(vbTab)
                For i As Integer = 0 To items.GetLength(0) - 1
                    ' Fields that clean to empty leave their target cell unchanged but still move
                    ' on one column.
                    If PULISCI_STRINGA(items(i), False, False) <> "" Then
                        Try
                            ' Writing stops for the line at the first unselected target, so only
                            ' the selected area is filled; conversion errors and out-of-range
                            ' columns are logged and skipped.
                            If Grid_BP_Row0.SelectedCells.Contains(Grid_BP_Row0.Item(maxCol + i, crow)) Then
                                'Define new value with old value
                                Grid_BP_Row0.Item(maxCol + i, crow).Value = Convert.ChangeType(PULISCI_STRINGA(items(i), False, False), Grid_BP_Row0.Item(maxCol + i, crow).ValueType)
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
            If crow >= Grid_BP_Row0.RowCount Then Exit For
        Next
        CalibrationCommands.IsRebuildSuppressed = False

    End Sub

    Private Sub Handles__Grid_BP_Row0_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_BP_Row0.CellEndEdit
        CalibrationCommands.RebuildBpHeaders(PuntatoreFinestra)
    End Sub

    Private Sub Handles__Grid_BP_Row0_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid_BP_Row0.KeyDown

        Dim Finestra = PuntatoreFinestra

        ' Ctrl+C/Ctrl+V and Enter are marked handled. Tab jumps to the editor's PARTI control, and
        ' any failure is logged.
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
                    'rigore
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
