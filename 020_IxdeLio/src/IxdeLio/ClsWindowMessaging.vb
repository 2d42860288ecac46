' A hidden native window, titled with GetWindowCaption, turns two registered messages into shared
' flags. A window-state message sets _windowStateChanged and stores WParam in _windowStateValue,
' and a close message sets _closeRequested.
Imports LandaVik
Imports WindowMessaging


Namespace IxdeLio


Public Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try

            Select Case (m.Msg)
                Case (LandaVik.LorneNex.WM_ECTDN_WINDOWSTATE)
                    _windowStateChanged = True
                    _windowStateValue = m.WParam.ToInt32

                Case (LandaVik.LorneNex.WM_ECTDN_CLOSE)
                    _closeRequested = True
                Case Else
            End Select
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
        End Try
        ' This call is outside the Try, so every message still gets default processing, even one
        ' whose handling threw.
        MyBase.WndProc(m)
    End Sub

    Public Sub New()
        ' Create the handle for the window.
        Dim cp As New CreateParams()
        cp.Caption = GetWindowCaption()
        Me.CreateHandle(cp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' DestroyHandle leaves Handle at zero, so a second Dispose does nothing.
        If Not Me.Handle.Equals(IntPtr.Zero) Then
            Try
                Me.DestroyHandle()
            Catch ex As InvalidCastException
                ' Mono's X11 driver cannot destroy a window that belongs to no control: there the
                ' handle is only released.
                Me.ReleaseHandle()
            End Try
        End If
    End Sub

End Class

End Namespace
