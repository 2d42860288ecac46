Namespace DisplayControl
    Partial Module DisplayWindowManager
        ''' <summary>
        ''' The key of a command's shortcut as shown after its caption: shortcut n (1 to 9) is the
        ''' digit key n, as the window's key handling reads it.
        ''' </summary>
        Public Function GetShortcutKeyString(ByVal shortcutIndex As Integer) As String
            Return shortcutIndex.ToString()
        End Function
    End Module
End Namespace
