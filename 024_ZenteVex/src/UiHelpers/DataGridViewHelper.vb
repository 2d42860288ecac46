Namespace UiHelpers
''' <summary>
''' Moves the selected row of a grid one place up or down, as the package list's move buttons do.
''' </summary>
Module DataGridViewHelper

    Public Enum DataGridViewSwapMode
        MoveUp
        MoveDown
    End Enum

    ''' <summary>
    ''' Swaps the first selected row with the row above (MoveUp) or below (MoveDown). Nothing
    ''' happens at the grid's first or last row.
    ''' </summary>
    Public Sub SwapRows(ByVal grid As DataGridView, ByVal mode As DataGridViewSwapMode)
        If grid.SelectedRows.Count = 0 Then Exit Sub
        Dim i As Integer = grid.SelectedRows(0).Index
        Dim j As Integer = If(mode = DataGridViewSwapMode.MoveUp, i - 1, i + 1)
        If j < 0 OrElse j >= grid.Rows.Count Then Exit Sub
        Dim row As DataGridViewRow = grid.Rows(i)
        grid.Rows.RemoveAt(i)
        grid.Rows.Insert(j, row)
    End Sub

End Module

''' <summary>Settings of the pages' status bars.</summary>
Module StatusBarSettings
    ''' <summary>The status bars show no sizing grip (as their designers set them).</summary>
    Public Const SizeGripBarAllarmi As Boolean = False
End Module
End Namespace
