' Finds the main-menu message window by its fixed title and sends it notification messages. It
' also returns the programmer window's title and holds a block of public module-level flags and
' counters. Both notifiers look up the handle on every call, so they need no set-up first.
Option Explicit On
Namespace MainMenuMessaging
Module MainMenuMessenger

    Public Function GetProgrammerWindowName() As String

        ' Assigning to the function name sets its result, so every call returns this same constant
        ' title.
        GetProgrammerWindowName = "TELLARODN_PROGRAMMER_MSG_MANAGER"

    End Function
    Public IsSessionActive As Boolean

    Public IsInitialized As Boolean = False
    Public LastStatusCode As Integer
    Public IsBusy As Boolean
    Public PendingMessageCount As Integer
    Public IsConnected As Boolean
    Public MaxRetryLimit As Integer
    Public IsTimeoutExpired As Boolean
    Public ErrorLevel As Integer
    Public IsUpdatePending As Boolean
    Public SelectedPageIndex As Integer
    Public IsHidden As Boolean
    Public IsReadOnlyMode As Boolean
    Public SignalPriority As Short
    Public IsDirty As Boolean
    Public RetryDelay As Short
    Public ChannelId As Short
    Public IsSynced As Boolean
    Public ProtocolVersion As Short
    Public IsEnabledByUser As Boolean
    Public IsCancelRequested As Boolean
    Public IsTopAlignRequested As Boolean

    Public Sub NotifyMainMenu(ByVal lValue As Integer)
        ' Errors from the lookup or the send are ignored, so callers are not interrupted when the
        ' main menu is absent.
        On Error Resume Next
        Dim lWindowHandle As IntPtr
        lWindowHandle = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
        ' A zero handle is treated as no matching window, and then nothing is sent.
        If lWindowHandle.ToInt32 <> 0 Then
            GallaNor.MessageModule.SuperSendMessage(lWindowHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 6, lValue)
        End If
    End Sub
    Public Sub NotifyMainMenuWindowState(ByVal lValue As Integer)
        On Error Resume Next
        Dim lWindowHandle As IntPtr
        lWindowHandle = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
        If lWindowHandle.ToInt32 <> 0 Then
            ' Same path as NotifyMainMenu, differing only in the message constant, which lets the
            ' receiver tell window-state notices apart.
            GallaNor.MessageModule.SuperSendMessage(lWindowHandle, LandaVik.LorneNex.WM_ECTDN_NOTIFY_WINDOWSTATE, 6, lValue)
        End If
    End Sub

End Module
End Namespace
