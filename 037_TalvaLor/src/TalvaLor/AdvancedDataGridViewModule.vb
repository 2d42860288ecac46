Namespace TalvaLor
''' <summary>
''' Helpers for the device trees (AdvancedDataGridView TreeGridView) the tools filter by hiding rows.
''' </summary>
Public Module AdvancedDataGridViewModule

    ''' <summary>
    ''' Removes from the tree the nodes whose rows are hidden (with their branches), so the
    ''' tree holds only the rows left visible by a filter.
    ''' </summary>
    Public Sub EliminaNodiRigheInvisibili(ByVal grid As AdvancedDataGridView.TreeGridView)
        Dim hidden As New List(Of AdvancedDataGridView.TreeGridNode)
        For Each row As DataGridViewRow In grid.Rows
            If Not row.Visible Then
                row.Selected = False
                Dim node As AdvancedDataGridView.TreeGridNode = grid.GetNodeForRow(row)
                If node IsNot Nothing Then hidden.Add(node)
            End If
        Next
        For Each node As AdvancedDataGridView.TreeGridNode In hidden
            If node.Parent Is Nothing Then
                grid.Nodes.Remove(node)
            Else
                node.Parent.Nodes.Remove(node)
            End If
        Next
    End Sub

End Module
End Namespace
