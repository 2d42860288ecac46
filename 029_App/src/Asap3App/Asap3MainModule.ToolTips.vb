Namespace Asap3App
Partial Module Asap3MainModule

    ''' <summary>
    ''' Sets the tool tip of a tool-bar item; ampersands (menu mnemonics) are left out.
    ''' </summary>
    Public Sub SetToolTipText(ByVal item As DevComponents.DotNetBar.ButtonItem, ByVal text As String)
        item.Tooltip = Replace(text, "&", "")
    End Sub

End Module
End Namespace
