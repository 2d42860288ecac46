' Lets outside code change this PictureBox's control styles and applies each change immediately.
Namespace MelriZa
Public Class MyPictureBox
    Inherits PictureBox
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub SetStyle(flag As ControlStyles, value As Boolean)
        MyBase.SetStyle(flag, value)
        ' Pushes the new style bits onto the existing window.
        UpdateStyles()
    End Sub

End Class
End Namespace
