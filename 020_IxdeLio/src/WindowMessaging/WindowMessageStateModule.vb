' Module-level state shared by message handling. ClsWindowMessaging sets the window-state and
' close flags here, and GetWindowCaption supplies the fixed caption given to its hidden window.
Imports ECTDbClassLibrary
Imports ValnoTix
Imports TALDARIO
Imports DevComponents.AdvTree

Namespace WindowMessaging
Module WindowMessageStateModule

    Public _windowMessageHandled As Boolean
    Public _windowMessageCode As Short
    Public _windowStateChanged As Boolean
    Public _windowStateValue As Short
    Public _closeHandled As Boolean
    Public _messageTimer As Int32
    Public _lastMessageId As Int32
    Public _closeRequested As Boolean
    Public _lastMessageText As String

    Public Function GetWindowCaption() As String
        Return "TELLARODN_DEVICEEDITOR2_MSG_MANAGER"
    End Function


End Module
End Namespace
