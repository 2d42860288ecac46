' Fills the device editor's captions and tooltips, reads protocol descriptions for a tooltip,
' closes and tears down the editor, and copies kernel bit-rate choices into the open device's data
' set. Caption and tooltip texts come from VoceDiDatabaseMenu, keyed by a section (the form name,
' "frmDeviceEditor" or "ToolTip") and an entry key. Closing is split across two events:
' FormClosing decides whether the close goes ahead, and FormClosed then saves, disposes and ends
' the process. The two sync methods read the kernel combo boxes and write row 0 of
' "CommunicationLineSettings" (and, for some line types, "CANLineSettings") only when the stored
' text differs.
Imports System.IO
Imports ECTDbClassLibrary
Imports LandaVik
Imports LandaVik.LorneNex
Imports GallaNor
Imports IxdeLio
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports Startup
Imports DeviceEditorHost

Namespace CanIdEditor
	Partial Friend Class DeviceEditorForm
		Inherits Form


#Region "Private Sub"

		Private Sub SetupToolTips()

			Dim ToolTip As String

			' Clearing first means each call leaves KernelCombo with exactly two entries, KERNEL1
			' at index 0 and KERNEL2 at index 1, instead of appending duplicates.
			KernelCombo.Items.Clear()
			KernelCombo.Items.Add(VoceDiDatabaseMenu(SharedVars, Me.Name, "KERNEL1"))
			KernelCombo.Items.Add(VoceDiDatabaseMenu(SharedVars, Me.Name, "KERNEL2"))

			salvaToolStripMenuItem.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD2")
			validaIstantaneo.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD10")
			validaIstantaneo.ToolTipText = VoceDiDatabaseMenu(SharedVars, "ToolTip", "VALIDATE")
			ASAP2ToolStripMenuItem.ToolTipText = VoceDiDatabaseMenu(SharedVars, "ToolTip", "ASAP2")
			HTMLToolStripMenuItem.ToolTipText = VoceDiDatabaseMenu(SharedVars, "ToolTip", "HTML")
			BackToDeviceList.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_CMD5")
			ExpertMode.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_EXPERTMODE_OFF")
			SpecialFunctionToolStripMenuItem.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_SPECIAL_TABLES_MANAGEMENT")
			' Tab captions use the fixed section "frmDeviceEditor", so they do not depend on the
			' form's Name the way the menu captions above do.
			TabPageGeneral.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_GENERAL")
			TabPageScalings.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_SCALINGS")
			TabPageIncrements.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_INCREMENTS")
			TabPageGroups.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_GROUPS")
			TabPageChannels.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CHANNELS")
			TabPageVirtualChannels.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VIRTUALCHANNELS")
			TabPageCalibrations.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CALIBRATIONS")
			TabPageMemoryMap.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_MEMORYMAP")
			TabPageCalibrationTypes.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CALIBRATIONTYPES")
			TabPageCalibrationLimits.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_LIMITS")
			TabPageCalibrationValues.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VALUES")
			TabPageCalibrationCurves.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CURVES")
			TabPageCalibrationMaps.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_MAPS")
			TabPageCalibrationCuboids.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CUBOIDS")
			TabPageCalibrationSharedAxes.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES")

			' The generic protocol tooltip is set first and is replaced only when ReadProtocolInfo
			' returns text, so it stays when no info file or protocol table is found.
			GetToolTipComponent().SetToolTip(ProtocolTypeBox, VoceDiDatabaseMenu(SharedVars, "ToolTip", "PROTOCOLTYPE"))
			ToolTip = ReadProtocolInfo()
			If ToolTip <> "" Then GetToolTipComponent().SetToolTip(ProtocolTypeBox, ToolTip)

			GetToolTipComponent().SetToolTip(Me.EcuInfoBox, VoceDiDatabaseMenu(SharedVars, "ToolTip", "ECUINFO"))

		End Sub

		''' <summary>
		''' Builds a three-image list: index 0 is Good, 1 is ExclamationMark, 2 is Good again, so
		''' any code selecting images by index depends on this order.
		''' </summary>
		Private Sub LoadStatusImages()

			_iconList = New ImageList
			_iconList.Images.Clear()
			_iconList.Images.Add(My.Resources.Good)
			_iconList.Images.Add(My.Resources.ExclamationMark)
			_iconList.Images.Add(My.Resources.Good)

		End Sub
		''' <summary>
		''' Takes the "FileName" value from GetPseudoProgrammerRegistryValue and returns an empty
		''' string if it is empty or the file does not exist. Otherwise it reads "info.xml" from
		''' that file's folder and builds one "id = text" line per row of its "protocol" table. For
		''' example, a row with id "P1" and en_US "Fast" under a non-zero language gives "P1 = Fast"
		''' plus a newline.
		''' </summary>
		Private Shared Function ReadProtocolInfo() As String
			Dim InfoEcu As String = ""
			Dim FileName As String
			Dim PathName As String
			Dim ProgressFile As String
			Dim InfoDs As DataSet
			FileName = GetPseudoProgrammerRegistryValue("FileName")
			If FileName <> "" Then
				If File.Exists(FileName) = True Then
					PathName = IO.Path.GetDirectoryName(FileName)
					ProgressFile = IO.Path.Combine(PathName, "info.xml")
				Else
					Return InfoEcu
				End If
			Else
				Return InfoEcu
			End If
			If File.Exists(ProgressFile) = True Then
				Try
					InfoDs = New DataSet
					InfoDs.ReadXml(ProgressFile)
					If InfoDs.Tables.Contains("protocol") = True Then
						For Each rowx As DataRow In InfoDs.Tables("protocol").Rows
							Dim lang As String
							' Language 0 selects the it_IT column, and any other value selects
							' en_US.
							If SharedVars.extern_Selected_Language = 0 Then
								lang = "it_IT"
							Else
								lang = "en_US"
							End If
							' A row missing the chosen language column throws inside the Try; the
							' error is logged and the lines built before it are still returned.
							InfoEcu = InfoEcu & Convert.ToString(rowx("id")) & " = " & Convert.ToString(rowx(lang)) & Environment.NewLine
						Next
					End If
				Catch ex As Exception
					CommonModuleAC.SuperDebugPrintError(ex.Message)
				End Try
			End If
			Return InfoEcu
		End Function

		''' <summary>
		''' Uses the tooltip text already assigned to this TextBox and acts only once the device
		''' database is open and checked and the form is initialized. DirectCast requires the sender
		''' to be a TextBox.
		''' </summary>
		Private Sub ShowFieldToolTip(ByVal sender As Object, ByVal e As System.EventArgs)

			If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
				Dim textBox As TextBox
				Dim strings As String
				textBox = DirectCast(sender, TextBox)
				strings = GetToolTipComponent().GetToolTip(DirectCast(sender, Control))
				' The field's own tooltip text is shown for 30000 ms, that is 30 seconds, below the box:
				' Mono opens a tip shown without a place with its corner at the pointer, the box then
				' gets MouseLeave and the tip was hidden at once.
				GetToolTipComponent().Show(strings, textBox, 0, textBox.Height, 30000)
			End If

		End Sub

		''' <summary>
		''' Hides the tooltip shown by ShowFieldToolTip for the same box, under the same guard.
		''' </summary>
		Private Sub HideFieldToolTip(ByVal sender As Object, ByVal e As System.EventArgs)

			If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
				Dim textBox As TextBox
				textBox = DirectCast(sender, TextBox)
				GetToolTipComponent().Hide(textBox)
			End If

		End Sub

		Private Sub HandleFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

			' Str adds a leading space for positive numbers, so a tick count of 12345 logs
			' "STARTCLOSING 12.345".
			GallaNor.MessageModule.SendDebugMessage(3, "STARTCLOSING" & Str(My.Computer.Clock.TickCount / 1000.0))
			Dim cancel As Boolean
			' Keeps the incoming Cancel value so it can be restored when the close is allowed.
			cancel = e.Cancel
			' A False answer always cancels the close. Otherwise the original Cancel value is put
			' back, so a cancel already requested elsewhere still holds, and the editor's closing
			' routine runs.
			If ConfirmSaveAndPrepareClose() = False Then
				e.Cancel = True
			Else
				e.Cancel = cancel
				chiusura_frmDeviceEditor()
			End If

		End Sub

		Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

			Dim Lock As Boolean

			' Stopping the timer first keeps its ticks from running while the objects below are
			' disposed.
			GetMainTimer().Stop()
			CalibrationImporter.SetSaveControlsEnabled(False)

			'~~~salva se necessario~~~
			SharedVars.JalvaNoObj.MyWrite_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, ControlRegistry.Stack_frmDeviceEditorObj, LorneNex.DatabaseTypeEnum.DeviceDbf, StartupModule.GetDeviceSettingsPath(), Lock)

			ControlRegistry.Stack_frmDeviceEditorObj.Dispose()
			mWindowMessagingClass.Dispose()
			SharedVars.JalvaNoObj.Dispose()

			' Each remote-object step has its own Try, so a failure in one is logged and the
			' remaining steps still run.
			Try
				MyRemoteDatabaseManagementStartStopObj.EndRemoting()

			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			Try
				MyRemoteDatabaseManagementStartStopObj.Dispose()

			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			Try
				MyRemoteDatabaseManagementStartStopObj = Nothing
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			Try
				MyRemote32AgentStartStopObj.EndRemoting()
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			Try
				MyRemote32AgentStartStopObj.Dispose()
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			Try
				MyRemote32AgentStartStopObj = Nothing
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrintError(ex.Message)
			End Try

			MyBase.Dispose()

			' Environment.Exit ends the whole process with the startup exit code, so nothing after
			' this handler runs.
			Environment.[Exit](CInt(EditorStartup.Stack_ExitCode))

		End Sub

#End Region


#Region "Public Sub"

		''' <summary>
		''' Returns unless the device database is open and checked, and does nothing more when no
		''' bit rate is selected. The line type comes from "Line_Kernel" in row 0, defaulting to
		''' SERIAL text when that column is absent. The chosen values are written back as text only
		''' when they differ from what is stored.
		''' </summary>
		Public Sub SyncKernelBitRates()

			If Not ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Return
			Dim bitrateNum As Integer
			Dim DataBitrateNum As Integer
			Dim Line_Kernel As String = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.SERIAL)

			If (BitRate_Kernel.SelectedIndex >= 0) Then

				If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then Line_Kernel = CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))

				Select Case Line_Kernel
					Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_ST90)
						If BitRate_Kernel.SelectedIndex >= 0 Then
							' Val parses the leading number of the item text, so an item "115200"
							' gives 115200.
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.SelectedIndex).ToString())
						Else
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.Items.Count - 1).ToString())
						End If
						If DataBitRate_Kernel.SelectedIndex >= 0 Then
							DataBitrateNum = Val(DataBitRate_Kernel.Items(DataBitRate_Kernel.SelectedIndex).ToString())
						Else
							DataBitrateNum = Val(DataBitRate_Kernel.Items(0).ToString())
						End If

					Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.SERIAL)
						If BitRate_Kernel.SelectedIndex >= 0 Then
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.SelectedIndex).ToString())
						Else
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.Items.Count - 1).ToString())
						End If
						' For this line type, the data bit rate is set equal to the bit rate.
						DataBitrateNum = bitrateNum 'As soon as Databit rate is not supported by Serial it is forced to be the same is provided by Bitrate

					Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_DIVA)
						' USB_DIVA uses the selected index rather than the item text: index 2
						' gives 38400, and index 3 or any higher index gives 57600.
						Select Case BitRate_Kernel.SelectedIndex
							Case 0
								bitrateNum = 9600
							Case 1
								bitrateNum = 19200
							Case 2
								bitrateNum = 38400
							Case 3
								bitrateNum = 57600
							Case Else
								bitrateNum = 57600
						End Select
						DataBitrateNum = bitrateNum 'As soon as Databit rate is not supported by Serial it is forced to be the same is provided by Bitrate

					Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_CAN)
						If BitRate_Kernel.SelectedIndex >= 0 Then
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.SelectedIndex).ToString())
						Else
							bitrateNum = Val(BitRate_Kernel.Items(BitRate_Kernel.Items.Count - 1).ToString())
						End If
						DataBitrateNum = bitrateNum 'As soon as Databit rate is not supported by Serial it is forced to be the same is provided by Bitrate

				End Select

				If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
					' The values are compared as text, so reselecting the same rate writes nothing
					' and leaves the change flag alone.
					If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel")) <> CStr(bitrateNum) Then
						ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel") = CStr(bitrateNum)
						' The applied rate is written together with the bit rate, so both always
						' hold the same text after a change.
						ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = CStr(bitrateNum)
						CalibrationImporter.UpdateChangeFlagAndRefresh()
						ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
					End If
				End If

				If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate_Kernel") Then
					If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel")) <> CStr(DataBitrateNum) Then
						ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel") = CStr(DataBitrateNum)
						ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
						CalibrationImporter.UpdateChangeFlagAndRefresh()
					End If
				End If

				' USB_DIVA is absent from this list, so its CAN line settings are never updated
				' here.
				Select Case Line_Kernel
					Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.SERIAL), _
							CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_ST90), _
							CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_CAN)

						If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CANLineSettings") Then
							If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Columns.Contains("BitRate_Kernel") Then
								If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Rows(0)("BitRate_Kernel")) <> CStr(bitrateNum) Then

									ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Rows(0)("BitRate_Kernel") = CStr(bitrateNum)
									CalibrationImporter.UpdateChangeFlagAndRefresh()
								End If
							End If
						End If

				End Select

			End If

		End Sub

		''' <summary>
		''' Updates only the data bit rate in "CommunicationLineSettings". It takes the selected
		''' item of DataBitRate_Kernel, or the first item when nothing is selected. An unrecognized
		''' line type leaves the value at 0.
		''' </summary>
		Public Sub SyncKernelDataBitRate()

			If Not ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Return
			Dim DataBitrateNum As Integer
			Dim Line_Kernel As String = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.SERIAL)

			If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then Line_Kernel = CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))

			Select Case Line_Kernel

				Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_ST90)
					If DataBitRate_Kernel.SelectedIndex >= 0 Then
						DataBitrateNum = Val(DataBitRate_Kernel.Items(DataBitRate_Kernel.SelectedIndex).ToString())
					Else
						DataBitrateNum = Val(DataBitRate_Kernel.Items(0).ToString())
					End If

				' For SERIAL, USB_DIVA and USB_CAN, this takes the combo value, so calling this
				' after SyncKernelBitRates replaces the data rate that method copied from the bit
				' rate.
				Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.SERIAL), _
						CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_DIVA), _
						CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.USB_CAN)
					If DataBitRate_Kernel.SelectedIndex >= 0 Then
						DataBitrateNum = Val(DataBitRate_Kernel.Items(DataBitRate_Kernel.SelectedIndex).ToString())
					Else
						DataBitrateNum = Val(DataBitRate_Kernel.Items(0).ToString())
					End If
			End Select

			If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate_Kernel") Then
				' As above, only a change in the stored text triggers the write, the
				' device-properties reload and the change-flag refresh.
				If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel")) <> CStr(DataBitrateNum) Then
					ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel") = CStr(DataBitrateNum)
					ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
					CalibrationImporter.UpdateChangeFlagAndRefresh()
				End If
			End If

		End Sub

#End Region
	End Class
End Namespace
