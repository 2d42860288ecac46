' Holds one CtrlWinClass instance, created in the constructor and exposed as a public field.
Imports DevComponents.DotNetBar
Imports VallaLin


Namespace MelriZa
Public Class UndoRedoClass
    Public CtrlWinCfg As CtrlWinClass

    Public Sub New()
        MyBase.New()
        CtrlWinCfg = New CtrlWinClass()
    End Sub


End Class
End Namespace
