' Finds the companion tool windows by their fixed titles and drives them with custom window
' messages: notify requests, close requests and window-state changes, plus a check for whether any
' tool is still open. Each method follows the same pattern of title lookup, nonzero-handle test
' and SuperSendMessage call, so a tool that is not running is simply skipped.
' CloseToolWindowsWithPrompt is the broad shutdown: it kills the ECU_Logger process once the
' startup check is done, sends close requests to every tool and asks the user before closing
' charting windows. CloseCalibrationWindows closes a smaller fixed set.
Imports GallaNor
Imports GallaNor.MessageModule
Imports GallaNor.ProcessAndWindowModule
Imports LandaVik.LorneNex

Namespace ToolWindowManagement
Module ToolWindowController
    Public ShowEcuLoggerWarning As Boolean
    Public IsMainMenuOpen As Boolean
    Public CalibrationWindowState As Integer
    Public IsToolLaunchPending As Boolean
    Public ToolStartDelay As Integer
    Public MaxWaitSeconds As Integer
    Public ToolWindowIndex As Integer
    Public ProgrammerWindowState As Integer
    Public IsLayoutRefreshRequested As Boolean
    Public ToolPollInterval As Integer
    Public CloseTimeoutMs As Integer
    Public IsCloseRequested As Boolean
    Public LastWindowStateCode As Short
    Public LastToolStatusText As String

    ''' <summary>
    ''' Sends WM_ECTDN_NOTIFY_REQUEST with zero parameters to the calibration, display, device-list,
    ''' programmer and charting windows; the device editor, ASAP3 and oscilloscope windows are not
    ''' included. Each lookup yields a single handle, so if several windows share a title only one
    ''' of them gets the message.
    ''' </summary>
    Public Sub SendNotifyRequestToAll()

        Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_NOTIFY_REQUEST, 0, 0)
        End If
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_NOTIFY_REQUEST, 0, 0)
        End If
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_NOTIFY_REQUEST, 0, 0)
        End If
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_NOTIFY_REQUEST, 0, 0)
        End If
        pCalibration = GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_NOTIFY_REQUEST, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Fixed title that follows the same naming scheme as the tool message managers looked up
    ''' elsewhere in this module.
    ''' </summary>
    Public Function GetMainMenuWindowName() As String
        Return "TELLARODN_MAINMENU_MSG_MANAGER"
    End Function


    ''' <summary>
    ''' Returns True at the first tool window found, so the order of checks only affects how many
    ''' lookups run. Six titles are checked: calibration, display, device list, programmer, charting
    ''' and oscilloscope. Device editor and ASAP3 windows are not checked, so on their own they
    ''' never make this True.
    ''' </summary>
    Public Function IsAnyToolRunning() As Boolean

        ' Checking even the Calibration Module 
        Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            Return True
        End If

        ' Checking even the Display Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            Return True
        End If


        ' Checking even the DeviceList Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            Return True
        End If

        ' Checking even the Programmer Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            Return True
        End If

        ' Checking even the Charting Tool Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")
        If pCalibration.ToInt32 Then
            Return True
        End If

        ' Checking even the Oscilloscope Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "ECT Oscilloscope")
        If pCalibration.ToInt32 Then
            Return True
        End If


        ' ECU_Logger counts only after the startup check has finished; before that, a running
        ' logger is ignored here.
        If EcuMainMenuApp.MainMenuStartup.IsStartupCheckDone Then
            If ProcessDefinedByWindowNameExists("ECU_Logger") Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Closes every known tool: ECU_Logger is killed outright once the startup check is done, and
    ''' the rest are sent WM_ECTDN_CLOSE. The form e is passed to the confirmation box shown before
    ''' charting windows are closed.
    ''' </summary>
    Public Sub CloseToolWindowsWithPrompt(ByVal e As Windows.Forms.Form)
        Dim pCalibration As System.IntPtr
        Dim lCalibration As List(Of System.IntPtr)
        Dim pCal As System.IntPtr
        If EcuMainMenuApp.MainMenuStartup.IsStartupCheckDone Then
            If ProcessDefinedByWindowNameExists("ECU_Logger") Then
                KillProcessByWindowName("ECU_Logger")
            End If
        End If

        ' Closing the Calibration Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If
        ' Closing the Display Module
        lCalibration = GetWindowHandlesFromWindowName("TELLARODN_DISPLAY_MSG_MANAGER")
        For Each pCal In lCalibration
            SuperSendMessage(pCal, WM_ECTDN_CLOSE, 0, 0)
        Next

        ' Closing the DeviceEditor Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICEEDITOR2_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        ' Closing the DeviceList Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        ' Closing the Programmer Module 
        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        ' Closing the Oscilloscope Module 
        Do
            pCalibration = FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
            If pCalibration.ToInt32 Then
                SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
            End If
        Loop While pCalibration.ToInt32()

        ' Closing the Charting Tool Module 
        pCalibration = FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
        ' The prompt appears only if at least one charting window exists; if none is found,
        ' nothing is asked.
        If pCalibration.ToInt32 Then
            Dim r As MsgBoxResult
            ' YesNo combined with DefaultButton2 makes No the default answer, so pressing Enter
            ' keeps the charting windows open.
            r = EcuMainMenuApp.MainMenuStartup.ShowMessageBoxWithTitle(e, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 20, Nothing)
            ' Ok is accepted alongside Yes; any other answer leaves the charting windows running.
            If r = MsgBoxResult.Ok Or r = MsgBoxResult.Yes Then
                ' Same repeat-until-zero loop as for the oscilloscope, closing each charting
                ' window in turn.
                Do
                    pCalibration = FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
                    If pCalibration.ToInt32 Then
                        SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
                    End If
                Loop While pCalibration.ToInt32()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends WM_ECTDN_CLOSE only to the calibration, display, programmer and ASAP3 windows, one
    ''' window per title. It does not kill ECU_Logger or ask the user, and the device list, device
    ''' editor, oscilloscope and charting windows stay open.
    ''' </summary>
    Public Sub CloseCalibrationWindows()

        Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

        pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
        If pCalibration.ToInt32 Then
            SuperSendMessage(pCalibration, WM_ECTDN_CLOSE, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Maps a numeric showClass to one tool window and sends it WM_ECTDN_WINDOWSTATE with shState
    ''' as wParam. The codes are 2 calibration, 3 display, 4 device list, 5 device editor, 6
    ''' programmer, 8 charting and 9 ASAP3. For example, SetToolWindowState(4, 1) sends wParam 1 to
    ''' the device-list manager. Any other code, such as 1 or 7, matches no Case and sends nothing.
    ''' </summary>
    Public Sub SetToolWindowState(ByVal showClass As Integer, ByVal shState As Short)

        Dim pCalibration As System.IntPtr
        Select Case showClass
            Case 2
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 3
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 9
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 5
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICEEDITOR2_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 4
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 6
                pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
            Case 8
                pCalibration = GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")
                If pCalibration.ToInt32 Then
                    SuperSendMessage(pCalibration, WM_ECTDN_WINDOWSTATE, shState, 0)
                End If
        End Select

    End Sub

End Module
End Namespace
