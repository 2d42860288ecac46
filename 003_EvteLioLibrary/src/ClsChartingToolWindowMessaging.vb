Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports System.Windows.Forms

''' <summary>
''' Receives its messages through a window that is never shown; each recognised message raises one
''' event and then still gets default processing.
''' </summary>
Public Class ClsChartingToolWindowMessaging

    Inherits NativeWindow
    Implements IDisposable

    Public Event NotifyRequest(ByVal flag As Integer)
    Public Event ChangeLanguageRequest(ByVal languageCode As Integer)
    Public Event ChangeWindowState(ByVal windowState As Integer)
    Public Event QuitAsSoonAsPossible()
    Public Event SetCeilingValue(ByVal ceiling_value As Integer)
    Public Event SetTopValue(ByVal top_value As Integer)
    Public Event SetLeftValue(ByVal left_value As Integer)
    Public Event SetHeightValue(ByVal height_value As Integer)
    Public Event SetWidthValue(ByVal width_value As Integer)

    ' Create several events. Because we're intercepting
    ' messages at a low level in the stream we can send
    ' messages from our applications to each other
    ' using SendMessage.

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' Handlers run synchronously on the thread that owns the window, so a SendMessage caller
        ' waits until they return.
        Select Case m.Msg
            Case 536
                ' Do nothing.

            Case WM_ECTDN_NOTIFY_REQUEST
                ' The flag is always 1; wParam and lParam of this message are ignored.
                RaiseEvent NotifyRequest(1)

            Case WM_ECTDN_LANGUAGE
                ' wParam has the language's type
                RaiseEvent ChangeLanguageRequest(m.WParam.ToInt32)

            Case WM_ECTDN_WINDOWSTATE
                ' wParam has the state of the window
                RaiseEvent ChangeWindowState(m.WParam.ToInt32)

            Case WM_ECTDN_CLOSE
                RaiseEvent QuitAsSoonAsPossible()

            Case WM_ECTDN_CEILING
                RaiseEvent SetCeilingValue(m.WParam.ToInt32)

            Case WM_ECTDN_ALIGN_TOP
                RaiseEvent SetTopValue(m.WParam.ToInt32)

            Case WM_ECTDN_ALIGN_LEFT
                RaiseEvent SetLeftValue(m.WParam.ToInt32)

            Case WM_ECTDN_ALIGN_HEIGHT
                RaiseEvent SetHeightValue(m.WParam.ToInt32)

            Case WM_ECTDN_ALIGN_WIDTH
                RaiseEvent SetWidthValue(m.WParam.ToInt32)

        End Select

        ' Runs for every message, handled or not, after any event handlers have returned.
        MyBase.WndProc(m)

    End Sub

    Public Function GetLoWord(ByVal l As Long) As Integer
        Dim LoWord As Integer

        LoWord = l And &HFFFF&
        Return LoWord
    End Function

    ' Returns the HiWord number out of Long LParam
    Public Function GetHiWord(ByVal l As Long) As Integer
        Dim HiWord As Integer
        HiWord = (l >> 16) And &HFFFF&
        Return HiWord
    End Function

    Public Sub New(ByVal MyTitle As String)
        ' Assign a handle to this window.
        Dim params As CreateParams = New CreateParams

        params.Caption = MyTitle

        ' Runs before CreateHandle, so before this window can receive any message.
        Register_WM_ECTDN_x()


        CreateHandle(params)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After DestroyHandle the handle reads as zero, so a second Dispose does nothing.
        If Not Handle.Equals(IntPtr.Zero) Then
            Try
                DestroyHandle()
            Catch ex As InvalidCastException
                ' Mono's X11 driver cannot destroy a window that belongs to no control: there the
                ' handle is only released.
                ReleaseHandle()
            End Try
        End If
    End Sub

End Class
