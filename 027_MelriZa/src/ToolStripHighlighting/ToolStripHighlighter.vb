' Extension methods mark a ToolStripButton as highlighted by setting its BackColor to
' MoccasinColor, unmark it by setting TransparentColor, and test for those two colors. Other
' ToolStripItem kinds are never recolored and always report as not highlighted.
Imports GallaNor

Namespace ToolStripHighlighting
Module ToolStripHighlighter
    ''' <summary>
    ''' These public colors set what ApplyHighlight and RemoveHighlight assign and what the tests
    ''' compare against. Changing one at runtime changes how buttons that are already colored are
    ''' reported.
    ''' </summary>
    Public TransparentColor As Drawing.Color = System.Drawing.Color.Transparent
    Public MoccasinColor As Drawing.Color = System.Drawing.Color.Moccasin

    <System.Runtime.CompilerServices.Extension()> Public Sub ApplyHighlight(ByRef b As System.Windows.Forms.ToolStripItem)
        If TypeOf b Is ToolStripButton Then
            b.BackColor = MoccasinColor
        End If
    End Sub
    <System.Runtime.CompilerServices.Extension()> Public Sub RemoveHighlight(ByRef b As System.Windows.Forms.ToolStripItem)
        If TypeOf b Is ToolStripButton Then
            b.BackColor = TransparentColor
        End If
    End Sub

    ''' <summary>
    ''' A button with any third BackColor returns False here and also from IsHighlighted.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function IsNotHighlighted(ByRef b As System.Windows.Forms.ToolStripItem) As Boolean

        If TypeOf b Is ToolStripButton Then
            If b.BackColor = TransparentColor Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function IsHighlighted(ByRef b As System.Windows.Forms.ToolStripItem) As Boolean

        If TypeOf b Is ToolStripButton Then
            If b.BackColor = MoccasinColor Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
End Module
End Namespace
