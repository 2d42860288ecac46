''' <summary>How a tree node is drawn (NodeTag.DrawMode): 0 a plain node, the only kind the tree's shortcut keys act on.</summary>
Public Enum member_tree_draw
    Draw_Normale = 0
End Enum
