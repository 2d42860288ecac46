' A DataGridView that turns on double buffering when it is constructed.
Namespace MelriZa
Public Class DBDataGridView
    Inherits DataGridView

    Public Sub New()

        DoubleBuffered = True ' to avoid flickering 

    End Sub

End Class
End Namespace
