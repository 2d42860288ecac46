' Creates a hidden native window and turns the window messages it receives into writes on shared
' flags and values that other code reads later. Power-broadcast messages save IsTooltipShown
' before a suspend and check it again on resume. WM_COPYDATA payloads are copied out of the
' sender's memory and decoded into CalibrationData. Most application messages only raise a flag or
' copy WParam into a value. The save-workspace message exports the workspace and then tells
' another window, found by name, that the save is done.
Imports TalvaLor
Imports GallaNor
Imports LandaVik
Imports StreamCopy
Imports AppState
Imports App.Devices
Imports CalibrationOptions
Imports DisplayWorkspace
Imports MelriZa.Licensing
Imports CalibrationNotifications

Namespace MelriZa
''' <summary>
''' Inheriting NativeWindow lets the class own a window handle and override WndProc without any
''' visible form.
''' </summary>
Public Class ClsWindowMessaging
    Inherits NativeWindow

    Private Const WM_POWERBROADCAST As Integer = &H218
    Private Const WM_COPYDATA As Integer = &H4A
    ''' <summary>
    ''' The PBT_ codes arrive in WParam of WM_POWERBROADCAST and tell apart query, suspend and
    ''' resume events.
    ''' </summary>
    Private Const PBT_APMQUERYSUSPEND As Integer = 0
    Private Const PBT_APMQUERYSTANDBY As Integer = 1
    Private Const PBT_APMSUSPEND As Integer = 4
    Private Const PBT_APMSTANDBY As Integer = 5
    Private Const PBT_APMRESUMESUSPEND As Integer = 7
    Private Const PBT_APMRESUMESTANDBY As Integer = 8

    ''' <summary>
    ''' Holds the IsTooltipShown value taken at suspend time so it can be checked on resume; it
    ''' starts False, so a resume with no earlier suspend message changes nothing.
    ''' </summary>
    Private bAlarmSoundRepeat As Boolean

    '''<summary> 
    ''' Handles the custom window messages and sets the related flags. 
    ''' </summary> 
    '''<param name="m">The Windows Message</param> 
    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Each branch handles one message id; the LorneNex constants are application-defined ids,
        ' and ids not listed here go straight to the base handler.
        Select Case m.Msg
            Case WM_POWERBROADCAST
                ' Any of the four query or suspend codes takes a new snapshot, so the last
                ' suspend-side message before sleeping decides what happens on resume.
                If m.WParam.ToInt32() = PBT_APMQUERYSUSPEND OrElse m.WParam.ToInt32() = PBT_APMQUERYSTANDBY OrElse m.WParam.ToInt32() = PBT_APMSUSPEND OrElse m.WParam.ToInt32() = PBT_APMSTANDBY Then
                    bAlarmSoundRepeat = IsTooltipShown
                End If

                ' Both resume codes act alike: only when the snapshot was True does PrintMode
                ' become Standby and the communication line get disabled.
                If m.WParam.ToInt32() = PBT_APMRESUMESTANDBY OrElse m.WParam.ToInt32() = PBT_APMRESUMESUSPEND Then
                    If bAlarmSoundRepeat = True Then
                        PrintMode = COMMSTATUS.Standby
                        MdiForm.CommunicationLineEnabled = False
                    End If
                End If

            Case LorneNex.WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY
                IsRefreshing = True

            ' WParam becomes Category and LParam becomes DeviceIndex, and both are set before
            ' Pending is raised; Message is reset to an empty string on each request.
            Case LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD
                SendPointsRequest.Category = m.WParam.ToInt32
                SendPointsRequest.DeviceIndex = m.LParam.ToInt32
                SendPointsRequest.Pending = True
                SendPointsRequest.Message = ""

            Case LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD
                SendTargetsRequest.Category = m.WParam.ToInt32
                SendTargetsRequest.DeviceIndex = m.LParam.ToInt32

                SendTargetsRequest.Pending = True
                SendTargetsRequest.Message = ""

            Case LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION
                ' A message whose WParam equals gMainDeviceSuspendListenerhwnd() is ignored, and
                ' only LParam = 1 changes IsTopMost; any other LParam leaves it as it was.
                If m.WParam.ToInt32 <> gMainDeviceSuspendListenerhwnd() Then
                    If m.LParam.ToInt32 = 1 Then
                        IsTopMost = True
                    End If
                End If

            Case LorneNex.WM_ECTDN_RESUMECOMMUNICATION
                If m.WParam.ToInt32 <> gMainDeviceSuspendListenerhwnd() Then
                    If m.LParam.ToInt32 = 1 Then
                        IsTopMost = False
                    End If
                End If

            ' WParam 1 maps to Connected and 0 to DisConnected; any other value changes nothing,
            ' and both handled cases disable the communication line.
            Case LorneNex.WM_ECTDN_COMMSTATUS
                If m.WParam.ToInt32 = 1 Then
                    PrintMode = COMMSTATUS.Connected
                    MdiForm.CommunicationLineEnabled = False
                ElseIf m.WParam.ToInt32 = 0 Then
                    PrintMode = COMMSTATUS.DisConnected
                    MdiForm.CommunicationLineEnabled = False
                End If

            Case LorneNex.WM_ECTDN_LANGUAGE
                IsTransparent = True
                ' CShort throws an OverflowException when WParam lies outside -32768 to 32767; for
                ' example, 40000 fails here after IsTransparent has already been set.
                BorderWidth = CShort(m.WParam.ToInt32)

                'lParam non 0 tutti , boolean 
                'wparam indicate the language to assign

            Case LorneNex.WM_ECTDN_WINDOWSTATE
                IsSnapToGrid = True
                RequestedWindowState = CShort(m.WParam.ToInt32)

            Case WM_COPYDATA
                ' WParam picks the payload kind: 1001 and 1301 are decoded, and any other value is
                ' ignored.
                Select Case m.WParam.ToInt32()
                    Case 1001
                        Dim data1 As New GallaNor.MessageModule.COPYDATASTRUCT
                        ' LParam points to a COPYDATASTRUCT in memory owned by the sender, which
                        ' stays valid only while this message is being handled, so the bytes are
                        ' copied into a managed array before returning.
                        data1 = CType(Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, data1.GetType), GallaNor.MessageModule.COPYDATASTRUCT)
                        ' When cbData is 0, decoding is skipped but the flag below is still
                        ' raised.
                        If data1.cbData > 0 Then
                            ' An upper bound of cbData - 1 gives exactly cbData elements; a
                            ' 12-byte payload fills indexes 0 to 11.
                            Dim byteArr(data1.cbData - 1) As Byte
                            'copy to managed byte array
                            Runtime.InteropServices.Marshal.Copy(data1.lpData, byteArr, 0, data1.cbData)
                            'now convert to the structure
                            CalibrationData.FromByteArray(byteArr)
                        End If

                        IsCalibrating = True

                    ' Decoded the same way as 1001, but raises IsOverlay instead of IsCalibrating.
                    Case 1301
                        Dim data1 As New GallaNor.MessageModule.COPYDATASTRUCT
                        data1 = CType(Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, data1.GetType), GallaNor.MessageModule.COPYDATASTRUCT)
                        If data1.cbData > 0 Then
                            Dim byteArr(data1.cbData - 1) As Byte
                            'copy to managed byte array
                            Runtime.InteropServices.Marshal.Copy(data1.lpData, byteArr, 0, data1.cbData)
                            'now convert to the structure
                            CalibrationData.FromByteArray(byteArr)
                        End If

                        IsOverlay = True

                End Select


            Case LorneNex.WM_ECTDN_RESET_DEVICE_LIST
                DeviceListChanged = True

            Case LorneNex.WM_ECTDN_RESET_MAIN_DEVICE
                IsRightToLeft = True

            Case LorneNex.WM_ECTDN_RELOAD_DEVICE
                DeviceRefreshRequested = True

            Case LorneNex.WM_ECTDN_CLOSE
                MdiForm.CloseMenuButton.Enabled = True

            Case LorneNex.WM_ECTDN_NOTIFY_REQUEST
                ZOrder = 1

            Case LorneNex.WM_ECTDN_CEILING
                IsMinimized = True
                SelectedRow = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_TOP
                IsSelectionActive = True
                SelectedColumn = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_LEFT
                IsDragging = True
                TargetLeft = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_HEIGHT
                IsHovered = True
                TargetHeight = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_ALIGN_WIDTH
                IsWidthAlignRequested = True
                KeyRepeatDelay = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_TARGET_SCREEN_SCALE
                DpiPercent = m.WParam.ToInt32

            Case LorneNex.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED
                IsFullScreen = True

            Case LorneNex.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED
                IsLayoutDirty = True

            Case LorneNex.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED
                EditorSettingsChanged = True

            Case LorneNex.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED
                CalibrationControlsChanged = True

            Case LorneNex.WM_ECTDN_SAVE_WORKSPACE
                ' The export runs first so the saved notice is sent only after the workspace has
                ' been written; if no window has that name the handle is 0 and no notice is sent.
                DisplayWorkspace.DisplayWorkspaceModule.ExportWorkspace()
                Dim hwnd As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
                If hwnd.ToInt32 <> 0 Then GallaNor.MessageModule.SuperSendMessage(hwnd, LorneNex.WM_ECTDN_WORKSPACE_SAVED, 0, 0)

        End Select

        ' Important to call base WndProc so that other messages.
        ' are handled properly by the system.
        MyBase.WndProc(m)


    End Sub 'WndProc 

    ''' <summary>
    ''' EnsureInitialized runs before the handle exists, so any setup it does is in place before the
    ''' first message reaches WndProc.
    ''' </summary>
    Public Sub New()
        RuntimeSupport.StartupHelper.EnsureInitialized()

        'crea una window comparabile con la finestra win32 tramite i messegge win32
        Dim cp As New CreateParams()
        cp.Caption = WindowMessageNotifier.DisplayMessageManagerName()
        ' After CreateHandle this object is attached to the new window and starts receiving
        ' messages sent to it under the caption set above.
        CreateHandle(cp)
    End Sub 'New 
End Class
End Namespace
