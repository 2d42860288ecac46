' Runs the main MDI window of the ECU client. Initialize loads menus, language, user profile and
' device settings at startup. OnTimerTick, run on MainTime ticks, reads and clears flags on
' MainMenuMessaging.MainMenuMessenger and acts on them: window alignment, language change, window
' state, and resuming or suspending server communication. Module fields such as ConnectionState,
' IsOnlineMode and _lastCommCheckTick hold the connection status, which SetConnectionState shows
' as a traffic-light icon. RefreshInterfaceKey checks for keys on the interface and on a dongle
' through bingen.dll and sets up the Ekey button. UpdateDeviceStatusItem and PromptDeviceScan
' handle one device's status strip item.
Namespace EcuInterfaceControl
Module MainFormHelper
#Region "Local Variables"

	''' <summary>
	''' Image the Ekey button shows while enabled. SetKeyButtonEnabled(True) copies it onto the
	''' button, so it must be set before the button is re-enabled.
	''' </summary>
	Private _keyButtonImage As System.Drawing.Image = Nothing
	''' <summary>
	''' Mirrors whether Ekey is enabled. Only SetKeyButtonEnabled writes it, and RefreshInterfaceKey
	''' compares against it so the toolstrip is not relaid out when nothing changed.
	''' </summary>
	Private _keyButtonEnabled As Boolean = True
	''' <summary>
	''' Icon and tooltip set currently on Ekey: 1 key present with CrpOutputEnabled 0, 2 key present
	''' otherwise, 3 no key with CrpOutputEnabled 0, 4 no key otherwise, 0 key checks off. Image and
	''' tooltip are rebuilt only when this value changes.
	''' </summary>
	Private _keyButtonState As Integer = 0
	''' <summary>
	''' Last value applied by SetConnectionState: 1 online with fast polling, 2 while a resume is
	''' attempted, 4 offline. It starts at 0, so the first call with 1, 2 or 4 always redraws the
	''' icon.
	''' </summary>
	Public ConnectionState As Integer
	Public IsStandByRequested As Boolean
	Public RetryCount As Integer
	Public StartTickCount As Double
	Public IsOnlineMode As Boolean
	''' <summary>
	''' Interface-connected result from the previous RefreshInterfaceKey pass. isGoodInterface is
	''' queried only when the fresh result differs from this.
	''' </summary>
	Public _interfaceConnected As Boolean
	Public InterfaceKeyPresent As Boolean
	''' <summary>
	''' Dongle-connected result from the previous pass. dongleContainKeys is queried only when this
	''' value flips.
	''' </summary>
	Public _dongleConnected As Boolean
	Public _dongleHasKeys As Boolean
	Public HasAnyKey As Boolean
	''' <summary>
	''' Tick count in milliseconds of the last server reachability check. It is compared with
	''' StandByTimeout in OnTimerTick. ResumeCommunicationIfNeeded resets it after its retry loop so
	''' a check does not fire straight away.
	''' </summary>
	Public _lastCommCheckTick As Long
	''' <summary>
	''' Minimum milliseconds between reachability checks in OnTimerTick.
	''' </summary>
	Public StandByTimeout As Integer = 1000

#End Region

#Region "Declarations"

	''' <summary>
	''' The three bingen.dll calls are treated as true only when they return exactly 1.
	''' </summary>
	Private Declare Ansi Function isGoodInterface Lib "bingen.dll" () As Short
	Private Declare Ansi Function dongleContainKeys Lib "bingen.dll" () As Short
	Private Declare Ansi Function dongleIsConnected Lib "bingen.dll" () As Short
	Public Declare Ansi Function GetAsyncKeyState Lib "user32" (ByVal vKey As System.Windows.Forms.Keys) As Short
	Public Declare Ansi Function GetForegroundWindow Lib "user32" () As Integer

#End Region

#Region "Form Control"

	''' <summary>
	''' While startup runs, IsSafeMode is True. Only the online branch at the end clears it, so it
	''' stays True when IsOfflineMode is set.
	''' </summary>
	Public Sub Initialize()

		AppSession.DeviceSetupModule.IsSafeMode = True

		' Main and context menu data are loaded first because the localization call and every
		' ShowDataMessageBox in this module take them as arguments.
		Call GallaNor.EvneZa.CaricaFileMenu("ZenteVex", MenuData.MenuItems.MainMenuData)
		Call GallaNor.EvneZa.CaricaFileMenu("ECTCommon", MenuData.MenuItems.ContextMenuData)

		If Not AppSession.DeviceSetupModule.IsOfflineMode Then
			Call IxneLor.FormAndControlModule.Carico_lingua_form(MenuData.MenuItems.MainMenuData, AppSession.DeviceSetupModule.LanguageCode, My.Forms.frmMDI, My.Forms.frmMDI.Name, False)
		End If

		'Init memory interface
		AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()
		' Profile, dongle availability, device directory and settings save run in this order. The
		' directory step is skipped in offline mode.
		Call EctClientSupport.ClientHelpers.ResolveUserProfile()
		Call AppSession.DeviceSetupModule.CheckDongleAvailability()
		If Not AppSession.DeviceSetupModule.IsOfflineMode Then
			Call EctClientSupport.ClientHelpers.EnsureDeviceDirectory()
		End If
		Call AppSession.DeviceSetupModule.SaveDeviceSettings()
		If Not AppSession.DeviceSetupModule.IsOfflineMode Then
			' Online startup marks the session confirmed, refreshes menus and status bar, and
			' records StartTickCount before leaving safe mode.
			AppSession.DeviceSetupModule.IsConfirmed = True
			Call MenuNavigation.MenuController.RefreshMenuVisibility()
			Call AppSession.DeviceSetupModule.UpdateStatusBarWithUserFile()
			Call DeviceSession.StatusBarUpdater.UpdateStatusBar()
			StartTickCount = My.Computer.Clock.TickCount
			AppSession.DeviceSetupModule.IsSafeMode = False
		Else
			' In offline mode CrpOutputEnabled ends as 0 when IsLoaded is True and 1 otherwise.
			' RefreshInterfaceKey uses this value to choose the key icon.
			AppSession.DeviceSetupModule.CrpOutputEnabled = 1
			If AppSession.DeviceSetupModule.IsLoaded Then
				AppSession.DeviceSetupModule.CrpOutputEnabled = 0
			End If
		End If

	End Sub

	''' <summary>
	''' Timer handler. It runs the icon animation, opens the initial menu once, then processes
	''' one-shot messenger flags. Each flag is cleared before it is acted on, so each request runs
	''' once. Connection housekeeping comes last.
	''' </summary>
	Public Sub OnTimerTick()

		Try
			' The lightning icon is shown for the first 1000 ms of AnimationStopwatch and the
			' stopwatch is then stopped. Exceptions here are ignored so this icon step cannot
			' abort the rest of the tick.
			If My.Forms.frmMDI IsNot Nothing AndAlso My.Forms.frmMDI.Visible AndAlso Constants.DeviceHelpers.AnimationStopwatch IsNot Nothing AndAlso Constants.DeviceHelpers.AnimationStopwatch.IsRunning Then

				If Constants.DeviceHelpers.AnimationStopwatch.ElapsedMilliseconds < 1000 Then
					My.Forms.frmMDI.Icon = My.Resources.lightningico
				Else
					Constants.DeviceHelpers.AnimationStopwatch.Stop()
				End If

			End If
		Catch ex As Exception
		End Try

		' And is not short-circuit here, but all operands are plain reads. Clearing IsHidden
		' ensures NavigateToProgramMenu runs only once per hide request.
		If My.Forms.frmMDI.Enabled AndAlso (MainMenuMessaging.MainMenuMessenger.IsHidden And Not AppSession.DeviceSetupModule.IsStartupComplete) Then
			MainMenuMessaging.MainMenuMessenger.IsHidden = False
			Call NavigateToProgramMenu()
		End If

		' With ProtocolVersion 2, a tick only sends NotifyMainMenu(1) and moves to 3. The normal
		' handling in Case Else starts from the next tick.
		Select Case MainMenuMessaging.MainMenuMessenger.ProtocolVersion

			Case 2

				Call MainMenuMessaging.MainMenuMessenger.NotifyMainMenu(1)
				MainMenuMessaging.MainMenuMessenger.ProtocolVersion = 3

			Case Else

				' The maximize request is consumed even when IsEnabledByUser is False; then the
				' form is simply not maximized.
				If MainMenuMessaging.MainMenuMessenger.IsInitialized Then
					MainMenuMessaging.MainMenuMessenger.IsInitialized = False
					If MainMenuMessaging.MainMenuMessenger.IsEnabledByUser Then
						MainMenuMessaging.MainMenuMessenger.IsEnabledByUser = False
						Call IxneLor.FormAndControlModule.MaximizeFormWithCeiling(System.Windows.Forms.Screen.FromControl(My.Forms.frmMDI), My.Forms.frmMDI, MainMenuMessaging.MainMenuMessenger.LastStatusCode)
					End If
				End If

				Dim bDumyParameter As Boolean

				' Each of the four alignment requests aligns the form one way and then exports the
				' page saved under MemoryInterface/CurrentPage. bDumyParameter is reset to False
				' before every read of that setting.
				If MainMenuMessaging.MainMenuMessenger.IsTopAlignRequested Then
					MainMenuMessaging.MainMenuMessenger.IsTopAlignRequested = False
					Call IxneLor.FormAndControlModule.TryTopAlignment(My.Forms.frmMDI, MainMenuMessaging.MainMenuMessenger.PendingMessageCount)
					bDumyParameter = False
					Call MemoryInterfaceIO.WorkspaceTransfer.ExportPage(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", bDumyParameter))
				End If

				If MainMenuMessaging.MainMenuMessenger.IsConnected Then
					MainMenuMessaging.MainMenuMessenger.IsConnected = False
					Call IxneLor.FormAndControlModule.TryLeftAlignment(My.Forms.frmMDI, MainMenuMessaging.MainMenuMessenger.MaxRetryLimit)
					bDumyParameter = False
					Call MemoryInterfaceIO.WorkspaceTransfer.ExportPage(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", bDumyParameter))
				End If

				If MainMenuMessaging.MainMenuMessenger.IsTimeoutExpired Then
					MainMenuMessaging.MainMenuMessenger.IsTimeoutExpired = False
					Call IxneLor.FormAndControlModule.TryHeightAlignment(My.Forms.frmMDI, MainMenuMessaging.MainMenuMessenger.ErrorLevel)
					bDumyParameter = False
					Call MemoryInterfaceIO.WorkspaceTransfer.ExportPage(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", bDumyParameter))
				End If

				If MainMenuMessaging.MainMenuMessenger.IsUpdatePending Then
					MainMenuMessaging.MainMenuMessenger.IsUpdatePending = False
					Call IxneLor.FormAndControlModule.TryWidthAlignment(My.Forms.frmMDI, MainMenuMessaging.MainMenuMessenger.SelectedPageIndex)
					bDumyParameter = False
					Call MemoryInterfaceIO.WorkspaceTransfer.ExportPage(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", bDumyParameter))
				End If

				' MainTime is stopped while ResumeCommunicationIfNeeded runs, because that call
				' can block for up to 30 attempts with a 1 s sleep each. MainTime is restarted
				' only when RefreshTimer is not enabled; otherwise it stays off after this tick.
				My.Forms.frmMDI.MainTime.Enabled = False

				Call ResumeCommunicationIfNeeded()

				If Not Constants.DeviceHelpers.RefreshTimer.Enabled Then

					My.Forms.frmMDI.MainTime.Enabled = True

					' Priority order: a read-only request (language change) first, then a dirty
					' request (window state), and only when neither is pending the connection
					' housekeeping. At most one of the first two runs per tick.
					If MainMenuMessaging.MainMenuMessenger.IsReadOnlyMode Then
						MainMenuMessaging.MainMenuMessenger.IsReadOnlyMode = False
						Call MenuNavigation.MenuController.ChangeLanguage(MainMenuMessaging.MainMenuMessenger.SignalPriority)

					Else

						If MainMenuMessaging.MainMenuMessenger.IsDirty Then
							MainMenuMessaging.MainMenuMessenger.IsDirty = False

							' The window state is synced only while frmMDI is the only open form.
							If My.Application.OpenForms.Count = 1 Then

								Try

									' VB's And binds tighter than Or, so the state is applied only
									' when exactly one side is Minimized. Example: form Normal and
									' requested Maximized gives no change; form Normal and
									' requested Minimized minimizes it.
									If My.Forms.frmMDI.WindowState = System.Windows.Forms.FormWindowState.Minimized And GallaNor.ProcessAndWindowModule.NumeroInWindowState(MainMenuMessaging.MainMenuMessenger.RetryDelay) <> System.Windows.Forms.FormWindowState.Minimized Or
										My.Forms.frmMDI.WindowState <> System.Windows.Forms.FormWindowState.Minimized And GallaNor.ProcessAndWindowModule.NumeroInWindowState(MainMenuMessaging.MainMenuMessenger.RetryDelay) = System.Windows.Forms.FormWindowState.Minimized Then

										My.Forms.frmMDI.WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState(MainMenuMessaging.MainMenuMessenger.RetryDelay)

									End If

								Catch ex As Exception

									Call GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)

								End Try
							End If

						Else

							' Not online: state 4 and a status bar update are applied only when
							' ConnectionState is not already 4.
							If Not IsOnlineMode Then
								If ConnectionState <> 4 Then
									Call SetConnectionState(4)
									Call DeviceSession.StatusBarUpdater.UpdateStatusBar()
								End If
							Else

								' Online: the standby check and server probe run at most once per
								' StandByTimeout. Example: last check at tick 10000 with timeout
								' 1000 means the next one runs at a tick above 11000.
								If My.Computer.Clock.TickCount - _lastCommCheckTick > StandByTimeout Then

									Call GallaNor.CommonModuleAC.ValutoSeInibireStandBy()

									' The server is probed only while no forced resync is pending.
									' An unreachable server closes communication, shows the red
									' icon and refreshes menus.
									If Not MainMenuMessaging.MainMenuMessenger.IsSynced Then
										'verify if server is reachable
										If Not AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then

											'SERVER IRREACHABLE

											Call GallaNor.MessageModule.SendDebugMessage(6, "Unreacheable server - Closing communication")
											Call EctClientSupport.ClientHelpers.DisableCommunication()
											Call SetConnectionState(4)
											Call MenuNavigation.MenuController.RefreshMenusAndClearFlag()

										End If
									End If

									_lastCommCheckTick = My.Computer.Clock.TickCount

								End If

								' Called on every online tick, but it changes anything only when
								' ConnectionState is not already 1.
								Call ScheduleFastPoll()

							End If

							' The key button is re-evaluated only while no session is active.
							If Not MainMenuMessaging.MainMenuMessenger.IsSessionActive Then
								Call RefreshInterfaceKey()
							End If

						End If

					End If

				End If

		End Select

	End Sub

#End Region

#Region "Functions"

	''' <summary>
	''' Switches MainTime to a 150 ms interval and the green state. Because of the ConnectionState
	''' check this happens once per transition into state 1. The status bar is updated before the
	''' state changes.
	''' </summary>
	Public Sub ScheduleFastPoll()

		If Not AppSession.DeviceSetupModule.IsOfflineMode Then
			If IsOnlineMode AndAlso ConnectionState <> 1 Then
				My.Forms.frmMDI.MainTime.Interval = 150
				Call DeviceSession.StatusBarUpdater.UpdateStatusBar()
				Call SetConnectionState(1)
			End If
		End If

	End Sub

	''' <summary>
	''' Maps e to an icon: 1 green, 2 yellow, 4 red, with the tooltip taken from the matching button
	''' text. Any other e leaves eCandidate 0, so the image is kept and the tooltip is cleared.
	''' ConnectionState is still set to e. In offline mode nothing happens, ConnectionState
	''' included.
	''' </summary>
	Public Sub SetConnectionState(ByVal e As Short)

		'candidate connection icon
		Dim eCandidate As Short

		If Not AppSession.DeviceSetupModule.IsOfflineMode Then

			Dim eContentionIcon As String = ""

			If ConnectionState <> e Then

				Select Case e

					Case 1
						eCandidate = 3
						eContentionIcon = My.Forms.frmMDI.BUTTON_ONLINE.Text
					Case 2
						eCandidate = 2
						eContentionIcon = My.Forms.frmMDI.BUTTON_HANDSHAKE.Text
					Case 4
						eCandidate = 1
						eContentionIcon = My.Forms.frmMDI.BUTTON_OFFLINE.Text
				End Select

				Select Case eCandidate

					Case 1
						My.Forms.frmMDI.Line.Image = My.Resources._16c_semafororosso16x16
					Case 2
						My.Forms.frmMDI.Line.Image = My.Resources._16c_semaforogiallo16x16
					Case 3
						My.Forms.frmMDI.Line.Image = My.Resources._16c_semaforoverde16x16
				End Select

				My.Forms.frmMDI.Line.Tooltip = eContentionIcon
				' Line is re-enabled on every state change. OnUserActivity disables it on use, so
				' repeated clicks are ignored until the next change.
				My.Forms.frmMDI.Line.Enabled = True
				ConnectionState = e
			End If

		End If

	End Sub

	''' <summary>
	''' Reads "Default Language" from the registry, falling back to 0 on any read or conversion
	''' failure. Example: 9 becomes "L9"; Trim removes the leading space Str adds to positive
	''' numbers.
	''' </summary>
	Public Sub LoadLanguageSetting()

		Try
			AppSession.DeviceSetupModule.DefaultLanguage = CShort(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", 0))
		Catch ex As Exception
			AppSession.DeviceSetupModule.DefaultLanguage = 0
		End Try

		'Format Language with complete string (Lxxx)
		AppSession.DeviceSetupModule.LanguageCode = "L" + Trim(Str(AppSession.DeviceSetupModule.DefaultLanguage))

	End Sub

	''' <summary>
	''' Stores the current tick in ScaleFactor. For e = 0 it queues a toggle request if Line is
	''' enabled: ChannelId 1 (resume) when offline, 2 (suspend) when online.
	''' ResumeCommunicationIfNeeded carries it out on a later tick. Line stays disabled until
	''' SetConnectionState re-enables it. e is not modified.
	''' </summary>
	Public Sub OnUserActivity(ByRef e As Integer)

		EctClientSupport.ClientHelpers.ScaleFactor = My.Computer.Clock.TickCount

		Select Case e

			Case 0

				If My.Forms.frmMDI.Line.Enabled Then
					If Not IsOnlineMode Then
						MainMenuMessaging.MainMenuMessenger.ChannelId = 1
					Else
						MainMenuMessaging.MainMenuMessenger.ChannelId = 2
					End If

					My.Forms.frmMDI.Line.Enabled = False

				End If

		End Select

	End Sub

	''' <summary>
	''' Returns True only when the device is known and its application line string equals the string
	''' for line type code 4. An unknown name returns False without indexing DevIDVAR.
	''' </summary>
	Public Function IsDeviceInApplicationLine(ByVal devname_e As String) As Boolean

		If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(devname_e) = True Then

			If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_e).LineString_Application = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then

				Return True

			Else

				Return False

			End If

		Else

			Return False

		End If

	End Function

	''' <summary>
	''' Builds colors, text and tooltip for the first item of the strip and tags it with the device
	''' name. Returns True only when online, the static table start address is OK, and both line and
	''' bitrate states are good. An empty name exits with the Boolean default False. Other names are
	''' assumed present in DevIDVAR.
	''' </summary>
	Public Function UpdateDeviceStatusItem(e As System.Windows.Forms.StatusStrip, devname_m As String) As Boolean

		Dim glColorBackGround_Normal As Color = Color.WhiteSmoke

		Dim szConnBitRate_e As String = ""
		Dim szConnBitString_e As String = ""
		Dim sItemText As String = ""
		Dim sToolTipText As String = ""
		Dim eReturn As Boolean = True

		Dim EBackColorEnuchn As System.Drawing.Color
		Dim EForeColorEnuchn As System.Drawing.Color

		Dim szSourceErrorString As String
		Dim szSourceVersionString As String
		Dim szExtendedCanIdAddon As String

		Dim bItemChanged As Boolean

		If devname_m = "" Then

			Exit Function

		End If

		' Refreshes the device's static table start address before its fields are read below.
		Call AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(IsOnlineMode, devname_m, True, True)

		' SourceError code 1 adds both firmware IDs to the tooltip, and 2 adds an unknown-ID
		' marker. Other positive values leave just "FW error: ". Any error switches the version
		' marker from "?" to "?FW".
		If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).SourceError > 0 Then

			szSourceErrorString = "FW error: "

			Select Case AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).SourceError

				Case 1

					szSourceErrorString &= vbCrLf & "DEV FW ID:" & AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).SourceIDValue & vbCrLf & "ECU FW ID:" & AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).SourceErrorText

				Case 2

					szSourceErrorString &= "DEV FW ID ?"

			End Select

			szSourceVersionString = "?FW"

		Else

			szSourceErrorString = ""
			szSourceVersionString = "?"

		End If

		szExtendedCanIdAddon = ""
		If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).App_Extended_CAN_Id_Flag = True Then

			szExtendedCanIdAddon = " (29BIT)"

		End If

		' Three cases follow: online with a valid address (normal or warning colors), online
		' without one (always warning colors, False), and not online (colors by state, always
		' False).
		If IsOnlineMode Then

			If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).StaticTableStartAddress.IsOK() Then

				If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineState_Application = False Then

					' "!" is placed on both sides of a failing field. Example: line "CAN" with a
					' bad line state gives ",!CAN!".
					szConnBitString_e = "!"

				Else

					szConnBitString_e = ""

				End If
				If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRateState_Application = False Then

					szConnBitRate_e = "!"

				Else

					szConnBitRate_e = ""

				End If

				If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineState_Application = False Or AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRateState_Application = False Then

					EBackColorEnuchn = Color.Yellow
					EForeColorEnuchn = Color.Red

					eReturn = False

				Else

					EBackColorEnuchn = glColorBackGround_Normal
					EForeColorEnuchn = Color.Black

				End If

				Dim szAddonString_m As String = ""

				' The bitrate is appended only for lines not of type code 4. Example: Ask 2016,
				' Answer 2024, 29-bit, line CAN, bitrate 500, all good gives "ID 0x7E0,0x7E8
				' (29BIT),CAN,500".
				If Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then

					szAddonString_m = "," & szConnBitRate_e & Trim(Str(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRate_Application)) & szConnBitRate_e

				End If

				sItemText = "ID 0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AskBaseCANId_Application) & ",0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AnswerBaseCANId_Application) & szExtendedCanIdAddon & "," & szConnBitString_e & Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) & szConnBitString_e & szAddonString_m

				sToolTipText = szSourceErrorString 'szSourceErrorString is "" at no errror

			Else

				' Without a valid static table address the item is always yellow on red, and the
				' text carries the version marker after "ID".
				EBackColorEnuchn = Color.Yellow
				EForeColorEnuchn = Color.Red

				If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineState_Application = False Then

					szConnBitString_e = "!"

				Else

					szConnBitString_e = ""

				End If
				If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRateState_Application = False Then

					szConnBitRate_e = "!"

				Else

					szConnBitRate_e = ""

				End If

				Dim szAddonString_m As String = ""

				If Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then

					szAddonString_m = "," & szConnBitRate_e & Trim(Str(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRate_Application)) & szConnBitRate_e

				End If

				sItemText = "ID  " & szSourceVersionString & "  0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AskBaseCANId_Application) & ",0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AnswerBaseCANId_Application) & szExtendedCanIdAddon & "," & szConnBitString_e & Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) & szConnBitString_e & szAddonString_m

				sToolTipText = szSourceErrorString 'szSourceErrorString is "" at no errror

				eReturn = False

			End If
		Else

			' Not online: colors still follow line and bitrate states, but the function returns
			' False.
			If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineState_Application = False Then

				szConnBitString_e = "!"

			Else

				szConnBitString_e = ""

			End If
			If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRateState_Application = False Then

				szConnBitRate_e = "!"

			Else

				szConnBitRate_e = ""

			End If

			If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineState_Application = False Or AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRateState_Application = False Then

				EBackColorEnuchn = Color.Yellow
				EForeColorEnuchn = Color.Red

			Else

				EBackColorEnuchn = glColorBackGround_Normal
				EForeColorEnuchn = Color.Black

			End If

			Dim szAddonString_m As String = ""

			If Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LandaVik.LorneNex.CommunicationLineType)) Then

				szAddonString_m = "," & szConnBitRate_e & Trim(Str(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).BitRate_Application)) & szConnBitRate_e

			End If

			sItemText = "ID  " & szSourceVersionString & "  0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AskBaseCANId_Application) & ",0x" & Hex(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).DB_AnswerBaseCANId_Application) & szExtendedCanIdAddon & "," & szConnBitString_e & Trim(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(devname_m).LineString_Application) & szConnBitString_e & szAddonString_m

			sToolTipText = szSourceErrorString 'szSourceErrorString is "" at no errror

			eReturn = False

		End If

		' Only properties that differ are written, and the strip is refreshed only if one of them
		' changed. A Tag change alone does not refresh. Exceptions, such as an empty Items
		' collection, are ignored.
		Try

			With e.Items(0)

				If (.BackColor <> EBackColorEnuchn) Then

					.BackColor = EBackColorEnuchn

					bItemChanged = True

				End If

				If (.ForeColor <> EForeColorEnuchn) Then

					.ForeColor = EForeColorEnuchn

					bItemChanged = True

				End If
				If (.Text <> sItemText) Then

					.Text = sItemText

					bItemChanged = True

				End If
				If (.ToolTipText <> sToolTipText) Then

					.ToolTipText = sToolTipText

					bItemChanged = True

				End If
				If (CStr(.Tag) <> devname_m) Then

					.Tag = devname_m

				End If

			End With

		Catch ex As Exception
		End Try

		If bItemChanged Then

			e.Refresh()

		End If

		Return eReturn

	End Function

	''' <summary>
	''' The item's Tag holds the device name set by UpdateDeviceStatusItem, and a non-empty tooltip
	''' is its firmware error text. For ElfOriented devices the user is asked (message 300) whether
	''' to scan. Failure shows 301; success shows 302 or 303 depending on bMidOrFinalValue, with the
	''' CAN ID.
	''' </summary>
	Public Sub PromptDeviceScan(ByVal item As System.Windows.Forms.ToolStripItem)

		Dim sDevname As String = CStr(item.Tag)

		If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(sDevname).ElfOriented = True Then

			'if device not yet loaded->asks user whether to load it
			If item.ToolTipText <> "" Then

				Dim eAskMessage(0) As String

				eAskMessage(0) = item.ToolTipText
				If UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, 300, eAskMessage) = MsgBoxResult.Yes Then
					Dim eCanID As String = ""
					Dim eParameter As Int32 = 0
					Dim bMidOrFinalValue As Boolean
					If AppSession.DeviceSetupModule.ScanForDevice.ScanForDevices(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj, AppSession.DeviceSetupModule.DevicesXml, MainMenuMessaging.MainMenuMessenger.GetProgrammerWindowName(), AppSession.DeviceSetupModule.AlterDevice, sDevname, eCanID, eParameter, bMidOrFinalValue) = False Then

						Call UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Exclamation, 301, Nothing)

					Else

						If bMidOrFinalValue = True Then

							Call UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Exclamation, 302, New String() {eCanID})

						Else

							Call UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Exclamation, 303, New String() {eCanID})

						End If

					End If

				End If

			End If

		End If

	End Sub

	''' <summary>
	''' Returns Ok at once when already online. Otherwise it shows yellow, enables communication and
	''' returns EnableCommunication's result. In offline mode the message flag is always True.
	''' Outside offline mode, a No result with eShowMessage False shows message 1000.
	''' ScheduleFastPoll then turns green only if IsOnlineMode is now True.
	''' </summary>
	Public Function AskResumeCommunication(Optional ByVal eShowMessage As Boolean = False) As MsgBoxResult

		If IsOnlineMode Then

			Return MsgBoxResult.Ok

		Else

			Call SetConnectionState(2)

			Dim eReturn As MsgBoxResult

			If AppSession.DeviceSetupModule.IsOfflineMode Then

				eReturn = EctClientSupport.ClientHelpers.EnableCommunication("", True)

			Else

				eReturn = EctClientSupport.ClientHelpers.EnableCommunication("", eShowMessage)

			End If

			If Not AppSession.DeviceSetupModule.IsOfflineMode Then

				If eShowMessage = False Then

					If eReturn = MsgBoxResult.No Then

						Dim aDumyMsg(-1) As String

						Call UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 1000, aDumyMsg)

					End If

				End If

				Call MenuNavigation.MenuController.RefreshMenusAndClearFlag()

			End If

			Call ScheduleFastPoll()

			Return eReturn

		End If

	End Function

	''' <summary>
	''' Acts only when online: shows red first, then disables communication. Menus are refreshed
	''' outside offline mode.
	''' </summary>
	Public Sub SuspendCommunication()

		If IsOnlineMode Then

			Call SetConnectionState(4)

			'close communications with the server
			Call EctClientSupport.ClientHelpers.DisableCommunication()

			If Not AppSession.DeviceSetupModule.IsOfflineMode Then
				Call MenuNavigation.MenuController.RefreshMenusAndClearFlag()
			End If

		End If

	End Sub

	''' <summary>
	''' The menu last opened decides whether the key button may be enabled. Key detection runs only
	''' when EncryptionFlag is 1. Otherwise the button is disabled and the state is reset to 0, so
	''' icons are rebuilt when the flag returns.
	''' </summary>
	Public Sub RefreshInterfaceKey()

		Dim bPreviousEnabled As Boolean = _keyButtonEnabled
		Dim bEnableKey As Boolean = True

		Select Case MenuNavigation.MenuController.LastMenuName

			Case "programmenu", "transmitmainmapmenu", "transmitsetupmapmenu", "transmitlearnmapmenu"

				If DeviceTools.DeviceGridSelection.IsUpdateRequired Then
					bEnableKey = True
				Else
					bEnableKey = False
				End If

			Case "HDRCRPmenu", "settingsmenu"

				bEnableKey = True

			Case Else

				bEnableKey = False

		End Select

		If AppSession.DeviceSetupModule.EncryptionFlag = 1 Then

			If IsOnlineMode Then
				' The key is re-queried only when the interface connects. The client-to-server
				' call with True runs before isGoodInterface. A disconnect clears the key flag.
				Dim bInterfaceConnected As Boolean = AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata()
				If bInterfaceConnected <> _interfaceConnected Then
					If bInterfaceConnected Then
						Call AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(True)
						InterfaceKeyPresent = (isGoodInterface() = 1)
					Else
						InterfaceKeyPresent = False
					End If
				End If
				_interfaceConnected = bInterfaceConnected
			Else
				_interfaceConnected = False
				InterfaceKeyPresent = False
			End If

			' When no dongle is available, the last dongle values are kept unchanged.
			If AppSession.DeviceSetupModule.IsDongleAvailable Then
				Dim bDongleConnected As Boolean = (dongleIsConnected() = 1)
				If bDongleConnected <> _dongleConnected Then
					If bDongleConnected Then
						_dongleHasKeys = (dongleContainKeys() = 1)
					Else
						_dongleHasKeys = False
					End If
				End If
				_dongleConnected = bDongleConnected
			End If

			HasAnyKey = InterfaceKeyPresent Or _dongleHasKeys

			If HasAnyKey Then

				If AppSession.DeviceSetupModule.CrpOutputEnabled = 0 Then
					If _keyButtonState <> 1 Then
						' The image is swapped with the button disabled and then restored to its
						' earlier enabled state. This way SetKeyButtonEnabled(True) shows the new
						' image. In states 3 and 4 the button stays disabled.
						Call SetKeyButtonEnabled(False)
						_keyButtonImage = My.Resources.add_key_icon
						My.Forms.frmMDI.Ekey.Tooltip = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMDI", "BUTTON_INTERFACEKEY_EXISTS_AND_ENABLED", Nothing)
						Call SetKeyButtonEnabled(bPreviousEnabled)
						_keyButtonState = 1
						Call RefreshToolStrip()
					End If
				Else
					If _keyButtonState <> 2 Then
						Call SetKeyButtonEnabled(False)
						_keyButtonImage = My.Resources.remove_key_icon
						My.Forms.frmMDI.Ekey.Tooltip = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMDI", "BUTTON_INTERFACEKEY_EXISTS_BUT_DISABLED", Nothing)
						Call SetKeyButtonEnabled(bPreviousEnabled)
						_keyButtonState = 2
						Call RefreshToolStrip()
					End If
				End If

				' Menu-based enablement applies only when a key exists. Without one the button is
				' never enabled here.
				If _keyButtonEnabled <> bEnableKey Then
					Call SetKeyButtonEnabled(bEnableKey)
					Call RefreshToolStrip()
				End If

			Else

				If AppSession.DeviceSetupModule.CrpOutputEnabled = 0 Then
					If _keyButtonState <> 3 Then
						Call SetKeyButtonEnabled(False)
						_keyButtonImage = My.Resources.add_key_icon_grayscale
						My.Forms.frmMDI.Ekey.Tooltip = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMDI", "BUTTON_INTERFACEKEY_DOES_NOT_EXIST_BUT_IS_ENABLED", Nothing)
						_keyButtonState = 3
						Call RefreshToolStrip()
					End If
				Else
					If _keyButtonState <> 4 Then
						Call SetKeyButtonEnabled(False)
						_keyButtonImage = My.Resources.remove_key_icon_grayscale
						My.Forms.frmMDI.Ekey.Tooltip = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMDI", "BUTTON_INTERFACEKEY_DOES_NOT_EXIST_AND_DISABLED", Nothing)
						_keyButtonState = 4
						Call RefreshToolStrip()
					End If
				End If

			End If

		Else

			Call SetKeyButtonEnabled(False)
			_keyButtonState = 0
			Call RefreshToolStrip()

		End If

	End Sub

	''' <summary>
	''' Disabling also removes the image. Enabling restores _keyButtonImage.
	''' </summary>
	Public Sub SetKeyButtonEnabled(ByVal e As Boolean)

		If e Then
			_keyButtonEnabled = True
			My.Forms.frmMDI.Ekey.Image = _keyButtonImage
			My.Forms.frmMDI.Ekey.Enabled = True
		Else
			_keyButtonEnabled = False
			My.Forms.frmMDI.Ekey.Image = Nothing
			My.Forms.frmMDI.Ekey.Enabled = False
		End If

	End Sub

	Public Sub RefreshToolStrip()

		'ALL IN PROCEDURE TO DISPLAY TOOLSTRIP CORRECTLY
		My.Forms.frmMDI.MainToolStripDev.RecalcLayout()
		My.Forms.frmMDI.MainToolStripDev.Refresh()

	End Sub

	''' <summary>
	''' IsSynced forces a reconnect: communication is suspended, any queued ChannelId is dropped,
	''' and the form is disabled for up to 30 attempts 1 s apart. An attempt succeeds only if
	''' AskResumeCommunication returns Ok and the server is reachable. Otherwise it suspends again,
	''' logs the failure and sleeps. The UI thread is blocked throughout.
	''' </summary>
	Public Sub ResumeCommunicationIfNeeded()

		Dim m_nNoTentativi As Int32

		If MainMenuMessaging.MainMenuMessenger.IsSynced Then
			MainMenuMessaging.MainMenuMessenger.IsSynced = False

			Call GallaNor.MessageModule.SendDebugMessage(6, "Resuming communication ...")

			Call SuspendCommunication()

			MainMenuMessaging.MainMenuMessenger.ChannelId = 0

			'disable the application
			My.Forms.frmMDI.Enabled = False

			For m_nNoTentativi = 1 To 30
				If AskResumeCommunication(True) = MsgBoxResult.Ok Then

					'verify if server is reachable
					If Not AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then

						Call GallaNor.MessageModule.SendDebugMessage(6, "Unreacheable server ? ..")

						Call SuspendCommunication()

					Else

						Call GallaNor.MessageModule.SendDebugMessage(6, "Communication successfully resumed: " & m_nNoTentativi)

						Exit For

					End If

				End If

				Call GallaNor.MessageModule.SendDebugMessage(6, "Unable to resume communication: " & m_nNoTentativi)

				System.Threading.Thread.Sleep(1000)

			Next m_nNoTentativi

			'enable the application
			My.Forms.frmMDI.Enabled = True

			_lastCommCheckTick = My.Computer.Clock.TickCount

		End If

		' Carries out the toggle queued by OnUserActivity: 1 resumes, 2 suspends. ChannelId is
		' cleared first so each request runs once.
		Select Case MainMenuMessaging.MainMenuMessenger.ChannelId

			Case 1

				MainMenuMessaging.MainMenuMessenger.ChannelId = 0

				Call AskResumeCommunication()

			Case 2

				MainMenuMessaging.MainMenuMessenger.ChannelId = 0

				Call SuspendCommunication()

		End Select

	End Sub

	''' <summary>
	''' Opens the page saved under MemoryInterface/CurrentPage. It falls back to "programmenu" when
	''' the setting is empty or OpenMenu returns False.
	''' </summary>
	Public Sub NavigateToProgramMenu()

		Dim sUserInitialActivity As String
		Dim bDumyParameter As Boolean = False

		sUserInitialActivity = AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", bDumyParameter)

		If sUserInitialActivity <> "" Then

			If Not MenuNavigation.MenuController.OpenMenu(sUserInitialActivity) Then

				Call MenuNavigation.MenuController.OpenMenu("programmenu")

			End If

		Else

			Call MenuNavigation.MenuController.OpenMenu("programmenu")

		End If

	End Sub

#End Region

End Module
End Namespace
