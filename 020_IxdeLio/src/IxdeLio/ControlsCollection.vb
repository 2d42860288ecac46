Namespace IxdeLio
''' <summary>
''' A control and every control inside it, at any depth.
''' </summary>
Public Class ControlsCollection
    Public ReadOnly Controls As New List(Of Control)

    Public Sub New(ByVal root As Control)
        Add(root)
    End Sub

    Private Sub Add(ByVal parent As Control)
        For Each child As Control In parent.Controls
            Controls.Add(child)
            Add(child)
        Next
    End Sub
End Class
End Namespace
