' Creates a native window captioned from MainMenuMessenger.GetProgrammerWindowName and turns the
' messages it receives into flag and value updates on MainMenuMessenger, into RefreshTimer starts,
' or into a workspace export plus a notification. The one field kept here,
' extern_memo_line_status, links two branches of message 536: one group of wParam values records
' the online mode, and a later group uses it to decide whether to set IsSynced. Drive-change data
' is decoded through two structures and DriveLetterFromMask, then matched against
' DriveInfo.GetDrives. Every message, handled or not, then goes to the base WndProc.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ECTDbClassLibrary.JalvaNo
Imports LandaVik.StringModule
Imports RemoteDeviceManagementInterface
Imports LandaVik.LorneNex
Imports GallaNor.MessageModule
Imports GallaNor.ProcessAndWindowModule
Imports AppStartup

Namespace ZenteVex
Public Class ClsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable

    ''' <summary>
    ''' Mirrors the leading three Integer fields of the block LParam points to; WndProc reads it
    ''' only to check dbch_devicetype.
    ''' </summary>
    Public Structure DEV_BROADCAST_HDR
        Public dbch_size As Integer
        Public dbch_devicetype As Integer
        Public dbch_reserved As Integer
    End Structure

    ''' <summary>
    ''' Starts with the same three Integers as DEV_BROADCAST_HDR, so the same LParam pointer can be
    ''' read again as this structure once the type is known, reaching UnitMask.
    ''' </summary>
    Private Structure DevBroadcastVolume
        Public Size As Integer
        Public DeviceType As Integer
        Public Reserved As Integer
        Public UnitMask As Integer
        Public Flags As Short
    End Structure

    ''' <summary>
    ''' Snapshot of IsOnlineMode taken when message 536 has wParam 0, 1, 4 or 5; it starts False, so
    ''' a wParam of 7 or 8 with no earlier snapshot sets nothing.
    ''' </summary>
    Public extern_memo_line_status As Boolean
    ''' <summary>
    ''' Picks the lowest set position among the first 26: mask 8 (binary 1000) first matches at i =
    ''' 3, three past "A"; if none is set the loop ends without a Return and VB yields the default
    ''' Char.
    ''' </summary>
    Private Function DriveLetterFromMask(ByRef unitmask As Integer) As Char
        Dim i As Integer

        For i = 0 To 25
            If (unitmask And (1 << i)) <> 0 Then
                Return ChrASCII(ASCASCII("A") + i)
            End If
        Next i

    End Function
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case CInt(m.Msg)
            Case 536
                If CInt(m.WParam.ToInt32) = 0 OrElse (CInt(m.WParam.ToInt32) = 1 OrElse (CInt(m.WParam.ToInt32) = 4 OrElse CInt(m.WParam.ToInt32) = 5)) Then
                    extern_memo_line_status = EcuInterfaceControl.MainFormHelper.IsOnlineMode
                    MainMenuMessaging.MainMenuMessenger.ChannelId = 2
                    SendDebugMessage(6, "Going into suspend mode")
                End If

                If CInt(m.WParam.ToInt32) = 8 OrElse CInt(m.WParam.ToInt32) = 7 Then
                    If extern_memo_line_status = True Then
                        MainMenuMessaging.MainMenuMessenger.IsSynced = True
                        SendDebugMessage(6, "Resume Communication after resuming from suspend mode")
                    End If
                End If

            Case LandaVik.LorneNex.WM_ECTDN_RESET_DEVICE_LIST
                MainMenuMessaging.MainMenuMessenger.IsHidden = True

            Case LandaVik.LorneNex.WM_ECTDN_RELOAD_DEVICE
                MainMenuMessaging.MainMenuMessenger.IsHidden = True

            Case LandaVik.LorneNex.WM_ECTDN_LANGUAGE
                MainMenuMessaging.MainMenuMessenger.IsReadOnlyMode = True
                ' CShort narrows wParam, so a value outside the Short range throws
                ' OverflowException here.
                MainMenuMessaging.MainMenuMessenger.SignalPriority = CShort(m.WParam.ToInt32)

            Case LandaVik.LorneNex.WM_ECTDN_WINDOWSTATE
                MainMenuMessaging.MainMenuMessenger.IsDirty = True
                MainMenuMessaging.MainMenuMessenger.RetryDelay = CShort(m.WParam.ToInt32)

            Case 16
                Constants.DeviceHelpers.RefreshTimer.Enabled = True

            Case LandaVik.LorneNex.WM_ECTDN_CLOSE
                Constants.DeviceHelpers.RefreshTimer.Enabled = True


            Case LandaVik.LorneNex.WM_ECTDN_CEILING
                MainMenuMessaging.MainMenuMessenger.IsInitialized = True
                MainMenuMessaging.MainMenuMessenger.LastStatusCode = m.WParam.ToInt32

            Case LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP
                MainMenuMessaging.MainMenuMessenger.IsTopAlignRequested = True
                MainMenuMessaging.MainMenuMessenger.PendingMessageCount = m.WParam.ToInt32

            Case LandaVik.LorneNex.WM_ECTDN_ALIGN_LEFT
                MainMenuMessaging.MainMenuMessenger.IsConnected = True
                MainMenuMessaging.MainMenuMessenger.MaxRetryLimit = m.WParam.ToInt32

            Case LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT
                MainMenuMessaging.MainMenuMessenger.IsTimeoutExpired = True
                MainMenuMessaging.MainMenuMessenger.ErrorLevel = m.WParam.ToInt32

            Case LandaVik.LorneNex.WM_ECTDN_ALIGN_WIDTH
                MainMenuMessaging.MainMenuMessenger.IsUpdatePending = True
                MainMenuMessaging.MainMenuMessenger.SelectedPageIndex = m.WParam.ToInt32

            Case LandaVik.LorneNex.WM_ECTDN_SUSPENDCOMMUNICATION
                ' A wParam equal to GetDefaultCode() is ignored; otherwise only an lParam of
                ' exactly 1 acts, e.g. wParam 3 with lParam 1 sets IsSessionActive True here and
                ' the resume case sets it False.
                If m.WParam.ToInt32 <> AppStartup.MainFormState.GetDefaultCode() Then

                    If m.LParam.ToInt32 = 1 Then
                        MainMenuMessaging.MainMenuMessenger.IsSessionActive = True
                    End If


                End If
            Case LandaVik.LorneNex.WM_ECTDN_RESUMECOMMUNICATION
                If m.WParam.ToInt32 <> AppStartup.MainFormState.GetDefaultCode() Then


                    If m.LParam.ToInt32 = 1 Then
                        MainMenuMessaging.MainMenuMessenger.IsSessionActive = False

                    End If
                End If
            Case 537
                ' Only wParam 32768 is decoded through the structures and 32772 only sets
                ' IsHidden; other wParam values change nothing.
                If CInt(m.WParam) = 32768 Then
                    Dim structDrive As DEV_BROADCAST_HDR
                    structDrive = Marshal.PtrToStructure(m.LParam, GetType(DEV_BROADCAST_HDR))
                    If structDrive.dbch_devicetype = 2 Then
                        Dim ValoreCarattere As Char
                        Dim DrvInfo As DevBroadcastVolume
                        DrvInfo = Marshal.PtrToStructure(m.LParam, GetType(DevBroadcastVolume))
                        ValoreCarattere = DriveLetterFromMask(DrvInfo.UnitMask)
                        Dim stringValoreCarattere As String = ValoreCarattere & ":\"
                        ' Ricerca della nuova chiavetta inserita .....................
                        Dim cnt As DriveInfo
                        ' The built name, a letter plus ":\", is compared case-insensitively with
                        ' each DriveInfo.Name, and the loop stops at the first match.
                        For Each cnt In DriveInfo.GetDrives
                            If cnt.Name.ToUpper = stringValoreCarattere.ToUpper Then
                                ' IsHidden is set only when the matched drive's type has its
                                ' detection setting equal to 1; other types or settings leave it
                                ' unchanged.
                                If cnt.DriveType = IO.DriveType.Removable And AppSession.DeviceSetupModule.RemovableDrivesDetection = 1 Then
                                    MainMenuMessaging.MainMenuMessenger.IsHidden = True
                                End If
                                If cnt.DriveType = IO.DriveType.Network And AppSession.DeviceSetupModule.NetworkDrivesDetection = 1 Then
                                    MainMenuMessaging.MainMenuMessenger.IsHidden = True
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Else
                    If CInt(m.WParam) = 32772 Then
                        MainMenuMessaging.MainMenuMessenger.IsHidden = True
                    End If
                End If
            Case LandaVik.LorneNex.WM_ECTDN_SAVE_WORKSPACE
                Dim dvcId As IntPtr
                ' The export runs before the notification, so the receiver hears of it only after
                ' ExportPage returns; its argument is what Carica_SingoloSettaggio returns for
                ' "MemoryInterface" and "CurrentPage".
                MemoryInterfaceIO.WorkspaceTransfer.ExportPage(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, _
                                                                   AppSession.DeviceSetupModule.AlterDevice, _
                                                                   Constants.DeviceHelpers.SettingsSection, _
                                                                   "MemoryInterface", _
                                                                   "CurrentPage", _
                                                                   False))

                dvcId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
                ' A zero handle means no window with that name was found, and then no
                ' WM_ECTDN_WORKSPACE_SAVED is sent.
                If dvcId.ToInt32 <> 0 Then
                    SuperSendMessage(dvcId, LandaVik.LorneNex.WM_ECTDN_WORKSPACE_SAVED, 0, 0)
                End If


        End Select
        ' Runs after every case, so the handlers above only record state and never withhold a
        ' message from default processing.
        MyBase.WndProc(m)
    End Sub

    Public Sub New()
        MyBase.New()

        Dim cParams As New CreateParams
        ' The caption is set before CreateHandle because the window is created with it, and
        ' WndProc gets nothing until the handle exists.
        cParams.Caption = MainMenuMessaging.MainMenuMessenger.GetProgrammerWindowName()

        Me.CreateHandle(cParams)

    End Sub


    Public Sub Dispose() Implements System.IDisposable.Dispose
        'destroy the window
        If Not Me.Handle.Equals(IntPtr.Zero) Then
            Try
                Me.DestroyHandle()
            Catch ex As InvalidCastException
                ' Mono's X11 driver destroys only a control's window; this one is released instead.
                Me.ReleaseHandle()
            End Try
        End If
    End Sub

End Class

End Namespace
