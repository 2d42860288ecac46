' Checks that each registered message reaching the charting-tool window's WndProc raises its
' event, by calling the protected WndProc from a derived class. Events are recorded in order, so
' the final assert also shows that an unregistered message raises none.
Imports System.Windows.Forms
Imports EvteLioLibrary

Public Class WindowMessageTests

    ' The receiver's WndProc, reached the way Windows would call it.
    Private Class Receiver
        Inherits ClsChartingToolWindowMessaging
        Sub New()
            MyBase.New("ECT Charting Tool test")
        End Sub
        Sub Deliver(msg As Integer, wParam As Integer)
            ' The message is built for the receiver's own handle, with wParam as its argument and
            ' lParam zero.
            Dim m = Message.Create(Handle, msg, New IntPtr(wParam), IntPtr.Zero)
            WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub ChartingToolMessagesRaiseTheirEvents()
        Dim seen As New List(Of String)
        Using r As New Receiver()
            AddHandler r.ChangeLanguageRequest, Sub(code) seen.Add("language " & code)
            AddHandler r.ChangeWindowState, Sub(state) seen.Add("state " & state)
            AddHandler r.QuitAsSoonAsPossible, Sub() seen.Add("quit")
            AddHandler r.SetTopValue, Sub(v) seen.Add("top " & v)
            AddHandler r.NotifyRequest, Sub(flag) seen.Add("notify " & flag)
            ' the ids are those every ECT program registers under the same names
            Assert.NotEqual(LandaVik.LorneNex.WM_ECTDN_LANGUAGE, LandaVik.LorneNex.WM_ECTDN_CLOSE)
            r.Deliver(LandaVik.LorneNex.WM_ECTDN_LANGUAGE, 2)
            r.Deliver(LandaVik.LorneNex.WM_ECTDN_WINDOWSTATE, 1)
            r.Deliver(LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, 120)
            r.Deliver(LandaVik.LorneNex.WM_ECTDN_NOTIFY_REQUEST, 0)
            r.Deliver(LandaVik.LorneNex.WM_ECTDN_CLOSE, 0)
            r.Deliver(&H400, 5) ' a message of nobody's
        End Using
        ' Notify comes through as 1 although wParam was 0, and &H400 adds nothing.
        Assert.Equal({"language 2", "state 1", "top 120", "notify 1", "quit"}, seen)
    End Sub

End Class
