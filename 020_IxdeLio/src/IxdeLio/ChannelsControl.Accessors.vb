' Lets code in the same assembly read and replace the context menu and tooltip, each getter and
' setter pair sharing one stored field.
Namespace IxdeLio
Partial Class ChannelsControl

    Friend Function GetContextMenuStrip() As ContextMenuStrip
        Return _channelContextMenu
    End Function

    Friend Sub SetContextMenuStrip(value As ContextMenuStrip)
        _channelContextMenu = value
    End Sub

    Friend Function GetToolTip() As ToolTip
        Return _toolTip
    End Function

    Friend Sub SetToolTip(value As ToolTip)
        _toolTip = value
    End Sub
End Class
End Namespace
