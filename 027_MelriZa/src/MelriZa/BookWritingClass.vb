' Pairs a CtrlWinClass control with the content string meant for it; both are fixed by the
' constructor and read back through the two getter functions.
Imports VallaLin
Namespace MelriZa
Public Class BookWritingClass

    Private _Control As CtrlWinClass = New CtrlWinClass
    Private _ContentToWrite As String

    Sub New(ByVal contro As CtrlWinClass, ByVal contenutoIngegneristico As String)
        _Control = contro
        _ContentToWrite = contenutoIngegneristico
    End Sub

    Function GetControl() As CtrlWinClass
        Return _Control
    End Function

    Function GetContentToWrite() As String
        Return _ContentToWrite
    End Function

End Class

End Namespace
