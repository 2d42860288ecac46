' Notifies other running tools that devices changed by sending a message to their windows, which
' are found by window title. Each sub pairs one window name with one message: reload requests go
' to the display, oscilloscope, calibration and programmer windows, and device-list resets go to
' the calibration and programmer windows. The subs share no state and can be called in any order.
Imports GallaNor
Imports LandaVik.LorneNex

Namespace ECTDbClassLibrary
Public Module ECTDeviceChangeNotification
    Public Sub ReloadRequest_To_Display()
        ' Any error from the lookup or the send is ignored, so a notification never raises to the
        ' caller.
        On Error Resume Next
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_DISPLAY_MSG_MANAGER")
        ' A zero handle means no window had that title, so a tool that is not running is skipped.
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RELOAD_DEVICE, 4, 1)
    End Sub

    Public Sub Reset_Device_List_Request_Calibration()
        On Error Resume Next
        ' This is the same window as ReloadRequest_To_Calibration; only the message differs.
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RESET_DEVICE_LIST, 4, 1)
    End Sub

    Public Sub Reset_Device_List_Request_Memory()
        On Error Resume Next
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RESET_DEVICE_LIST, 4, 1)
    End Sub

    Public Sub ReloadRequest_To_Oscilloscope()
        On Error Resume Next
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "ECT Oscilloscope")
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RELOAD_DEVICE, 4, 1)
    End Sub

    Public Sub ReloadRequest_To_Calibration()
        On Error Resume Next
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RELOAD_DEVICE, 4, 1)
    End Sub

    Public Sub ReloadRequest_To_Memory()
        On Error Resume Next
        Dim hWnd As IntPtr = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If hWnd <> 0 Then SuperSendMessage(hWnd, WM_ECTDN_RELOAD_DEVICE, 4, 1)
    End Sub

End Module
End Namespace
