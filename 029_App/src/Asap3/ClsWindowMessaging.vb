' Provides a double-buffered DataGridView and a hidden message-only window that receives system
' power notifications and the application's own window messages. The window turns each message
' into flags and values in Asap3MainModule that the rest of the program reads. It also saves the
' workspace on request and then notifies the main menu's message window.
Imports GallaNor
Imports LandaVik
Imports Asap3App

Namespace Asap3
''' <summary>
''' Turning on double buffering reduces flicker when the grid repaints.
''' </summary>
Public Class DBDataGridView
    Inherits DataGridView
    Public Sub New()
        MyBase.New()

        'double buffering
        MyBase.DoubleBuffered = True
    End Sub

End Class
''' <summary>
''' Creating an instance creates the window handle, and Dispose destroys or releases it.
''' </summary>
Public Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    ''' <summary>
    ''' Remembers whether the server was connected when suspend started, so the connection is
    ''' resumed only if it existed before.
    ''' </summary>
    Dim prvCommInEsecuzione As Boolean

    Protected Overrides Sub WndProc(ByRef m As Message)

        Select Case m.Msg
            Case 536 ' WM_POWERBROADCAST
                ' The wParam values 0, 1, 4 and 5 are the query and notification events for
                ' suspend and standby.
                If m.WParam.ToInt32 = 0 OrElse m.WParam.ToInt32 = 1 OrElse m.WParam.ToInt32 = 4 OrElse m.WParam.ToInt32 = 5 Then
                    prvCommInEsecuzione = Asap3MainModule.IsServerConnected
                End If

                ' The wParam values 7 and 8 are the resume events. A resume is requested only if
                ' the server was connected at suspend.
                If m.WParam.ToInt32 = 8 OrElse m.WParam.ToInt32 = 7 Then
                    If prvCommInEsecuzione Then
                        Asap3MainModule.IsResumeRequested = True
                    End If
                End If

            Case LorneNex.WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY

            Case LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD
                Asap3MainModule.IsFormReady = True

            Case (LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION)

            Case (LorneNex.WM_ECTDN_RESUMECOMMUNICATION)

            Case LorneNex.WM_ECTDN_COMMSTATUS
                ' wParam 1 sets ResumeAttempts to 1 and 0 sets it to 2; both values disable the
                ' communication line. Any other value changes nothing.
                If m.WParam.ToInt32 = 1 Then
                    Asap3MainModule.ResumeAttempts = 1
                    My.Forms.Asap3MainForm.CommunicationLineEnabled = False
                ElseIf m.WParam.ToInt32 = 0 Then
                    Asap3MainModule.ResumeAttempts = 2
                    My.Forms.Asap3MainForm.CommunicationLineEnabled = False
                End If

            Case (LorneNex.WM_ECTDN_LANGUAGE)

            ' Each of the following messages raises a flag and stores wParam in a matching
            ' setting.
            Case (LorneNex.WM_ECTDN_WINDOWSTATE)
                Asap3MainModule.IsVerbose = True
                Asap3MainModule.ProtocolVersion = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_CLOSE
                Asap3MainModule.IsMessagingActive = True

            Case LorneNex.WM_ECTDN_NOTIFY_REQUEST
                Asap3MainModule.MainMenuState = 1

            Case LorneNex.WM_ECTDN_CEILING
                Asap3MainModule.IsDeviceConnected = True
                Asap3MainModule.PendingSequenceNumber = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_TOP
                Asap3MainModule.IsTraceEnabled = True
                Asap3MainModule.RetryLimit = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_LEFT
                Asap3MainModule.IsReadOnlyMode = True
                Asap3MainModule.PollIntervalMs = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_HEIGHT
                Asap3MainModule.IsLoggingEnabled = True
                Asap3MainModule.TimeoutSeconds = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_WIDTH
                Asap3MainModule.IsAutoReconnect = True
                Asap3MainModule.MaxFrameSize = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_SAVE_WORKSPACE
                WorkspaceStore.SaveWorkspace()
                ' After saving, the main menu's message window is looked up by its name and told
                ' that the workspace was saved, but only if that window exists.
                Dim m1 As IntPtr = LandaVik.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
                If m1.ToInt32 <> 0 Then Call LandaVik.MessageModule.SuperSendMessage(m1, LorneNex.WM_ECTDN_WORKSPACE_SAVED, 0, 0)

            Case Else
        End Select

        ' Every message, handled or not, is passed on for default processing.
        MyBase.WndProc(m)
    End Sub

    Public Sub New()

        Dim cp As New CreateParams()
        ' Fill in the CreateParams details.
        cp.Caption = "SuperMessaging"

        ' Create the actual window
        Me.CreateHandle(cp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A handle of zero means there is no window left to destroy.
        If Me.Handle.Equals(IntPtr.Zero) = False Then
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
