Namespace MelriZa
Partial Public Class UserControlTabContainer
    ''' <summary>The manager of the page's document bars (the docked windows).</summary>
    Public Function GetBarManager() As DevComponents.DotNetBar.DotNetBarManager
        Return DotNetBarManager1
    End Function
End Class
End Namespace
