' Receives window messages on a window that the constructor creates, and turns each recognised
' message into shared state: flags, counters and PendingEditData on CalibrationBridge, plus a few
' MainForm controls enabled or disabled directly. Only the workspace-save request does work at
' once, exporting the workspace and then answering the main-menu window. New must run before any
' message can arrive, and Dispose destroys the window.
Option Explicit On 

Imports System

Imports System.Runtime.InteropServices

Imports System.Windows
Imports System.Windows.Forms

Imports ECTBaseClassLibrary.ECTClass
Imports ECTBaseClassLibrary.TraceStringClass
Imports GallaNor.MultiLanguageStringsModule
Imports GallaNor.MessageModule
Imports GallaNor.ProcessAndWindowModule

Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor.IxneLorModule
Imports IxneLor.IxneLorVariables

Imports CalibrationMessaging
Imports CalibrationEditorCore
Imports AppConfig
Imports ReportServices

Namespace DalmeTra
    Public Class ClsWindowMessaging
        Inherits NativeWindow
        Implements IDisposable
        ''' <summary>
        ''' Snapshot of CalibrationSession.IsOnline, taken on power codes 0, 1, 4 and 5 and read on
        ''' codes 7 and 8. It starts False, so a 7 or 8 that arrives before any snapshot changes
        ''' nothing.
        ''' </summary>
        Public extern_memo_line_status As Boolean

        ''' <summary>
        ''' Every message, whether handled or not, still reaches MyBase.WndProc after the Select, so
        ''' default processing is never skipped.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            Select Case m.Msg
                Case 536 ' WM_POWERBROADCAST
                    If m.WParam.ToInt32 = 0 OrElse m.WParam.ToInt32 = 1 OrElse m.WParam.ToInt32 = 4 OrElse m.WParam.ToInt32 = 5 Then
                        extern_memo_line_status = CalibrationSession.IsOnline
                    End If
                    ' On WParam 7 or 8, if the session was online at the last snapshot, counter
                    ' three becomes 10 and Line is disabled; otherwise nothing happens.
                    If m.WParam.ToInt32 = 8 OrElse m.WParam.ToInt32 = 7 Then
                        If extern_memo_line_status = True Then
                            CalibrationBridge.CalibrationCounterThree = 10
                            My.Forms.MainForm.Line.Enabled = False
                        End If
                    End If
                Case WM_ECTDN_SUSPENDCOMMUNICATION
                    ' A message carrying this instance's own unique window id in WParam is
                    ' ignored. From any other sender, the flag is raised only when LParam is 1.
                    If m.WParam.ToInt32 <> SettingsLoader.Get_UniqueWindowId() Then
                        If m.LParam.ToInt32 = 1 Then
                            CalibrationBridge.CalibrationFlagTwo = True
                        End If
                    End If
                Case WM_ECTDN_RESUMECOMMUNICATION
                    ' Same id and LParam rules as suspend. This is the only place here that clears
                    ' a flag; every other flag in this handler is only ever set to True.
                    If m.WParam.ToInt32 <> SettingsLoader.Get_UniqueWindowId() Then
                        If m.LParam.ToInt32 = 1 Then
                            CalibrationBridge.CalibrationFlagTwo = False
                        End If
                    End If
                Case WM_ECTDN_RESET_DEVICE_LIST
                    CalibrationBridge.CalibrationFlagThree = True
                Case WM_ECTDN_RELOAD_DEVICE
                    CalibrationBridge.CalibrationFlagFour = True
                Case WM_ECTDN_COMMSTATUS
                    ' WParam 1 sets counter three to 1 and WParam 0 sets it to 2, and both disable
                    ' Line; other values are ignored. With the power case, the counter can be left
                    ' at 1, 2 or 10.
                    If m.WParam.ToInt32 = 1 Then
                        CalibrationBridge.CalibrationCounterThree = 1
                        My.Forms.MainForm.Line.Enabled = False
                    ElseIf m.WParam.ToInt32 = 0 Then
                        CalibrationBridge.CalibrationCounterThree = 2
                        My.Forms.MainForm.Line.Enabled = False
                    End If
                Case WM_ECTDN_LANGUAGE
                    CalibrationBridge.CalibrationFlagSeven = True
                    CalibrationBridge.CalibrationCounterOne = m.WParam.ToInt32
                Case WM_ECTDN_WINDOWSTATE
                    CalibrationBridge.CalibrationFlagEight = True
                    CalibrationBridge.CalibrationShortValue = m.WParam.ToInt32
                ' Only WParam 1001 and 1301 are handled; any other WM_COPYDATA is ignored.
                Case LandaVik.LorneNex.WM_COPYDATA
                    Dim cd As COPYDATASTRUCT
                    Select Case m.WParam.ToInt32
                        Case 1001 'se ricevo richiesta
                            ' LParam points at a COPYDATASTRUCT in memory owned by the sender and
                            ' valid only during this message, so the payload is copied into a
                            ' managed array before PendingEditData parses it.
                            cd = Marshal.PtrToStructure(m.LParam, cd.GetType())
                            If cd.cbData > 0 Then
                                Dim datatocopy() As Byte
                                ' ReDim takes the upper bound, so a 12-byte payload gives indices
                                ' 0 to 11.
                                ReDim datatocopy(cd.cbData - 1)
                                Dim p As System.IntPtr = cd.lpData
                                Dim len As Int32 = cd.cbData
                                Marshal.Copy(p, datatocopy, 0, len)
                                CalibrationBridge.PendingEditData.FromByteArray(datatocopy)
                            End If
                            ' The flag is raised even when cbData is 0, and PendingEditData then
                            ' keeps what it held before.
                            CalibrationBridge.CalibrationFlagFive = True
                        ' Same copy into the same PendingEditData as 1001; only the raised flag
                        ' differs.
                        Case 1301 'se ricevo richiesta
                            Dim cdx As COPYDATASTRUCT
                            cdx = Marshal.PtrToStructure(m.LParam, cdx.GetType())
                            If cdx.cbData > 0 Then
                                Dim datatocopy() As Byte
                                ReDim datatocopy(cdx.cbData - 1)
                                Dim p As System.IntPtr = cdx.lpData
                                Dim len As Int32 = cdx.cbData
                                Marshal.Copy(p, datatocopy, 0, len)
                                CalibrationBridge.PendingEditData.FromByteArray(datatocopy)
                            End If
                            CalibrationBridge.CalibrationFlagSix = True
                    End Select
                Case WM_ECTDN_SAVE_WORKSPACE
                    ' The export runs first, so the main-menu window is told only after it
                    ' returns. If no window has that name, the handle is 0 and no reply is sent.
                    WorkspaceState.ExportWorkspace()
                    Dim h_mm As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
                    If h_mm.ToInt32 <> 0 Then
                        SuperSendMessage(h_mm, WM_ECTDN_WORKSPACE_SAVED, 0, 0)
                    End If
                Case WM_ECTDN_CLOSE
                    My.Forms.MainForm.MainToolStripDev.Enabled = True
                Case WM_ECTDN_NOTIFY_REQUEST
                    CalibrationBridge.CalibrationCounterTwo = 1
                ' The ceiling and four alignment messages each raise their own flag and store
                ' WParam in a matching counter, Four to Eight in order.
                Case WM_ECTDN_CEILING
                    CalibrationBridge.CalibrationFlagEleven = True
                    CalibrationBridge.CalibrationCounterFour = m.WParam.ToInt32
                Case WM_ECTDN_ALIGN_TOP
                    CalibrationBridge.CalibrationFlagTwelve = True
                    CalibrationBridge.CalibrationCounterFive = m.WParam.ToInt32
                Case WM_ECTDN_ALIGN_LEFT
                    CalibrationBridge.CalibrationFlagThirteen = True
                    CalibrationBridge.CalibrationCounterSix = m.WParam.ToInt32
                Case WM_ECTDN_ALIGN_HEIGHT
                    CalibrationBridge.CalibrationFlagFourteen = True
                    CalibrationBridge.CalibrationCounterSeven = m.WParam.ToInt32
                Case WM_ECTDN_ALIGN_WIDTH
                    CalibrationBridge.CalibrationFlagFifteen = True
                    CalibrationBridge.CalibrationCounterEight = m.WParam.ToInt32
                Case WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED
                    CalibrationBridge.CalibrationFlagSixteen = True
                Case WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED
                    CalibrationBridge.CalibrationFlagSeventeen = True
                Case WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED
                    CalibrationBridge.CalibrationFlagEighteen = True
                Case WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED
                    CalibrationBridge.CalibrationFlagNineteen = True
                Case WM_ECTDN_NEW_CALIBRATION_PASSWORD
                    CalibrationBridge.CalibrationFlagTwenty = True
                Case Else

            End Select
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' No style bits are set, so the window is never shown; the caption from
        ''' GetCalibrationWindowName is the only property given.
        ''' </summary>
        Public Sub New()
            ' create the handle for the window.
            Dim cp As New CreateParams
            ' Fill in the CreateParams details.
            cp.Caption = CalibrationBridge.GetCalibrationWindowName()
            ' Create the actual window
            CreateHandle(cp)
        End Sub

#Region "IDisposable Support"
        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' DestroyHandle leaves Handle at zero, so a second Dispose does nothing.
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
#End Region

    End Class

End Namespace
