' Marks tool strip items as highlighted or not by setting their back colour, and reads that state
' back by comparing the back colour with the two shared colour fields.
Namespace App.Highlight
Module HighlightHelper

	''' <summary>
	''' Both fields are public and can be reassigned, and the checks below compare against their
	''' current values, so changing one means items painted earlier no longer match.
	''' </summary>
	Public TransparentColor As System.Drawing.Color = System.Drawing.Color.Transparent
	Public HighlightColor As System.Drawing.Color = System.Drawing.Color.Moccasin

	Public Sub SetHighlight(ByRef item As System.Windows.Forms.ToolStripItem)
		item.BackColor = HighlightColor
	End Sub

	Public Sub ClearHighlight(ByRef item As System.Windows.Forms.ToolStripItem)
		item.BackColor = TransparentColor
	End Sub

	Public Function IsCleared(ByRef item As System.Windows.Forms.ToolStripItem) As Boolean
		If item.BackColor = TransparentColor Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' An item whose back colour matches neither field is reported as neither cleared nor
	''' highlighted.
	''' </summary>
	Public Function IsHighlighted(ByRef item As System.Windows.Forms.ToolStripItem) As Boolean
		If item.BackColor = HighlightColor Then
			Return True
		Else
			Return False
		End If
	End Function

End Module
End Namespace
