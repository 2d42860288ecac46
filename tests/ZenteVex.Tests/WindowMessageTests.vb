Imports LandaVik

''' <summary>The main menu's window messages as the memory interface's message window takes them.</summary>
Public Class WindowMessageTests

    Private Class MessageWindow
        Inherits ZenteVex.ClsWindowMessaging
        Public Sub Receive(msg As Integer, wParam As Integer)
            WndProc(Message.Create(Handle, msg, New IntPtr(wParam), IntPtr.Zero))
        End Sub
    End Class

    <Fact>
    Public Sub AlignmentAndLanguageMessagesSetWhatTheTimerActsOn()
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        Dim w As New MessageWindow()
        Try
            w.Receive(LorneNex.WM_ECTDN_ALIGN_TOP, 40)
            Assert.True(MainMenuMessaging.MainMenuMessenger.IsTopAlignRequested)
            Assert.Equal(40, MainMenuMessaging.MainMenuMessenger.PendingMessageCount)

            w.Receive(LorneNex.WM_ECTDN_LANGUAGE, 1)
            Assert.True(MainMenuMessaging.MainMenuMessenger.IsReadOnlyMode)
            Assert.Equal(1S, MainMenuMessaging.MainMenuMessenger.SignalPriority)

            ' a message nobody registered changes nothing
            MainMenuMessaging.MainMenuMessenger.IsHidden = False
            w.Receive(&H7FFF, 0)
            Assert.False(MainMenuMessaging.MainMenuMessenger.IsHidden)
        Finally
            ' the requests are left unserved: the timer would act on them during a later test
            MainMenuMessaging.MainMenuMessenger.IsTopAlignRequested = False
            MainMenuMessaging.MainMenuMessenger.IsReadOnlyMode = False
            w.Dispose()
        End Try
    End Sub
End Class
