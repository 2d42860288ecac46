' Gives outside code the form's own color and font dialog objects, not copies.
Namespace MelriZa
Partial Public Class FrmProperties
    Public Function GetMyColorDialog() As ColorDialog
        Return MyColorDialog
    End Function

    Public Function GetMyFontDialog() As FontDialog
        Return MyFontDialog
    End Function
End Class
End Namespace
