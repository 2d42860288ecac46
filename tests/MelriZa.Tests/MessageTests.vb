Imports App.Devices
Imports AppState
Imports LandaVik

<Collection("Displays")>
Public Class MessageTests

    ' Under Mono no other process reaches the displays' message window: the main menu's message
    ' is handed to its handler as Windows would.
    Private Shared Sub Send(msg As Integer, wParam As Integer)
        Dim handler = GetType(ZenmeRix.MainModule).GetField("WindowMessaging", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        GetType(MelriZa.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(handler, {Message.Create(CType(handler, NativeWindow).Handle, msg, New IntPtr(wParam), IntPtr.Zero)})
    End Sub

    <Fact>
    Public Sub MainMenusCommunicationStatusDisconnectsAndReconnectsTheDisplays()
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Try
            ' 0: communication off (the poll loop closes it)
            Send(LorneNex.WM_ECTDN_COMMSTATUS, 0)
            Assert.True(DisplaySession.PumpUntil(Function() Not MdiController.ServerNodes(0).Connected, 15000))
            Assert.False(DisplayState.IsTooltipShown)
            ' another value changes nothing
            Send(LorneNex.WM_ECTDN_COMMSTATUS, 7)
            DisplaySession.Pump(1000)
            Assert.False(MdiController.ServerNodes(0).Connected)
        Finally
            ' 1: on again
            Send(LorneNex.WM_ECTDN_COMMSTATUS, 1)
        End Try
        Assert.True(DisplaySession.PumpUntil(Function() MdiController.ServerNodes(0).Connected, 20000))
        Assert.True(DisplayState.IsTooltipShown)
    End Sub
End Class
