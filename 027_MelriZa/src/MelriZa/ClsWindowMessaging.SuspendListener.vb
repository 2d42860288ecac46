Namespace MelriZa
Partial Public Class ClsWindowMessaging
    ''' <summary>
    ''' The sender id (wParam) of a suspend or resume request the displays sent themselves; such a
    ''' request does not change the window's top-most state.
    ''' </summary>
    Private Shared Function gMainDeviceSuspendListenerhwnd() As Integer
        Return LandaVik.LorneNex.APP_IDs.ECT_DISPLAY
    End Function
End Class
End Namespace
