' Handles editing of the device header fields (protocol type, frame delay, ECU info), the switch
' between the old and new kernel layouts, and validation of the application CAN ID sent toward the
' ECU. Each header box follows the same cycle. TextChanged recolours the box: blue when the text
' differs from the stored PrgProgrammerHeader row, and red when the text cannot be stored.
' LostFocus or Enter then calls the matching Commit method, which writes only from a white box.
' Every change goes through the DeviceDataSet, then GetDevicePropertiesMACRO, then
' CalibrationImporter.UpdateChangeFlagAndRefresh. Nothing happens unless
' TheDeviceDatabaseFileIsOpenAndChecked is true.
Imports DeviceContext
Imports DeviceCalibration

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm

	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Begin handling of PhysicalLayer/ProtocolType changes.
	''' </summary>
	Private Sub ProtocolTypeBoxTextChanged(sender As Object, e As System.EventArgs) Handles ProtocolTypeBox.TextChanged
		' Notification User
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			' The stored value and the typed text both go through
			' ValTollerante_BinEsaDecSeparatori before comparing, so two spellings of the same
			' number count as unchanged.
			Dim storedValue As String = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer")

			' ForeColor marks a pending edit: blue while the text differs from the value saved in
			' the header row, black once they match again.
			If LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(storedValue) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(ProtocolTypeBox.Text) Then
				ProtocolTypeBox.ForeColor = Color.Blue
			Else
				ProtocolTypeBox.ForeColor = Color.Black
			End If
			'
			Try
				' The result is discarded, because the conversion serves only as a range check. A
				' value outside 0–255, such as 300, makes CByte throw, and the red BackColor that
				' follows is what CommitProtocolType reads to refuse the write.
				Dim parsedValue As Byte = CByte(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(ProtocolTypeBox.Text))
				ProtocolTypeBox.BackColor = Color.White
			Catch ex As Exception
				GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
				ProtocolTypeBox.BackColor = Color.Red
			End Try
		End If
	End Sub

	''' <summary>
	''' Perform PhysicalLayer/ProtocolType changes.
	''' </summary>
	Private Sub ProtocolTypeBoxLeave(sender As Object, e As System.EventArgs) Handles ProtocolTypeBox.LostFocus
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Call CommitProtocolType()
	End Sub
	Private Sub ProtocolTypeBoxKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ProtocolTypeBox.KeyDown
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			If e.KeyCode = Keys.Enter Then Call CommitProtocolType()
		End If
	End Sub
	Public Sub CommitProtocolType()
		' Reads the row directly, so the PrgProgrammerHeader table with at least one row must
		' exist. Commit is only reachable while the new-kernel fields are visible.
		Dim storedValue As String = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("PhysicalLayer")
		If LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(storedValue) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(ProtocolTypeBox.Text) Then

			' White means the last TextChanged conversion succeeded. A red box is never written,
			' and the reset below simply throws its text away.
			If ProtocolTypeBox.BackColor = Color.White Then
				ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("PhysicalLayer") = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(ProtocolTypeBox.Text)
				' The device properties are recomputed from the updated table before the change
				' flag is raised, so the refresh sees the new value.
				ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
				CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If
		' Colours are reset before Text is reloaded. Setting Text raises TextChanged again, which
		' compares the reloaded value with the stored row and normally leaves the box black.
		ProtocolTypeBox.BackColor = Color.White
		ProtocolTypeBox.ForeColor = Color.Black
		ProtocolTypeBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).ProtocolType
	End Sub
	Private Sub FrameDelayBoxTextChanged(sender As Object, e As System.EventArgs) Handles FrameDelayBox.TextChanged
		' Notifica

		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			Dim storedValue As String = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay")

			If LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(storedValue) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(FrameDelayBox.Text) Then
				FrameDelayBox.ForeColor = Color.Blue
			Else
				FrameDelayBox.ForeColor = Color.Black
			End If
			'
			Try
				' Same range check as the protocol type, but against UShort (0–65535). For
				' example, 70000 throws and turns the box red.
				Dim parsedValue As UShort = CUShort(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(FrameDelayBox.Text))
				FrameDelayBox.BackColor = Color.White
			Catch ex As Exception
				GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
				FrameDelayBox.BackColor = Color.Red
			End Try
		End If
	End Sub
	Private Sub FrameDelayBoxLeave(sender As Object, e As System.EventArgs) Handles FrameDelayBox.LostFocus
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Call CommitFrameDelay()
	End Sub
	Private Sub FrameDelayBoxKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles FrameDelayBox.KeyDown
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			If e.KeyCode = Keys.Enter Then Call CommitFrameDelay()
		End If
	End Sub
	Public Sub CommitFrameDelay()
		Dim storedValue As String = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("FrameDelay")
		If LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(storedValue) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(FrameDelayBox.Text) Then

			If FrameDelayBox.BackColor = Color.White Then
				' The header row and the DevIDVAR value are kept in step by re-running
				' GetDevicePropertiesMACRO afterwards, not by writing DevIDVAR here.
				ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay") = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(FrameDelayBox.Text)
				ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
				CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If
		FrameDelayBox.BackColor = Color.White
		FrameDelayBox.ForeColor = Color.Black
		FrameDelayBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).FrameDelay
	End Sub
	Private Sub EcuInfoBoxTextChanged(sender As Object, e As System.EventArgs) Handles EcuInfoBox.TextChanged
		Dim storedInfo As String
		Dim newInfo As String

		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then

			' ECU info is compared as plain text, without numeric normalisation, so a change of
			' letter case alone counts as a modification.
			storedInfo = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")
			newInfo = EcuInfoBox.Text

			'
			If storedInfo <> newInfo Then
				EcuInfoBox.ForeColor = Color.Blue
			Else
				EcuInfoBox.ForeColor = Color.Black
			End If
			' The length check runs on every keystroke, so the red state is already set when
			' CommitEcuInfo checks BackColor.
			Call ValidateEcuInfoLength()
		End If
	End Sub
	Public Sub ValidateEcuInfoLength()
		' A limit of 32 characters. For example, 33 characters make the box red, and a commit then
		' discards the edit.
		If Len(EcuInfoBox.Text) <= 32 Then
			EcuInfoBox.BackColor = Color.White
		Else
			EcuInfoBox.BackColor = Color.Red
		End If
	End Sub
	Private Sub EcuInfoBoxLeave(sender As Object, e As System.EventArgs) Handles EcuInfoBox.LostFocus
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Call CommitEcuInfo()
	End Sub
	Private Sub EcuInfoBoxKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles EcuInfoBox.KeyDown
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			If e.KeyCode = Keys.Enter Then Call CommitEcuInfo()
		End If
	End Sub
	Public Sub CommitEcuInfo()
		Dim storedInfo As String
		Dim newInfo As String

		'
		storedInfo = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")
		newInfo = EcuInfoBox.Text

		If storedInfo <> newInfo Then
			If EcuInfoBox.BackColor = Color.White Then
				ActiveDevice.CurrentDevice.DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo") = EcuInfoBox.Text
				' Unlike the numeric fields, DevIDVAR is updated directly here instead of through
				' GetDevicePropertiesMACRO. That keeps the header row and DevIDVAR equal for the
				' reload below.
				ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).EcuInfo = EcuInfoBox.Text

				CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If
		EcuInfoBox.BackColor = Color.White
		EcuInfoBox.ForeColor = Color.Black
		'
		EcuInfoBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).EcuInfo
		'
		Call ValidateEcuInfoLength()
	End Sub
	''' <summary>
	''' Switches the device between the two header layouts after a Yes/No confirmation whose default
	''' button is No. With NewKernel set, it removes the PrgProgrammerHeader table. Otherwise it
	''' builds that table from scratch. Either way, it then re-derives the properties, refreshes the
	''' widgets and sets LogicallyDeclaredChangeFlag before UpdateChangeFlagAndRefresh.
	''' </summary>
	Private Sub ToggleNewKernelClick(sender As Object, e As System.EventArgs)
		'
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
			If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel Then
				' Particolarità: Nuovo Kernel Online
				If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("PrgProgrammerHeader") Then
					' The removal only runs when the table is actually present, so a repeated
					' click cannot try to remove a missing table.
					If BRISATIXDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, vbYesNo Or vbDefaultButton2, 7, Nothing) = vbYes Then
						ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Remove("PrgProgrammerHeader")
						ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
						Call RefreshKernelFields()
						ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
						Call CalibrationImporter.UpdateChangeFlagAndRefresh()
					End If
				End If
			Else
				' Particolarità: Vecchio Kernel Online
				If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("PrgProgrammerHeader") = False Then
					If BRISATIXDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, vbYesNo Or vbDefaultButton2, 6, Nothing) = vbYes Then
						' The new table carries one row of typed columns with defaults (Byte 0,
						' UInt16 0, Int32 0, empty string). This matches the types the TextChanged
						' handlers check against.
						Dim headerTable As New System.Data.DataTable("PrgProgrammerHeader")
						Dim column As DataColumn
						Dim ecuInfo As String
						Dim kernelId As Integer
						column = New DataColumn("PhysicalLayer", System.Type.GetType("System.Byte"))
						column.DefaultValue = 0
						headerTable.Columns.Add(column)
						column = New DataColumn("FrameDelay", System.Type.GetType("System.UInt16"))
						column.DefaultValue = 0
						headerTable.Columns.Add(column)
						column = New DataColumn("KernelID", System.Type.GetType("System.Int32"))
						column.DefaultValue = 0
						headerTable.Columns.Add(column)
						column = New DataColumn("EcuInfo", System.Type.GetType("System.String"))
						column.DefaultValue = ""
						headerTable.Columns.Add(column)
						headerTable.Rows.Add()
						'
						ecuInfo = ""
						' ECU info is seeded from the first MemoryMap row whose EcuInfo is
						' non-empty. If the table or column is absent, or every row is empty, the
						' header keeps an empty string.
						If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("MemoryMap") Then
							If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
								For Each memoryRow As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows
									Dim rowInfo As String = LandaVik.StringModule.StringaNonNull(memoryRow, "EcuInfo")
									If rowInfo <> "" Then
										ecuInfo = rowInfo
										Exit For
									End If
								Next
							End If
						End If
						headerTable.Rows(0).Item("EcuInfo") = ecuInfo
						'
						kernelId = CInt(LandaVik.StringModule.ValEsa(CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.AppBaseToPc)) - 80)
						If kernelId > 0 And kernelId < 256 Then
							headerTable.Rows(0).Item("KernelID") = kernelId
						End If
						'
						ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Add(headerTable)
						' The table must be added to the DataSet before GetDevicePropertiesMACRO
						' runs, so that the new-kernel properties can be derived from it.
						ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
						Call RefreshKernelFields()
						ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
						Call CalibrationImporter.UpdateChangeFlagAndRefresh()
					End If
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Visible management on new kernel widgets
	''' </summary>
	Public Sub RefreshKernelFields()
		' Shows the new-kernel widgets only when NewKernel is set. In that case it reloads their
		' texts from DevIDVAR, which in turn raises each TextChanged handler to recolour the
		' boxes. KernelCombo follows the same flag: index 1 for new, 0 for old.
		Dim showKernelFields As Boolean

		'
		If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel Then
			showKernelFields = True
		Else
			showKernelFields = False
		End If
		KernelIdLabel.Visible = showKernelFields
		KernelIdBox.Visible = showKernelFields

		ProtocolTypeLabel.Visible = showKernelFields
		ProtocolTypeBox.Visible = showKernelFields

		FrameDelayLabel.Visible = showKernelFields
		FrameDelayBox.Visible = showKernelFields

		EcuInfoBox.Visible = showKernelFields
		EcuInfoLabel.Visible = showKernelFields

		'
		If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).NewKernel Then
			KernelIdBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).KernelID

			' The kernel ID box is validated right after loading, so an out-of-range stored value
			' is flagged immediately.
			Call ValidateKernelId()

			ProtocolTypeBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).ProtocolType
			FrameDelayBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).FrameDelay
			EcuInfoBox.Text = ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).EcuInfo
			Call ValidateEcuInfoLength()

			' Setting SelectedIndex may fire the combo's own change handling, so it comes last,
			' after every field has been loaded.
			KernelCombo.SelectedIndex = 1
		Else
			KernelCombo.SelectedIndex = 0
		End If
	End Sub
	''' <summary>
	''' Begin handling of CAN-BUS IDs
	''' </summary>
	Private Sub CanIDBaseToEcu_App_TextChanged(sender As Object, e As System.EventArgs) Handles CanIDBaseToEcu_App.TextChanged
		' The _isInitialized guard keeps validation from running while the form is still filling
		' its controls.
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
			' ValidateCanIds already calls RefreshCanIdColors when passed True, so the colours are
			' refreshed twice on each keystroke.
			Call ValidateCanIds(True)
			'
			Call ValidateCanIdFields(True)
			Call RefreshCanIdColors()
		End If
	End Sub
	Public Sub ValidateCanIds(Optional refreshColors As Boolean = True)
		Dim lineType As String
		Dim isLineMatch As Boolean
		Dim isChanged As Boolean

		' Caso standard
		lineType = IxdeLio.Generico.SharedVars.JalvaNoObj.GetLine_App(ActiveDevice.CurrentDevice.DeviceDataSet)

		' True for the J2480, K2478 and J2480C line types: the Not(… AndAlso …) part matches the
		' first two, and the OrElse adds the third. KLINE is handled in the Else branch. Any other
		' line type leaves the box colours untouched.
		isLineMatch = Not (lineType <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LineT_SCARABEO_J2480) AndAlso lineType <> LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LineT_KTAG_K2478)) OrElse lineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LineT_SCARABEO_J2480C)

		If isLineMatch Then
			isChanged = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.AppBaseToEcu)) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text)
			If isChanged Then
				CanIDBaseToEcu_App.ForeColor = Color.Blue
			Else
				CanIDBaseToEcu_App.ForeColor = Color.Black
			End If

			Dim idText As String = CanIDBaseToEcu_App.Text
			Dim isValid As Boolean = True
			Dim canIdValue As Integer
			Dim baseId As Integer
			Dim blockIndex As Integer
			' When ValidEsa0x fails, isValid stays True, but the final check below also requires
			' ValidEsa0x, so the box still turns red.
			If LandaVik.StringModule.ValidEsa0x(idText) Then
				' Text longer than 10 characters is rejected, and values above Integer.MaxValue
				' are filtered out, so the CInt conversion below cannot overflow.
				If idText.Length > 10 Then
					isValid = False
				ElseIf LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(idText) > Integer.MaxValue Then
					' Values beyond the Integer range are rejected before conversion.
					isValid = False
				Else
					canIdValue = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(idText))
					If ActiveDevice.CurrentDevice.DevIDVAR(ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag Then
						' For extended IDs, the call fills baseId and the _extendedCanIdPart field
						' from the full value. The ID is accepted only if that extended part is at
						' most &H3FFFF.
						GallaNor.EvneZa.EstrapolaDatiDaIdEstesoSingolo(canIdValue, baseId, _extendedCanIdPart)
						isValid = (_extendedCanIdPart <= &H3FFFF)
					Else
						baseId = canIdValue
					End If
					If isValid Then
						' The base ID must be a multiple of 8, giving a block index of 0–255. For
						' example, 256 gives 32, and 32*8 = 256 is valid. For 261, CInt(32.625) is
						' 33 and 264 ≠ 261, so it is rejected. 2048 gives 256 and is also
						' rejected.
						blockIndex = CInt(baseId / 8)
						isValid = (((blockIndex * 8) = baseId) And (blockIndex >= 0) And (blockIndex <= 255))
					End If
				End If
			End If
			' The ECU-bound ID may not equal the PC-bound ID. The two are compared as trimmed,
			' upper-cased text, so "0x100" and "0X100 " count as equal.
			If (CanIDBaseToEcu_App.Text.Trim.ToUpper = CanIDBaseToPC_App.Text.Trim.ToUpper) Then isValid = False
			If LandaVik.StringModule.ValidEsa0x(CanIDBaseToEcu_App.Text) And isValid Then
				CanIDBaseToEcu_App.BackColor = Color.White
			Else
				CanIDBaseToEcu_App.BackColor = Color.Red
			End If
		Else
			' Caso KLine
			isLineMatch = lineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LineT_KLINE)
			If isLineMatch Then
				isChanged = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CalibrationImporter.GetCanIdValue(ActiveDevice.CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.AppBaseToEcu)) <> LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text)
				If isChanged Then
					CanIDBaseToEcu_App.ForeColor = Color.Blue
				Else
					CanIDBaseToEcu_App.ForeColor = Color.Black
				End If
				Dim idText As String = CanIDBaseToEcu_App.Text
				Dim isValid As Boolean = True
				Dim addressValue As Integer
				If LandaVik.StringModule.ValidEsa0x(idText) Then
					' A KLINE address uses at most 4 characters of text and a value of 1–255. For
					' example, a ValEsa result of 0 is rejected, and so is 256.
					If Len(idText) > 4 Then
						isValid = False
					Else
						addressValue = CInt(LandaVik.StringModule.ValEsa(idText))
						isValid = (addressValue > 0) And (addressValue <= 255)
					End If
				End If
				If (CanIDBaseToEcu_App.Text.Trim.ToUpper = CanIDBaseToPC_App.Text.Trim.ToUpper) Then isValid = False
				If LandaVik.StringModule.ValidEsa0x(CanIDBaseToEcu_App.Text) And isValid Then
					CanIDBaseToEcu_App.BackColor = Color.White
				Else
					CanIDBaseToEcu_App.BackColor = Color.Red
				End If
			End If
		End If

		'
		If refreshColors Then Call RefreshCanIdColors()
	End Sub
	Private Sub CanIdBaseToEcuLeave(sender As Object, e As System.EventArgs) Handles CanIDBaseToEcu_App.LostFocus
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
			' Both LostFocus and Enter go to LoadAppCanIdFields, which handles the ECU-bound ID
			' itself, unlike the header fields above with their own Commit methods.
			Call LoadAppCanIdFields()
		End If
	End Sub
	Private Sub CanIdBaseToEcuKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CanIDBaseToEcu_App.KeyDown
		' Notifica Modifica
		If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
			If e.KeyCode = Keys.Enter Then Call LoadAppCanIdFields()
		End If
	End Sub
End Class
End Namespace
