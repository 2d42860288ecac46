' A settings dialog for ASAP3 communication. It lists the machine's COM ports and shows the serial
' port, baud rate choice, transport type, TCP port and calibration flag held in Asap3MainModule.
' While the controls are filled the form is disabled, so the change handlers ignore the events
' that filling raises. Once the form is enabled, each user pick is written straight into
' Asap3MainModule. OK saves the port and baud index to the general settings and the transport, TCP
' port and calibration flag to the device XML, then closes. Cancel or Escape reloads the saved
' port and baud index, undoing the live edits, and closes.
Imports GallaNor.MathModule
Imports LandaVik
Imports RemoteDeviceManagementInterface
Imports Asap3ClassLibrary.Asap3Shared
Imports TalvaLor
Imports ECTDbClassLibrary
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports Asap3App

Namespace Asap3
Public Class FrmSetCom
	''' <summary>
	''' Set only after loading finishes, so an Escape pressed earlier does not cancel.
	''' </summary>
	Private IsFrmLoaded As Boolean
	Private Sub frmSetCom_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
		Carico_lingua_form(Asap3MainModule.MenuDataSet, Asap3MainModule.LanguageCode, Me, Me.Name, False)
		ListaCOM_ASAP.Items.Clear()
		' Item 0 is the entry selected whenever the stored port cannot be shown, paired with a
		' SerialPortAddress of -1.
		ListaCOM_ASAP.Items.Add(" -")

		Dim sp As String
		' Only names starting with "COM" are added, so every item after the first has the "COMn"
		' form that the loading and selection code relies on.
		For Each sp In My.Computer.Ports.SerialPortNames
			If sp.StartsWith("COM") Then
				ListaCOM_ASAP.Items.Add(sp)
			End If
		Next sp
		Call Gestione_frmSetCom_LOAD_FRMSETCOM()
		IsFrmLoaded = True
	End Sub

	Private Sub frmSetCom_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown
		Select Case eventArgs.KeyCode
			Case (System.Windows.Forms.Keys.Escape)
				If IsFrmLoaded Then
					Call Gestione_frmSetCom_CANCEL()
				End If
		End Select
	End Sub

	''' <summary>
	''' Toggles the port list and all six baud rate buttons together.
	''' </summary>
	Public Sub AbilitaDisabilitaSeriali(ByVal valore As Boolean)
		ListaCOM_ASAP.Enabled = valore
		BaudRateASAP_0.Enabled = valore
		BaudRateASAP_1.Enabled = valore
		BaudRateASAP_2.Enabled = valore
		BaudRateASAP_3.Enabled = valore
		BaudRateASAP_4.Enabled = valore
		BaudRateASAP_5.Enabled = valore
	End Sub

	Public Sub Gestione_frmSetCom_CHANGE_COM_ASAP(ByVal index As Integer)
		' During loading Me.Enabled is False, so values set by the form itself never reach
		' Asap3MainModule.
		If Me.Enabled = True Then
			Asap3MainModule.SerialPortAddress = index
		End If
	End Sub

	Public Sub Gestione_frmSetCom_CHANGE_BAUD_ASAP(ByVal index As Integer)
		If Me.Enabled = True Then
			Asap3MainModule.SerialBaudRateIndex = index
		End If
	End Sub

	Public Sub Gestione_frmSetCom_EXIT()

		Asap3MainModule.GeneralSettings.SetGeneralSetting("ASAPSerialPortAddress", New AppLevelECTSetting(Asap3MainModule.SerialPortAddress.ToString()))
		Asap3MainModule.GeneralSettings.SetGeneralSetting("ASAPSerialPortBaudRate", New AppLevelECTSetting(Asap3MainModule.SerialBaudRateIndex.ToString()))

		' An unchecked TCP option gives 0 (Rs232) and a checked one gives 1 (tcpip); the same
		' number is saved as the "Type" setting.
		Dim CommunicationModeAsap As Integer = BoolToInt01(tcptypeAsap.Checked)
		Asap3MainModule.DevicesXml.Salva_Settaggi(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.DeviceAlterMode, Asap3MainModule.UserName, "ASAP3", "Type", CStr(CommunicationModeAsap), False, False)
		Select Case CommunicationModeAsap
			Case 0
				ASAP3CommunicationMode = Asap3ClassLibrary.Asap3Shared.Transport.Rs232
			Case 1
				ASAP3CommunicationMode = Asap3ClassLibrary.Asap3Shared.Transport.tcpip
		End Select

		Try
			' Val reads leading digits, so "5000x" gives 5000 and empty text gives 0. A number too
			' large for CInt throws and falls back to 22222.
			Asap3MainModule.TcpPort = CInt(Val(TCPPORTASAP.Text))
		Catch ex As Exception
			SuperDebugPrint(ex.Message)
			Asap3MainModule.TcpPort = 22222
		End Try

		' Ports outside 1024–49151 become 22222 before saving; for example, 80 is stored as 22222.
		If Asap3MainModule.TcpPort < 1024 Or Asap3MainModule.TcpPort > 49151 Then
			Asap3MainModule.TcpPort = 22222
		End If
		Asap3MainModule.DevicesXml.Salva_Settaggi(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.DeviceAlterMode, Asap3MainModule.UserName, "ASAP3", "Port", CStr(Asap3MainModule.TcpPort), False, False)

		Asap3MainModule.CalibrationEnabledFlag = BoolToInt01(CalibrationEnabled.Checked)
		Asap3MainModule.DevicesXml.Salva_Settaggi(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.DeviceAlterMode, Asap3MainModule.UserName, "ASAP3", "CalibrationEnabled", Asap3MainModule.CalibrationEnabledFlag.ToString.Trim, False, False)

		Call Me.Close()

	End Sub

	Public Sub Gestione_frmSetCom_CANCEL()
		' Reverts live edits to the last saved values. Text that fails to parse leaves 0.
		Integer.TryParse(Asap3MainModule.GeneralSettings.GetGeneralSetting("ASAPSerialPortAddress", "0").settingValue, Asap3MainModule.SerialPortAddress)
		Integer.TryParse(Asap3MainModule.GeneralSettings.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue, Asap3MainModule.SerialBaudRateIndex)
		Call Me.Close()
	End Sub

	Public Sub Gestione_frmSetCom_LOAD_FRMSETCOM()

		Dim c As Integer

		' Disabling the form makes every CheckedChanged and SelectedIndexChanged handler exit
		' while controls are set below.
		Me.Enabled = False

		CalibrationEnabled.Checked = (Asap3MainModule.CalibrationEnabledFlag = 1)

		Asap3MainModule.LoadAvailableComPorts(Asap3MainModule.AvailableComPorts)

		serialcomtypeAsap.Checked = (ASAP3CommunicationMode = Asap3ClassLibrary.Asap3Shared.Transport.Rs232)
		tcptypeAsap.Checked = (ASAP3CommunicationMode = Asap3ClassLibrary.Asap3Shared.Transport.tcpip)

		TCPPORTASAP.Text = CStr(Asap3MainModule.TcpPort)

		' SerialPortAddress is zero-based while AvailableComPorts is indexed by port number: an
		' address of 2 gives c = 3 and a search for "COM3".
		c = Asap3MainModule.SerialPortAddress + 1
		' A port number past the array's bound, a port flagged unavailable, or a name missing from
		' the list all fall back to item 0 and an address of -1.
		If c > UBound(Asap3MainModule.AvailableComPorts) Then
			ListaCOM_ASAP.SelectedIndex = 0
			Asap3MainModule.SerialPortAddress = -1
		Else
			If Asap3MainModule.AvailableComPorts(c) = False Then
				ListaCOM_ASAP.SelectedIndex = 0
				Asap3MainModule.SerialPortAddress = -1
			Else

				Dim Found As Boolean
				Found = False
				Dim o As Object
				For Each o In ListaCOM_ASAP.Items
					If o.ToString = ("COM" & Trim(Str(c))) Then
						ListaCOM_ASAP.SelectedItem = o
						Found = True
						Exit For
					End If
				Next o
				If Found = False Then
					ListaCOM_ASAP.SelectedIndex = 0
					Asap3MainModule.SerialPortAddress = -1
				End If
			End If
		End If

		' An index outside 0–5 leaves the baud buttons unchanged.
		Select Case Asap3MainModule.SerialBaudRateIndex
			Case 0
				BaudRateASAP_0.Checked = True
			Case 1
				BaudRateASAP_1.Checked = True
			Case 2
				BaudRateASAP_2.Checked = True
			Case 3
				BaudRateASAP_3.Checked = True
			Case 4
				BaudRateASAP_4.Checked = True
			Case 5
				BaudRateASAP_5.Checked = True
		End Select

		' The serial controls are editable only when IsAutoStartEnabled is True.
		Call AbilitaDisabilitaSeriali(Asap3MainModule.IsAutoStartEnabled)
		Me.Enabled = True

	End Sub

	Private Sub BaudRateASAP_0_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_0.CheckedChanged
		' Ignores the event when loading checks this button programmatically.
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(0)
	End Sub

	Private Sub BaudRateASAP_1_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_1.CheckedChanged
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(1)
	End Sub

	Private Sub BaudRateASAP_2_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_2.CheckedChanged
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(2)
	End Sub

	Private Sub BaudRateASAP_3_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_3.CheckedChanged
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(3)
	End Sub

	Private Sub BaudRateASAP_4_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_4.CheckedChanged
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(4)
	End Sub

	Private Sub BaudRateASAP_5_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BaudRateASAP_5.CheckedChanged
		If Me.Enabled = False Then Exit Sub
		Call Gestione_frmSetCom_CHANGE_BAUD_ASAP(5)
	End Sub

	Private Sub cmd_ok_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonOk.Click
		Call Gestione_frmSetCom_EXIT()
	End Sub

	Private Sub Cmd_esci_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonCancel.Click
		Call Gestione_frmSetCom_CANCEL()
	End Sub

	Private Sub ListaCOM_ASAP_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ListaCOM_ASAP.SelectedIndexChanged
		Dim StringaConCOM As String
		Dim StartPos As Integer
		Dim EndPos As Integer
		If Me.Enabled = False Then Exit Sub
		StringaConCOM = ""
		' "@" is appended as an end delimiter, so the text after "COM" is taken to the end: "COM3"
		' gives "3" and an address of 2. An empty result gives Val 0 and an address of -1.
		Call StringModule.EstrapolaStringaFraDelimitatori(1, ListaCOM_ASAP.SelectedItem.ToString & "@", "COM", "@", StringaConCOM, StartPos, EndPos, StringComparison.OrdinalIgnoreCase)
		Call Gestione_frmSetCom_CHANGE_COM_ASAP(CInt(Val(StringaConCOM)) - 1)
	End Sub

End Class
End Namespace
