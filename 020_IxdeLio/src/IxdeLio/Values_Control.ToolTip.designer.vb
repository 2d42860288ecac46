Namespace IxdeLio
Partial Class Values_Control
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
