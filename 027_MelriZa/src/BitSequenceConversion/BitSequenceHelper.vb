' Manages the client's link to a communication server and to the devices behind it, and keeps the
' open display forms in step with each device's state. ConnectToServer and CloseCommunication open
' and tear down the link, and both reset every device's static-table start address so that the
' next check has to read it again. RunCommunicationTasks is the periodic driver: on timers it
' refreshes device flags and checks the server connection, and in learn or alarm mode it polls
' channels and calls CheckCommunicationStatus. When some channel is not working,
' CheckCommunicationStatus calls CheckAllDevicesStatus, which calls CheckDeviceCommunication for
' each device in use. Module-level flags carry state between these calls and keep a new check from
' starting while another is marked as running, and every call goes through the first server node,
' MdiController.ServerNodes(0).
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports ECTBaseClassLibrary.ECTBaseClassLibraryModule
Imports ECTDbClassLibrary.ECTDBClassLibraryModule
Imports VallaLin
Imports ECTCommLibrary.ECTCommunicationModule
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.LandaVikModule
Imports IxneLor.ECTSBUILibraryModuleAC

Imports System.Numerics
Imports TalvaLor
Imports App.Devices
Imports AppState
Imports ControlConfiguration
Imports Access
Imports DeviceLink

Namespace BitSequenceConversion
Partial Module BitSequenceHelper
    Public PollStopwatch As Stopwatch
    Private _dataChanged As Boolean
    Private _lastCheckTime As DateTime
    Private _lastPollTime As DateTime
    Public CommunicationReady As Boolean
    Public ForceRefresh As Boolean
    Public BlockServerChecks As Boolean
    Public ElapsedSeconds As Double
    Public ConnectionMode As Integer
    ''' <summary>
    ''' The four category arrays start as empty arrays rather than Nothing, so Length and UBound
    ''' work on them before anything fills them; the Pending, Backup and Archived arrays below have
    ''' no initializer and stay Nothing until assigned.
    ''' </summary>
    Public Category1Entries() As AddressCacheEntry = New AddressCacheEntry() {}
    Public Category3Entries() As AddressCacheEntry = New AddressCacheEntry() {}
    Public Category2Entries() As AddressCacheEntry = New AddressCacheEntry() {}
    Public Category4Entries() As AddressCacheEntry = New AddressCacheEntry() {}
    Public IsCheckQueued As Boolean
    ''' <summary>
    ''' Set for the duration of CheckCommunicationStatus; together with IsStatusCheckPending it
    ''' decides whether RunCommunicationTasks may start another status check.
    ''' </summary>
    Public IsDeviceCheckRunning As Boolean
    Public IsStatusCheckPending As Boolean
    Public IsBusyCheckEnabled As Boolean
    Public IsAlarmEnabled As Boolean
    Public IsPollingEnabled As Boolean
    Public PendingVarLocations() As ID11BIT_NAMED_DeviceVarLocation
    Public DeviceShortInfos() As ID11BIT_NAMED_DeviceShortInfoExtended
    Public PendingCount As Integer
    Public ErrorCount As Integer
    Public BackupVariableLocations() As ID11BIT_NAMED_DeviceVarLocation
    Public BackupDeviceInfos() As ID11BIT_NAMED_DeviceShortInfoExtended
    Public BackupCount As Integer
    Public BackupIndex As Integer
    Public ArchivedVariableLocations() As ID11BIT_NAMED_DeviceVarLocation
    Public ArchivedDeviceInfos() As ID11BIT_NAMED_DeviceShortInfoExtended
    Public ArchiveCount As Integer
    Public ArchiveIndex As Integer
    ''' <summary>
    ''' Fault state of the current CheckCommunicationStatus pass, compared with _lastChannelFault so
    ''' the Learn and Engine controls are only touched when the state changes; both start False, so
    ''' a healthy first pass changes nothing.
    ''' </summary>
    Private _isChannelFault As Boolean
    Private _lastChannelFault As Boolean
    Public TimestampTicks As Long
    Public AllChannelsWorking As Boolean
    Public IsLearnMode As Boolean
    Public ConnectionState As Short
    Private _isCheckingDevices As Boolean
    Public IsCommandPending As Boolean

    ''' <summary>
    ''' The connection is only attempted if LanciaServer returns True and the node is not already
    ''' connected; any other outcome leaves the node state unchanged.
    ''' </summary>
    Public Sub ConnectToServer(serverNode As IxraDex)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If MdiController.ServerNodes(0).ECTCommObj.LanciaServer() Then
            If Not serverNode.Connected Then
                serverNode.Connected = MdiController.ServerNodes(0).ECTCommObj.SCO_InitComunicazione("")
                If serverNode.Connected Then
                    ' Resetting each device's start address makes the next
                    ' CheckDeviceCommunication compare against an initialized value, so a real
                    ' address read after connecting counts as a change and reactivates the device
                    ' on every loaded form.
                    For Each deviceName As String In MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys
                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).StaticTableStartAddress.Initialize()
                    Next
                    _dataChanged = False
                    MdiController.MdiForm.SBL_SAMPLINGRATE.Text = "-"
                    MdiController.MdiForm.AlarmCommand.Enabled = True
                End If
            End If
        End If
        ' The wait cursor set at the top is restored here whether or not the connection succeeded.
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Public Sub CloseCommunication()
        Dim bLockCommunication As Boolean

        ' IsTooltipShown acts as the open-session marker: it is cleared further down, so a second
        ' call returns at once. When NESSUN_CONTROLLO_SE_CONNESSO is nonzero, this early exit is
        ' the only code compiled into the method.
        If DisplayState.IsTooltipShown = False Then Exit Sub
#If NESSUN_CONTROLLO_SE_CONNESSO = 0 Then
        ' The remote-session flag is saved, cleared while shutting down and restored on the last
        ' line, so the caller's session setting survives the close.
        bLockCommunication = MdiController.IsRemoteSessionOpen
        MdiController.IsRemoteSessionOpen = False

        ' Waiting before anything is torn down prevents a status check that is still pending from
        ' running against a node that is being closed.
        WaitForPendingCheck()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Alarm mode is stopped if it is running or being configured, before the alarm command is
        ' disabled.
        If MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured Then
            MdiController.AlarmManager.StopAlarmMode()
        End If

        MdiController.MdiForm.AlarmCommand.Enabled = False
        DisplayState.IsTooltipShown = False
        VallaLin.CtrlWinClass.ComLanguage = False
        MdiController.ServerNodes(0).CloseCommunicationWithTheNode()
        ' Resetting the start addresses means the next session treats each device's first address
        ' read as new.
        For Each deviceName As String In MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys
            MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).StaticTableStartAddress.Initialize()
        Next
        PotentiometerCalibrationModule.UpdateChartsFromAnimation()
        MdiController.UpdateServerIpLabel()

        _dataChanged = False
        MdiController.MdiForm.SBL_SAMPLINGRATE.Visible = False
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MdiController.IsRemoteSessionOpen = bLockCommunication
#End If
    End Sub

    ''' <summary>
    ''' Returns True if at least one device that some communication-enabled control uses answers; it
    ''' returns False when no device is in use, when none answers, or when a check is already in
    ''' progress.
    ''' </summary>
    Public Function CheckAllDevicesStatus() As Boolean
        Dim anyDeviceOk As Boolean = False

        Dim buffer(255) As Short

        ' _isCheckingDevices prevents re-entry; a nested call skips all work and returns False.
        If _isCheckingDevices = False Then
            hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)                'CONTROLLO LA COMUNICAZIONE CON IL SERVER

            _isCheckingDevices = True

            ' Every known device starts as not in use; only devices referenced by an enabled
            ' control are checked.
            Dim devicesInUse As New Dictionary(Of String, Boolean)

            For Each DevName As String In MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys

                devicesInUse.Add(DevName, False)

            Next

            For Each controlsOfDevice As Dictionary(Of Integer, CtrlWinClass) In DisplayState.ControlCache.Values

                For Each control As CtrlWinClass In controlsOfDevice.Values
                    If control.AbilitatoAllaComunicazione = True Then
                        ' Assigning through the indexer adds a key if the control names a device
                        ' missing from DevIDVAR, but the loop below reads only DevIDVAR keys, so
                        ' such extra entries are ignored.
                        devicesInUse(control.DbMisBasePuro_get()) = True
                    End If
                Next

            Next

            For Each DevName As String In MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys

                If devicesInUse(DevName) Then

                    'CONTROLLO SE QUALCHE CONTROLLO MODBUS DA UN PO' NON HA PIU' LA COMUNICAZIONE COL DISPOSITIVO *****
                    If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                        ' Each AddOperation is paired with a RemoveLastOperation after the step,
                        ' so the background log shows only the step currently running.
                        MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Checking " & DevName & " communication status ")
                    End If
                    If CheckDeviceCommunication(DevName, False) Then
                        anyDeviceOk = True
                    End If
                    If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                        MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                    End If
                End If
            Next
            _isCheckingDevices = False

        End If
        CheckAllDevicesStatus = anyDeviceOk
    End Function

    ''' <summary>
    ''' Performs the same start-address query as CheckDeviceCommunication, but neither stores the
    ''' result nor touches any form.
    ''' </summary>
    Public Function IsStaticTableReady(deviceName As String, continueOpening As Boolean) As Boolean
        Dim startAddress As AddressS = MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MdiController.ServerNodes(0).Connected, deviceName, continueOpening, True)
        IsStaticTableReady = startAddress.IsOK
    End Function

    Public Function CheckDeviceCommunication(deviceName As String, continueOpening As Boolean) As Boolean
        Dim isCommunicating As Boolean
        ' The old address is captured before the possible reset below, so the comparison further
        ' down is still made against the last known value.
        Dim oldAddress As ULong = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).StaticTableStartAddress.ReadOnlyAddressValue()
        'CONFRONTO IL NUOVO INDIRIZZO CON QUELLO DELLA TABELLA DI INIZIO
        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).DevIDVar_AllMyChannelsAreWorking = False Then

            'IN QUESTO CASO E' SICURAMENTE MORTO, QUINDI AZZERO STARTING ADDRESS PER FORZARE LETTURA
            MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).StaticTableStartAddress.Initialize()

        End If

        ' The device counts as communicating exactly when this query returns an address marked OK.
        Dim nuovo_indirizzo_inizio_tab_statica As AddressS = MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MdiController.ServerNodes(0).Connected, deviceName, continueOpening, True)

        If nuovo_indirizzo_inizio_tab_statica.IsOK Then

            isCommunicating = True

            ' A clone is stored, so later changes to the returned object do not alter the device's
            ' cached start address.
            MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).StaticTableStartAddress = CType(nuovo_indirizzo_inizio_tab_statica.Clone, AddressS)

            ' A changed address reactivates the device on every loaded form with False; for
            ' example, a stored value of 100 and a new value of 200 take this branch. An unchanged
            ' address only reactivates it, with True, on forms where it is not already active.
            If nuovo_indirizzo_inizio_tab_statica.ReadOnlyAddressValue <> oldAddress Then

                'RIATTIVO TUTTI I VETTORI DI COMUNICAZIONE DEL DEVICE
                For formIndex As Short = 0 To UBound(DisplayState.FormStates) Step 1

                    If DisplayState.FormStates(formIndex).Loaded Then

                        DisplayState.DisplayForms(formIndex).ReactivateDevice(deviceName, False)


                    End If

                Next

            Else

                For formIndex As Short = 0 To UBound(DisplayState.FormStates) Step 1

                    If DisplayState.FormStates(formIndex).Loaded Then
                        If Not DisplayState.DisplayForms(formIndex).IsDeviceActive(deviceName) Then
                            DisplayState.DisplayForms(formIndex).ReactivateDevice(deviceName, True)
                        End If

                    End If

                Next

            End If
        Else

            isCommunicating = False

        End If

        CheckDeviceCommunication = isCommunicating
    End Function

    ''' <summary>
    ''' When communicationEnabled is False, the status is pushed to 4 unless ConnectionState is
    ''' already 4, and the layouts are refreshed and DataValid cleared on every call. Otherwise two
    ''' timers pace the device-flag refresh and the server check, polling runs in learn or alarm
    ''' mode, and the active logs are updated. UpdateStoreCommand runs on both paths.
    ''' </summary>
    Public Sub RunCommunicationTasks(ByVal communicationEnabled As Boolean)
        'CONTROLLO SE C'E' L'OPZIONE BLOCCA COMUNICAZIONI*********
        If communicationEnabled = False Then
            'DISATTIVO LA COMUNICAZIONE CON IL SERVER****************************************************************************

            If Not (ConnectionState = 4) Then

                If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                    MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Commtasks - Communication is enabled but the client is not connected to the server")
                End If
                MdiController.UpdateCommunicationStatus(4)
                MdiController.UpdateServerIpLabel()
                CalibrationWindowLoader.RefreshStatusBar()
                If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                    MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                End If
            End If

            PotentiometerCalibrationModule.ReapplyColumnLayouts()
            PotentiometerCalibrationModule.RefreshAllControllers()

            DeviceLinkModule.DataValid = False
        Else
            ' ElapsedTimer is restarted only after the refresh, so UpdateDeviceEnabledFlags runs
            ' at most once per DeviceCheckInterval milliseconds.
            If DisplayState.ElapsedTimer.ElapsedMilliseconds > DisplayState.DeviceCheckInterval Then
                'FREQUENZA DI CONTROLLO DELLA COMUNICAZIONE CON LE MODBUS (DISPOSITIVI) FERMI DA PIU' DI UN TOT
                If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                    MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Check the communication status of devices every 2000 ms if they are related to variables whose sampling is disabled")
                End If
                UpdateDeviceEnabledFlags()
                DisplayState.ElapsedTimer.Restart()
                CalibrationWindowLoader.RefreshStatusBar()

                If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                    MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                End If

            End If

            ' The server check is paced by RefreshTimer against LastRefreshTicks, and the timer is
            ' restarted at the end whatever the outcome.
            If DisplayState.RefreshTimer.ElapsedMilliseconds > DisplayState.LastRefreshTicks Then

                ValutoSeInibireStandBy()
                'CONTROLLO STATO STAND BY PRIMA.... *************************************************************

                If Not (DisplayState.PrintMode = DisplayState.ConnectionStatus.STATO_STAND_BY_ABILITATO) Then

                    'CONTROLLO SE LA COMUNICAZIONE CON IL SERVER NON FUNZIONA DA PIU' DI UN OROLOGIO********************

                    If MdiController.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) = False Then


                        'CONTOLLO SE IL COMANDO "ABILITA COMUNICAZIONE ONLINE" E' ABILITATO (PER GLI ESPERTI)
                        If DisplayState.ExpertOnlineEnabled = False Then


                            'DISABILITO LA COMUNICAZIONE AUTOMATICAMENTE
                            CloseCommunication()
                            ' Set right after CloseCommunication, so the communication-line
                            ' control stays enabled and a new connection can be requested.
                            MdiController.MdiForm.CommunicationLineEnabled = True  'RIDAIO
                            If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                                MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Commtasks - Communication closed due to failed server connection timed check")
                            End If

                            MdiController.UpdateCommunicationStatus(4)
                            If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                                MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                            End If

                        Else
                            'STO NELLO STATO NIENTE....
                            DisplayState.PrintMode = DisplayState.ConnectionStatus.STATO_NON_CONNESSO
                        End If

                        MdiController.UpdateServerIpLabel()
                        CalibrationWindowLoader.RefreshStatusBar()
                        ' Runs for both a lost and a not-connected server, after the labels and
                        ' status bar have been refreshed.
                        CalibrationWindowLoader.ShowSplashLogo(True)
                    Else

                        ' On a working connection the permissions are reloaded on each timed pass
                        ' before the status is set to 1.
                        hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)

                        'CONTOLLO SE SI TROVANO FISICAMENTE LE MODBUS
                        If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                            MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Communication is working")
                        End If
                        MdiController.UpdateCommunicationStatus(1)
                        MdiController.UpdateServerIpLabel()

                        If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                            MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                        End If
                    End If
                End If
                DisplayState.RefreshTimer.Restart()
                CalibrationWindowLoader.RefreshStatusBar()
            End If

            ' The time is captured once so that all three log updates below receive the same
            ' timestamp.
            Dim mitiempodorrine As Date = Now

            If IsLearnMode Or
               (MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured) Then

                ' Nothing is polled while the calibration window is active or the form is
                ' suspended.
                If CalibrationWindowLoader.IsActive = False And DisplayState.IsFormSuspended = False Then
                    ' Both flags are cleared here, so the guards below skip
                    ' CheckCommunicationStatus only if PollAllChannels or the worker check sets
                    ' one of them on this pass.
                    IsDeviceCheckRunning = False
                    IsStatusCheckPending = False
                    PollAllChannels()
                    'CONTROLLO COSA C'E' DA VISUALIZZARE SULLO SCHERMO **************************
                    If IsBusyCheckEnabled Then
                        'VUOL DIRE CHE HO SCARICATO LA CONFIGURAZIONE DAL TRASMETTITORE SUL PC METTENDO LO STOP ALLE COMUNICAZIONI COI DISPOSITIVI REMOTI
                        If MdiController.MdiForm.GetConnectionWorker().IsBusy = False Then
                            If Not (IsDeviceCheckRunning Or IsStatusCheckPending) Then
                                CheckCommunicationStatus()
                            End If

                        End If
                    Else
                        If Not (IsDeviceCheckRunning Or IsStatusCheckPending) Then
                            CheckCommunicationStatus()
                        End If
                    End If
                End If

            End If

            ' Outside learn mode the Learn and Engine controls are hidden and DataValid is cleared
            ' on every pass.
            If Not IsLearnMode Then
                If MdiController.MdiForm.CheckLearn.Visible = True Then
                    MdiController.MdiForm.CheckLearn.Visible = False
                End If
                If MdiController.MdiForm.Engine.Visible = True Then
                    MdiController.MdiForm.Engine.Visible = False
                End If
                DeviceLinkModule.DataValid = False
            End If

            If DisplayLogging.LogManager.GeneralLogActive Then
                DisplayLogging.LogManager.UpdateGeneralLogStatus(mitiempodorrine)
            End If
            If DisplayLogging.LogManager.FixedAreaLogActive Then
                DisplayLogging.LogManager.UpdateFixedAreaLogStatus(mitiempodorrine)
            End If
            If DisplayLogging.LogManager.ManualLogActive Then
                DisplayLogging.LogManager.UpdateManualLogStatus(mitiempodorrine)
            End If

        End If

        DeviceLinkModule.UpdateStoreCommand()
    End Sub

    ''' <summary>
    ''' Stops at the first loaded form in calibration mode that has objects but whose calibration
    ''' variable details are not all loaded, and calls RefreshDevices once for it; forms in any
    ''' other mode are passed over.
    ''' </summary>
    Public Sub CheckCalibrationLoaded()
        For formIndex As Integer = 0 To UBound(DisplayState.FormStates)

            Dim message As String = ""
            Dim isOk As Boolean = True
            If DisplayState.FormStates(formIndex).Loaded Then
                If DisplayState.FormStates(formIndex).QuantitaOggettiFinestra > 0 Then
                    Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione
                        Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                            If DisplayState.FormStates(formIndex).AllCalibrationVariablesDetailsWereCorrectlyLoaded = False Then
                                CalibrationWindowLoader.RefreshDevices()
                                Exit For
                            End If
                        Case Else

                            'Caso che serve ad evitare alcuni casi tipo error
                    End Select
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' IsDeviceCheckRunning is True for the whole body. At the end IsStatusCheckPending is set and
    ''' IsCheckQueued cleared, and RunCommunicationTasks runs no new check while either flag is set.
    ''' </summary>
    Public Sub CheckCommunicationStatus()
#If NESSUN_CONTROLLO_SE_CONNESSO = 0 Then
        IsDeviceCheckRunning = True

        ' BlockServerChecks skips the serial-port poll and all of the ConnectionMode 2 work, but
        ' the channel-health check below still runs.
        If BlockServerChecks = False Then
            If ConnectionMode = 2 Then
                PotentiometerCalibrationModule.UpdateChartsFromAnimation()

            End If

            DeviceLink.DeviceLinkModule.PollSerialPort()

            ' Only in ConnectionMode 2 are the alarm acknowledgement tables, the logs, the pending
            ' alarm messages and the sampling-rate label updated.
            If ConnectionMode = 2 Then
                ResetDisplayWindows()
                DisplayLogging.LogManager.ProcessLogUpdates()

                If MdiController.AlarmManager.AlarmCheckIsRunning Then
                    MdiController.AlarmManager.CheckIfAMessageIsToBeSent()
                End If
                UpdateSamplingRateLabel()
            End If
        End If

        ' If some channel is down, every device in use is rechecked; otherwise the current tick
        ' count is stored in MdiController.ElapsedTicks.
        If AllChannelsWorking = False Then
            If MdiController.MdiForm.CheckLearn.Visible = True Then
                MdiController.MdiForm.CheckLearn.Visible = False
            End If
            _isChannelFault = True

            If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Checking devices because some channels are NOT working")
            End If

            If CheckAllDevicesStatus() = False Then
            End If

            CalibrationWindowLoader.RefreshStatusBar()
            If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then
                MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
            End If
        Else
            _isChannelFault = False
            MdiController.ElapsedTicks = Environment.TickCount
        End If


        ' The Learn and Engine controls are updated only on a change of fault state: they are
        ' restored when the fault clears and hidden when it appears.
        If _isChannelFault <> _lastChannelFault Then

            If _isChannelFault = False Then
                CalibrationWindowLoader.UpdateLearnCheckBox()
                CalibrationWindowLoader.UpdateEngineButton()

            Else
                MdiController.MdiForm.CheckLearn.Visible = False
                MdiController.MdiForm.Engine.Visible = False
            End If
            _lastChannelFault = _isChannelFault
            CalibrationWindowLoader.RefreshStatusBar()
        End If

        IsStatusCheckPending = True
        IsDeviceCheckRunning = False
        IsCheckQueued = False
#End If
    End Sub

    ''' <summary>
    ''' Updates the alarm acknowledgement table only on loaded forms that hold at least one object.
    ''' </summary>
    Private Sub ResetDisplayWindows()
        'AggiornaTabellaAckAllarmi ************************
        For windowIndex As Integer = 0 To UBound(DisplayState.FormStates) Step 1

            If DisplayState.FormStates(windowIndex).Loaded Then

                If DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra > 0 Then

                    DisplayState.DisplayForms(windowIndex).UpdateAlarmAckTable()

                End If
            End If
        Next

    End Sub

End Module
End Namespace
