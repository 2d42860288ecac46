Namespace DalmeTra
Partial Public Class CalibC

    ' The designer and the editor modules reach the window's parts under these names: the plain tool tip (name
    ' field, truncation mark, group box), the super tooltip of the tree and the 2D tool bar, the tree's two node
    ' connectors and the window's refresh timer.

    Public Sub SetToolTipComponent(ByVal value As ToolTip)
        ToolTip1 = value
    End Sub

    Public Function GetToolTipComponent() As ToolTip
        Return ToolTip1
    End Function

    Public Function GetToolTip() As ToolTip
        Return ToolTip1
    End Function

    Public Function GetNameToolTip() As ToolTip
        Return ToolTip1
    End Function

    Public ReadOnly Property EditorToolTip As ToolTip
        Get
            Return ToolTip1
        End Get
    End Property

    Public ReadOnly Property ToolTip_form As ToolTip
        Get
            Return ToolTip1
        End Get
    End Property

    Public Sub SetSuperTooltip2(ByVal value As DevComponents.DotNetBar.SuperTooltip)
        SuperTooltip = value
    End Sub

    Public Function GetSuperTooltip() As DevComponents.DotNetBar.SuperTooltip
        Return SuperTooltip
    End Function

    Public Sub SetPrimaryNodeConnector(ByVal value As DevComponents.Tree.NodeConnector)
        PrimaryNodeConnector = value
    End Sub

    Public Function GetPrimaryNodeConnector() As DevComponents.Tree.NodeConnector
        Return PrimaryNodeConnector
    End Function

    Public Sub SetSecondaryNodeConnector(ByVal value As DevComponents.Tree.NodeConnector)
        SecondaryNodeConnector = value
    End Sub

    Public Function GetSecondaryNodeConnector() As DevComponents.Tree.NodeConnector
        Return SecondaryNodeConnector
    End Function

    Public Sub SetRefreshTimer(ByVal value As System.Windows.Forms.Timer)
        RefreshTimer = value
    End Sub

    Public Function GetRefreshTimer() As System.Windows.Forms.Timer
        Return RefreshTimer
    End Function

    ' The status bar's device counts as present while its communication object reaches the interface's server.
    Private Function EnrollCurrentDeviceIsOnline(ByVal windowIndex As Integer) As Boolean
        Dim comm As VallaLin.SyneBex = App.State.ApplicationState.Calibrations(windowIndex).ECTCommObj
        Return comm IsNot Nothing AndAlso comm.SCO_IlClientEstConnessoAlServer()
    End Function

End Class
End Namespace
