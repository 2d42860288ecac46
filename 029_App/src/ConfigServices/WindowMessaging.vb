' Sends notifications to other application windows, each found by a fixed window name. Every
' notifier looks up the target window handle by name. Only when that handle is nonzero does it
' pass the handle, a message constant, a fixed wParam and an lParam to SuperSendMessage. Main menu
' notifiers forward the caller's value, while calibration notifiers send no caller data.
Option Strict On
Option Explicit On 

Imports GallaNor.MessageModule
Imports GallaNor.ProcessAndWindowModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports DevComponents.DotNetBar
Namespace ConfigServices
Module WindowMessaging
  Public LastMessageValue As Long
  Public LastWindowName As String

  ''' <summary>
  ''' Win32 PostMessage in its ANSI form, which queues the message and returns without waiting for
  ''' the target window to handle it.
  ''' </summary>
  Public Declare Ansi Function PostMessageA Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

  ''' <summary>
  ''' Returns the fixed window name of the ASAP3 message manager, in the same style as the names
  ''' looked up below.
  ''' </summary>
  Public Function GetAsap3ManagerName() As String

    GetAsap3ManagerName = "TELLARODN_ASAP3_MSG_MANAGER"

  End Function

  Public Sub NotifyMainMenu(ByVal e As Integer)
    Dim m As IntPtr
    ' Any error in the lookup or the send is skipped, so a missing or failing main menu window
    ' makes the call do nothing.
    On Error Resume Next
    m = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_MAINMENU_MSG_MANAGER")
    If m.ToInt32() <> 0 Then
      ' wParam is fixed at 9 for main menu messages, and e is passed through unchanged as lParam.
      SuperSendMessage(m, WM_ECTDN_NOTIFY, 9, e)
    End If
  End Sub
  Public Sub NotifyMainMenuWindowState(ByVal e As Integer)
    Dim m As IntPtr
    On Error Resume Next
    m = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_MAINMENU_MSG_MANAGER")
    If m.ToInt32() <> 0 Then
      SuperSendMessage(m, WM_ECTDN_NOTIFY_WINDOWSTATE, 9, e)
    End If
  End Sub
  Public Sub NotifyCalibrationGraphicParameterChanged()
    ' LowParam is never assigned, so lParam is always sent as zero, with wParam fixed at 3.
    Dim LowParam As Integer
    Try
      Dim CalibrationWindowHandle As IntPtr
      CalibrationWindowHandle = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
      If CalibrationWindowHandle.ToInt32() <> 0 Then
        SuperSendMessage(CalibrationWindowHandle, WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED, 3, LowParam)
      End If
    Catch ex As Exception
      ' Errors go to SuperDebugPrint and are not rethrown, so callers never see a failed
      ' notification.
      SuperDebugPrint(ex.Message)
    End Try
  End Sub
  Public Sub NotifyCalibrationBpVisibilityChanged()
    Dim LowParam As Integer
    Try
      Dim CalibrationWindowHandle As IntPtr
      CalibrationWindowHandle = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
      If CalibrationWindowHandle.ToInt32() <> 0 Then
        SuperSendMessage(CalibrationWindowHandle, WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, 3, LowParam)
      End If
    Catch ex As Exception
      SuperDebugPrint(ex.Message)
    End Try
  End Sub
  Public Sub NotifyCalibrationDynamicEditPointChanged()
    Dim LowParam As Integer
    Try
      Dim CalibrationWindowHandle As IntPtr
      CalibrationWindowHandle = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
      If CalibrationWindowHandle.ToInt32() <> 0 Then
        SuperSendMessage(CalibrationWindowHandle, WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, 3, LowParam)
      End If
    Catch ex As Exception
      SuperDebugPrint(ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' This follows the same lookup and send as the other calibration notifiers and differs only in
  ''' the message constant.
  ''' </summary>
  Public Sub NotifyCalibrationConfirmationsChanged()
    Dim LowParam As Integer
    Try
      Dim CalibrationWindowHandle As IntPtr
      CalibrationWindowHandle = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_CALIBRATION_MSG_MANAGER")
      If CalibrationWindowHandle.ToInt32() <> 0 Then
        SuperSendMessage(CalibrationWindowHandle, WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED, 3, LowParam)
      End If
    Catch ex As Exception
      SuperDebugPrint(ex.Message)
    End Try
  End Sub


End Module
End Namespace
