' Runs the main window that connects to and disconnects from the communication server and starts
' and stops the calibration loader, showing their state in buttons, a status label and an
' online/offline indicator. Click handlers do not act directly: they set shared flags such as
' ResumeAttempts, IsResumeRequested or MainMenuState. TickTimer_Tick acts on those flags once the
' poll period has elapsed, then rebuilds the button and label state from IsServerConnected and
' CalibrationLoader.IsBusy. Several one-shot flags set elsewhere are cleared and acted on in the
' same tick. FormClosing reverses the Load setup and then releases the remoting objects.
Imports LandaVik.GenericShared2
Imports GallaNor.ProcessAndWindowModule
Imports GallaNor.CommonModuleAC
Imports IxneLor.FormAndControlModule
Imports Asap3ClassLibrary.Asap3Shared
Imports Asap3App.Asap3MainModule
Imports App.Emulation
Imports AuthorizationChecks
Imports DialogHelpers
Imports WorkspaceServices
Namespace Asap3
Public Class Asap3MainForm

    Sub New()
        InitializeComponent()

        'icona del form
        Me.Icon = My.Resources.ASAP3

        '##################################################################################################
        ' Calcolo delle variazioni in altezza e larghezza del form 
        ' alla risoluzione selezionata
        Me.Size = New Size(CInt(Me.Size.Width * MessageDialog.ScaleWidthFactor), _
                            CInt(Me.Size.Height * MessageDialog.ScaleHeightFactor))
        '##################################################################################################
        RecalParametersBasedOnScreenScaling()
    End Sub


    Public MyDisplayClickTime As Integer
    ''' <summary>
    ''' Saves the new window coordinates and rescales the toolbar icons, in case the window moved to
    ''' a screen with a different scale.
    ''' </summary>
    Private Sub Asap3MainForm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        WorkspaceStore.SetWindowCoordinate()
        RecalParametersBasedOnScreenScaling()
    End Sub


    Private Sub Asap3MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Messaging is disposed and the instance deregistered first, then the loader and server
        ' are stopped. The main menu is told the window is gone (state 3 becomes 4) only if a tick
        ' had already announced it (state 2 becomes 3).
        WindowMessaging.Dispose()
        ' tolgo da finestre sempre visibili ed elimino handle netinstance
        WorkspaceStore.DeRegisterNetInstance()

        If CalibrationLoader.IsBusy Then
            CalibrationLoader.StopCommunication()
        End If

        If IsServerConnected Then
            StopServerCommunication()
        End If

        If MainMenuState = 3 Then
            ConfigServices.WindowMessaging.NotifyMainMenu(0)
            MainMenuState = 4
        End If

        ' Each remoting object is ended, disposed and released inside its own empty Try, so a
        ' failure in one step is swallowed and does not skip the steps after it.
        Try
            RemoteDeviceStarter.EndRemoting()
        Catch
        End Try


        Try
            RemoteDeviceStarter.Dispose()
        Catch
        End Try


        Try
            RemoteDeviceStarter = Nothing
        Catch
        End Try


        Try
            RemoteDeviceManager = Nothing
        Catch
        End Try


        Try
            RemoteAgentStarter.EndRemoting()
        Catch
        End Try


        Try
            RemoteAgentStarter.Dispose()
        Catch
        End Try


        Try
            RemoteAgentStarter = Nothing
        Catch
        End Try


        Try
            RemoteAgent = Nothing
        Catch
        End Try

    End Sub



#Region "Gestione grafica"

    Private Sub Asap3MainForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MainPanel.Paint
        Exit Sub
    End Sub


    Private Sub Asap3MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        ' The window message must be registered and WindowMessaging created before anything can
        ' send notifications through them.
        Register_WM_ECTDN_x()
        WindowMessaging = New ClsWindowMessaging


        Change_BackgroundImage(My.Resources.logo_200_2015)

        ' The indicator starts in state 1 when already connected and state 4 otherwise, matching
        ' the two cases StatoSemaforoComunicazione handles.
        If IsServerConnected = True Then
            StatoSemaforoComunicazione(1)
        Else
            StatoSemaforoComunicazione(4)
        End If


        If IsDeviceListLoaded Then
            WorkspaceStore.StartDBPolling()
        End If


        WorkspaceStore.TickingEnabled = True

        WorkspaceStore.SetWindowCoordinate()

        ' The timer is enabled last, so TickTimer_Tick never runs before the setup above is
        ' complete.
        TickTimer.Enabled = True

    End Sub

    Sub Change_BackgroundImage(ByVal immagine As System.Drawing.Image)
        ' Assigns only on a change, so repeat calls do not reassign the colour. An existing
        ' background image is kept rather than replaced.
        If BackColor <> Color.FromArgb(139, 169, 227) Then BackColor = Color.FromArgb(139, 169, 227)
        If BackgroundImage Is Nothing Then BackgroundImage = immagine
    End Sub


    Private Sub CommunicationLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommunicationLine.Click
        LineCommandCode()
    End Sub

    ''' <summary>
    ''' A click only asks for a reconnect, and only while disconnected. ResumeAttempts = 1 is picked
    ''' up by the next poll in TickTimer_Tick, which re-enables the button afterwards.
    ''' </summary>
    Sub LineCommandCode()
        If IsServerConnected = False Then
            ResumeAttempts = 1
            CommunicationLine.Enabled = False
        End If

    End Sub


    Public Property CommunicationLineEnabled() As Boolean
        Get
            CommunicationLineEnabled = CommunicationLine.Enabled
        End Get
        Set(ByVal Value As Boolean)
            CommunicationLine.Enabled = Value
        End Set
    End Property

    Public Property CommunicationLineImage() As System.Drawing.Image
        Get
            CommunicationLineImage = CommunicationLine.Image
        End Get
        Set(ByVal Value As System.Drawing.Image)
            CommunicationLine.Image = Value
        End Set
    End Property

    ''' <summary>
    ''' Only flags 1 (online image and tooltip) and 4 (offline) have any effect, and only they are
    ''' stored in InitStage. Any other value leaves the indicator and InitStage unchanged.
    ''' </summary>
    Public Sub StatoSemaforoComunicazione(ByVal Flag As Integer)
        'Flag 2011.02.13

        Select Case Flag
            Case 1
                Me.CommunicationLineImage = My.Resources.semaforoverde16x16
                SetToolTipText(CommunicationLine, OnlineButtonText)
                InitStage = CShort(Flag)
            Case 4
                Me.CommunicationLineImage = My.Resources.semafororosso16x16
                SetToolTipText(CommunicationLine, OfflineButtonText)
                InitStage = CShort(Flag)
            Case Else

        End Select

    End Sub



    Private Sub Asap3MainForm_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub

    Private Sub Asap3MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Sends the numeric FormWindowState, e.g. 0 for Normal, 1 for Minimized, 2 for Maximized.
        ConfigServices.WindowMessaging.NotifyMainMenuWindowState(CInt(Me.WindowState))
    End Sub


    Private Sub TickTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TickTimer.Tick

        ' A pending messaging request closes the form. The timer is stopped and the flag cleared
        ' first, so the close runs only once.
        If IsMessagingActive Then
            TickTimer.Enabled = False
            IsMessagingActive = False
            Close()
            Exit Sub
        End If

        ' The masked difference stays correct across the 32-bit TickCount wrap. For example, a
        ' start of 2147483600 and a current reading of -2147483600 give -4294967200, which masks
        ' to 96 ticks.
        If ((CLng(My.Computer.Clock.TickCount) - StartTickCount) And &HFFFFFFFFL) > PollPeriodTicks Then

            If IsResumeRequested Then
                ResumeCommunication()
            End If

            ' Case 1 is a connect request and case 2 a disconnect request. Both end with
            ' ResumeAttempts = 0 and the line button enabled again. Around the start call the
            ' timer is stopped, so no other tick can begin while it runs.
            Select Case ResumeAttempts
                Case 1
                    TickTimer.Enabled = False
                    If Not IsServerConnected Then
                        StatoSemaforoComunicazione(1)
                        StartServerCommunication(Me, False)
                        ResumeAttempts = 0
                        CommunicationLineEnabled = True
                        If IsServerConnected Then
                            AuthorizationReader.ReadAuthorizations(False)
                        End If
                    Else
                        ResumeAttempts = 0
                        CommunicationLineEnabled = True
                    End If
                    TickTimer.Enabled = True
                Case 2
                    If IsServerConnected Then
                        StopServerCommunication()
                        ResumeAttempts = 0
                        CommunicationLineEnabled = True
                        StatoSemaforoComunicazione(4)
                        UpdateServerIpLabel()
                    Else
                        ResumeAttempts = 0
                        CommunicationLineEnabled = True
                    End If
            End Select

            ' Three exclusive display states follow: disconnected, loader busy, and connected but
            ' idle (sleep mode). Each Enabled or Text write is guarded so it happens only when the
            ' value actually changes.
            If Not IsServerConnected Then
                MainPanel.Visible = False
                Dim DeviceBase As String = DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper()
                DeviceBase = CalibrationLoader.GetDeviceBaseName(DeviceBase)
                StartWithCurrentDeviceButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_START", Nothing) & " " & DeviceBase
                If StartWithCurrentDeviceButton.Enabled Then
                    StartWithCurrentDeviceButton.Enabled = False
                End If
                If SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = False
                End If
                If StopButton.Enabled Then
                    StopButton.Enabled = False
                End If
                Dim Disconnected As String = GetLocalizedText("frmWinEditor", "ASAP3_DICONNECTEDFROMCOMMUNICATIONSERVER", Nothing)
                If ConnectionDetails.Text <> Disconnected Then
                    ConnectionDetails.Text = Disconnected
                End If
                ' Re-arming ResumeAttempts makes every later poll try to connect again for as long
                ' as the server stays disconnected.
                ResumeAttempts = 1
            ElseIf CalibrationLoader.IsBusy Then
                MainPanel.Visible = True
                Dim DeviceBase As String = DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper()
                DeviceBase = CalibrationLoader.GetDeviceBaseName(DeviceBase)
                StartWithCurrentDeviceButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_START", Nothing) & " " & DeviceBase
                If StartWithCurrentDeviceButton.Enabled Then
                    StartWithCurrentDeviceButton.Enabled = False
                End If
                If SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = False
                End If
                If Not StopButton.Enabled Then
                    StopButton.Enabled = True
                End If
                Dim Status As String = ""
                If CalibrationLoader.IsReceiving Then
                    Dim Ausy As String = ""
                    If AusyName IsNot Nothing Then
                        Ausy = AusyName
                    End If
                    ' Under the remoting transport, the connected text appears only when a peer
                    ' name is known, otherwise the label is blank. Other transports always show
                    ' it, even with an empty name.
                    If ASAP3CommunicationMode = Transport._Remoting Then
                        If Ausy <> "" Then
                            Status = GetLocalizedText("frmWinEditor", "ASAP3_CONNECTED", Nothing) & " " & Ausy
                        Else
                            Status = ""
                        End If
                    Else
                        Status = GetLocalizedText("frmWinEditor", "ASAP3_CONNECTED", Nothing) & " " & Ausy
                    End If
                Else
                    Status = GetLocalizedText("frmWinEditor", "ASAP3_WAITINGFORCONNECTION", Nothing)
                End If
                If ConnectionDetails.Text <> Status Then
                    ConnectionDetails.Text = Status
                End If
            Else
                Dim DeviceBase As String = DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper()
                DeviceBase = CalibrationLoader.GetDeviceBaseName(DeviceBase)
                StartWithCurrentDeviceButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_START", Nothing) & " " & DeviceBase
                If Not StartWithCurrentDeviceButton.Enabled Then
                    ' Starting with the current device is allowed only when the device base name
                    ' read from the registry is not blank.
                    StartWithCurrentDeviceButton.Enabled = (DeviceBase.Trim() <> "")
                End If
                If Not SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = True
                End If
                If StopButton.Enabled Then
                    StopButton.Enabled = False
                End If
                MainPanel.Visible = False
                Dim SleepMode As String = GetLocalizedText("frmWinEditor", "ASAP3_SLEEPMODE", Nothing)
                If ConnectionDetails.Text <> SleepMode Then
                    ConnectionDetails.Text = SleepMode
                End If
            End If

            UpdateServerIpLabel()
            UpdateCommunicationStatusText()

            If IsVerbose Then
                IsVerbose = False
                Try
                    ' And binds tighter than Or, so this is an exclusive or: the state changes
                    ' only when exactly one of current and target is Minimized. Normal to
                    ' Minimized applies, Normal to Maximized does not.
                    If WindowState = FormWindowState.Minimized And Not (NumeroInWindowState(ProtocolVersion) = FormWindowState.Minimized) Or Not (WindowState = FormWindowState.Minimized) And NumeroInWindowState(ProtocolVersion) = FormWindowState.Minimized Then
                        WindowState = NumeroInWindowState(ProtocolVersion)
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If

            ' State 2 is moved to 3 after notifying the main menu; FormClosing later moves 3 to 4.
            Select Case MainMenuState
                Case 2
                    ConfigServices.WindowMessaging.NotifyMainMenu(1)
                    MainMenuState = 3
            End Select

            ' Each of these one-shot flags is cleared before its action, so every request set
            ' elsewhere runs exactly once.
            If IsDeviceConnected Then
                IsDeviceConnected = False
                If IsSimulationMode Then
                    IsSimulationMode = False
                    MaximizeFormWithCeiling(Screen.FromControl(Me), Me, PendingSequenceNumber)
                End If
            End If

            If IsTraceEnabled Then
                IsTraceEnabled = False
                TryTopAlignment(Me, RetryLimit)
            End If

            If IsReadOnlyMode Then
                IsReadOnlyMode = False
                TryLeftAlignment(Me, PollIntervalMs)
            End If

            If IsLoggingEnabled Then
                IsLoggingEnabled = False
                TryHeightAlignment(Me, TimeoutSeconds)
            End If

            If IsAutoReconnect Then
                IsAutoReconnect = False
                TryWidthAlignment(Me, MaxFrameSize)
            End If

        End If

        ' This check sits outside the poll-period test, so windows are refreshed on any tick where
        ' the loader is busy and the short delay since LastTickCount has passed.
        If CalibrationLoader.IsBusy AndAlso ((CLng(My.Computer.Clock.TickCount) - LastTickCount) And &HFFFFFFFFL) > ShortDelayTicks Then
            CalibrationLoader.RefreshAsapWindows()
        End If

    End Sub

    Private Sub StartWithCurrentDeviceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartWithCurrentDeviceButton.Click
        ' Sets the same resume request the tick handler checks, but resumes immediately instead of
        ' waiting for the next poll.
        IsResumeRequested = True
        ResumeCommunication()
        CalibrationLoader.OpenActiveDevice()
    End Sub

    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click

        If CalibrationLoader.IsBusy Then
            CalibrationLoader.StopCommunication()
        End If

    End Sub


    Private Sub ConnectionStarterMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDeviceAndStartButton.Click
        IsResumeRequested = True
        ResumeCommunication()
        ' Starting is skipped unless the resume left the server connected and no loader session is
        ' running. The empty strings are passed through to StartServer.
        If IsServerConnected = False Then Exit Sub

        If CalibrationLoader.IsBusy = True Then Exit Sub

        If CalibrationLoader.IsBusy = True Then Exit Sub

        CalibrationLoader.StartServer(Me, "", "")

    End Sub

#End Region


    Public Sub RecalParametersBasedOnScreenScaling()

        MessageDialog.CalcScaleRate()

        ' The height factor drives both icon dimensions and is capped at 1.3. A factor of 1.5
        ' gives CInt(16 * 1.3) = 21 pixels, and 1.25 gives 20.
        Dim CoeficientIncreasing As Single = MessageDialog.ScaleHeightFactor

        If CoeficientIncreasing > 1.3 Then
            CoeficientIncreasing = CSng(1.3)
        End If

        Dim item As DevComponents.DotNetBar.BaseItem

        For Each item In MainToolStripDev.Items

            ' The exact-type test skips items whose type only derives from ButtonItem, so their
            ' image size is left as is.
            If item.GetType Is GetType(DevComponents.DotNetBar.ButtonItem) Then
                CType(item, DevComponents.DotNetBar.ButtonItem).ImageFixedSize = New Size(CInt(16 * CoeficientIncreasing), CInt(16 * CoeficientIncreasing))
            End If

        Next

    End Sub

    Private Sub ButtonItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenu2.Click

        ' Settings open only while no loader session is running. Afterwards a
        ' CalibrationEnabledFlag of 1 shows the second splitter panel, and any other value
        ' collapses it.
        If CalibrationLoader.IsBusy = False Then
            FrmSetCom.ShowDialog()

            Select Case CalibrationEnabledFlag
                Case 1
                    MainSplitter.Panel2Collapsed = False
                Case Else
                    MainSplitter.Panel2Collapsed = True
            End Select
        End If

    End Sub


#Region "Debug Window"

    Private Sub debugMenu_ShowDebugWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutM.Click
        ' IsFormClosing is forced True only while the modal dialog is open, then restored to
        ' whatever it held before.
        Dim MorEsc As Boolean = IsFormClosing

        IsFormClosing = True
        AboutDialog.ShowDialog()
        IsFormClosing = MorEsc

    End Sub

#End Region

End Class
End Namespace
