' Builds a three-group tree by hand, prunes it, and then searches it for objects by code. The
' group that holds an object is kept and the empty group is removed. The search finds the object
' by its code but does not return a group that has the same code.
Imports CalibrationTreeView

''' <summary>The calibration window's tree of groups and objects (CalibrationGridModule.PruneNodes, FindLeafNodeByCode).</summary>
Public Class TreeTests

    Private Shared Function NewNode(kind As CalibrationTreeBuilder.NodeKind, code As Integer) As DevComponents.AdvTree.Node
        ' The tag in DataKey carries the node's kind and code; ChildIndex is the code the search
        ' matches.
        Dim tag As New CalibrationTreeBuilder.NodeTag With {.Kind = kind, .ChildIndex = code}
        Return New DevComponents.AdvTree.Node With {.DataKey = tag}
    End Function

    <Fact>
    Public Sub GroupsWithoutObjectsArePrunedAndObjectsAreFound()
        Dim root = NewNode(CalibrationTreeBuilder.NodeKind.GRUPPO, 0)
        Dim engine = NewNode(CalibrationTreeBuilder.NodeKind.GRUPPO, 1)
        Dim empty = NewNode(CalibrationTreeBuilder.NodeKind.GRUPPO, 2)
        engine.Nodes.Add(NewNode(CalibrationTreeBuilder.NodeKind.OGGETTO, 7))
        root.Nodes.Add(engine)
        root.Nodes.Add(empty)

        Dim visible As Boolean
        CalibrationGrid2.CalibrationGridModule.PruneNodes(0, root, visible)

        Assert.True(visible)
        Assert.Equal({engine}, root.Nodes.Cast(Of DevComponents.AdvTree.Node)().ToArray())
        Assert.Same(engine.Nodes(0), CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, root, 7))
        ' Code 1 belongs to the engine group, not to a leaf, so the search returns Nothing.
        Assert.Null(CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, root, 1))
    End Sub
End Class
