Imports System.Reflection
Imports WindowMessaging

' The main menu's window messages (WM_ECTDN_WINDOWSTATE, WM_ECTDN_CLOSE) to the editor's hidden
' message window, which records them for the open forms.
<Collection("Device editor")>
Public Class WindowMessagesTests

    Private Shared Sub Send(window As IxdeLio.ClsWindowMessaging, msg As Integer, wParam As Integer)
        Dim m = Message.Create(window.Handle, msg, New IntPtr(wParam), IntPtr.Zero)
        GetType(IxdeLio.ClsWindowMessaging).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(window, {m})
    End Sub

    <Fact>
    Public Sub WindowStateAndCloseAreRecordedAndAnOpenDialogCloses()
        ' the ids the start registers
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        Dim window As New IxdeLio.ClsWindowMessaging
        Try
            Assert.Equal("TELLARODN_DEVICEEDITOR2_MSG_MANAGER", WindowMessageStateModule.GetWindowCaption())
            WindowMessageStateModule._windowStateChanged = False
            Send(window, LandaVik.LorneNex.WM_ECTDN_WINDOWSTATE, 2)
            Assert.True(WindowMessageStateModule._windowStateChanged)
            Assert.Equal(2S, WindowMessageStateModule._windowStateValue)
            ' another message leaves the state alone
            Send(window, LandaVik.LorneNex.WM_ECTDN_WINDOWSTATE + 1000, 0)
            Assert.False(WindowMessageStateModule._closeRequested)
            ' the close request ends a dialog the editor has open (the bits of a 29-bit id)
            Using bits As New IxdeLio.FrmBits(&H3FFFF, &H7E0)
                DialogDriver.WhenShown(Function(c) c.FindForm() Is bits, Sub(c) Send(window, LandaVik.LorneNex.WM_ECTDN_CLOSE, 0))
                Assert.Equal(DialogResult.Cancel, bits.ShowDialog())
            End Using
            Assert.True(WindowMessageStateModule._closeRequested)
        Finally
            WindowMessageStateModule._closeRequested = False
            window.Dispose()
        End Try
    End Sub
End Class
