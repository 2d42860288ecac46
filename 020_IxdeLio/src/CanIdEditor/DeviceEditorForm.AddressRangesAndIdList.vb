' Keeps the device's ELFData settings in step with the editor's controls: the excluded prefixes,
' the included address ranges and the switch that enables those ranges. It also manages the
' CAN_Id_List table of CAN identifier sets and the grid that shows it. Each settings handler first
' adds its column to ELFData if the loaded database lacks it, then copies the control value into
' row 0 when it differs, and calls CalibrationImporter.UpdateChangeFlagAndRefresh. The
' address-range box is re-validated after every text or checkbox change. Adding or removing an ID
' set edits CAN_Id_List first and then rebuilds the grid from that table, so grid row indexes
' match table row indexes.
Imports GallaNor
Imports ECTDbClassLibrary
Imports IxdeLio.Generico
Imports LandaVik
Imports IxneLor
Imports TALDARIO.ELF
Imports TALDARIO.ELF.Dwarf_analyzer

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Acts only while the device database is open and checked. The text is stored in row 0 of
	''' ELFData, so that table must already hold a row. A database without the column gets it added
	''' on the first edit, which also sets LogicallyDeclaredChangeFlag.
	''' </summary>
	Private Sub ExcludedPrefixesTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcludedPrefixes.TextChanged
		If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True Then
			If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ExcludedPrefixes") = False Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ExcludedPrefixes", 10, Nothing))
				DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
			' Writing only when the stored value differs keeps a TextChanged that carries
			' unchanged text from triggering another refresh.
			If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ExcludedPrefixes")) <> ExcludedPrefixes.Text Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ExcludedPrefixes") = ExcludedPrefixes.Text
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If
	End Sub	'Handles ExcludedPrefixes.TextChanged

	Private Sub IncludedAddressRangesTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncludedAddressRanges.TextChanged
		UpdateAddressRangesValidation()
	End Sub	'Handles IncludedAddressRanges.TextChanged


	''' <summary>
	''' Public so other code can re-run it. It first persists the text as the prefix handler does,
	''' here also setting LogicallyDeclaredChangeFlag on a real change, and then colours the box.
	''' </summary>
	Public Sub UpdateAddressRangesValidation()
		If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True Then
			If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("IncludedAddressRanges") = False Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("IncludedAddressRanges", 10, Nothing))
				DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
			If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("IncludedAddressRanges")) <> IncludedAddressRanges.Text Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("IncludedAddressRanges") = IncludedAddressRanges.Text
				DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If

		' The colour is decided even when no database is open. The box turns red when
		' GetAddressRangesList leaves bID True or returns no ranges, but only while the box is
		' enabled, so a disabled box always shows the normal window colour.
		Dim bID As Boolean = False
		Dim lrRangeList As List(Of AddressRange) = DeviceContext.ActiveDevice.CurrentDevice.GetAddressRangesList(bID)
		If (bID = True Or lrRangeList.Count = 0) And IncludedAddressRanges.Enabled = True Then
			IncludedAddressRanges.BackColor = System.Drawing.Color.Red
		Else
			IncludedAddressRanges.BackColor = System.Drawing.SystemColors.Window
		End If
	End Sub

	''' <summary>
	''' Persists the checkbox into the UseIncludedAddressRanges column, created with size 1 if
	''' missing. It then enables or disables the range editor and re-validates it.
	''' </summary>
	Private Sub UseIncludedAddressesCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles useIncludedAddresses.CheckedChanged
		If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True Then
			If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("UseIncludedAddressRanges") = False Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("UseIncludedAddressRanges", 1, Nothing))
				DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
			' The stored value goes through CType to Boolean so it can be compared with the
			' checkbox state.
			If CType(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("UseIncludedAddressRanges"), Boolean) <> useIncludedAddresses.Checked Then
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("UseIncludedAddressRanges") = useIncludedAddresses.Checked
				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If

		' Enabled must be updated before UpdateAddressRangesValidation runs, because that method
		' paints the box red only while it is enabled. Running the validation first would leave a
		' box that was just disabled still red.
		LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Enabled = useIncludedAddresses.Checked
		IncludedAddressRanges.Enabled = useIncludedAddresses.Checked

		UpdateAddressRangesValidation()
	End Sub	'Handles useIncludedAddresses.CheckedChanged

	''' <summary>
	''' Removes the table row whose index equals the first selected grid row. This relies on the
	''' grid having been built from CAN_Id_List in table order, which both this method and
	''' AddIdClick do. Nothing happens when the grid is empty or no row is selected.
	''' </summary>
	Private Sub RemoveIdClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveID.Click
		Dim lnRow As Integer

		If IDGrid.Rows.Count > 0 Then
			If IDGrid.SelectedRows.Count > 0 Then
				lnRow = IDGrid.SelectedRows(0).Index
				DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows.RemoveAt(lnRow)
				DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

				' The whole grid is rebuilt from the table instead of deleting one row, so every
				' visible row is regenerated from current data.
				DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows.Clear()
				For Each lrDataRow As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows
					Dim valuestring As String = CStr(lrDataRow("ToEcu_App_CAN_Id"))
					Dim lbRetVal As Boolean = False
					' The first column shows the ToEcu application id divided by 8, in decimal and
					' hex. For example "0x640" is 1600, giving 200 and the text "200 (0xC8)". CInt
					' rounds a non-multiple of 8 to the nearest whole number, with halves going to
					' the even one.
					Dim lnToEcu_App_CAN_Id_Value As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(valuestring, lbRetVal) / 8)
					Dim lcToEcu_App_CAN_Id_Text As String = lnToEcu_App_CAN_Id_Value & " (0x" & Hex(lnToEcu_App_CAN_Id_Value) & ")"
					Dim lnRow2 As Integer = DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows.Add(1)
					DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_ELVENO_ID").Value = lcToEcu_App_CAN_Id_Text
					DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_PC_ECU").Value = lrDataRow("ToEcu_App_CAN_Id")
					DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_ECU_PC").Value = lrDataRow("App_CAN_Id")
					DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("KER_PC_ECU").Value = lrDataRow("ToEcu_Kernel_CAN_Id")
					DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("KER_ECU_PC").Value = lrDataRow("Kernel_CAN_Id")
				Next

				' Follows the row count, so the button is disabled once the last set is gone.
				RemoveID.Enabled = IDGrid.Rows.Count > 0

				DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
			End If
		End If
	End Sub	'Handles RemoveID.Click

	''' <summary>
	''' Re-evaluates the Remove button whenever rows leave the grid.
	''' </summary>
	Private Sub IdGridRowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles IDGrid.RowsRemoved
		RemoveID.Enabled = IDGrid.Rows.Count > 0
	End Sub	'Handles IDGrid.RowsRemoved

	''' <summary>
	''' Proposes a new set of four CAN ids and lets the user confirm or change each one in turn. It
	''' then appends the set to CAN_Id_List and rebuilds the grid. Leaving any of the four prompts
	''' through the KO_OA path returns with the table unchanged.
	''' </summary>
	Private Sub AddIdClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddID.Click
		Dim lnRow As Integer
		Dim lnToEcu_App_CAN_Id As Integer
		Dim lnApp_CAN_Id As Integer
		Dim lnToEcu_Kernel_CAN_Id As Integer
		Dim lnKernel_CAN_Id As Integer
		Dim lrNewRow As DataRow
		Dim lcToEcu_App_CAN_Id As String
		Dim lcApp_CAN_Id As String
		Dim lcToEcu_Kernel_CAN_Id As String
		Dim lcKernel_CAN_Id As String

		' Defaults come from the last CAN_Id_List row. When the list is empty (lnRow = -1), they
		' come from row 0 of the CAN_Id table instead.
		lnRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows.Count - 1
		If lnRow >= 0 Then
			lcToEcu_App_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows(lnRow).Item("ToEcu_App_CAN_Id")).Trim
		Else
			lcToEcu_App_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id")).Trim
		End If
		If lnRow >= 0 Then
			lcApp_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows(lnRow).Item("App_CAN_Id")).Trim
		Else
			lcApp_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("App_CAN_Id")).Trim
		End If
		lnToEcu_App_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(lcToEcu_App_CAN_Id))
		lnApp_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(lcApp_CAN_Id))
		' The ToEcu application id is proposed 8 higher and the application id 1 higher, while
		' both kernel ids keep their previous values. For example, a last row of 0x640 and 0x641
		' proposes 0x648 and 0x642.
		lnToEcu_App_CAN_Id = lnToEcu_App_CAN_Id + 8
		lnApp_CAN_Id = lnApp_CAN_Id + 1
		If lnRow >= 0 Then
			lcToEcu_Kernel_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows(lnRow).Item("ToEcu_Kernel_CAN_Id")).Trim
		Else
			lcToEcu_Kernel_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id")).Trim
		End If
		If lnRow >= 0 Then
			lcKernel_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows(lnRow).Item("Kernel_CAN_Id")).Trim
		Else
			lcKernel_CAN_Id = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id")).Trim
		End If
		lnToEcu_Kernel_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(lcToEcu_Kernel_CAN_Id))
		lnKernel_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(lcKernel_CAN_Id))
		lnToEcu_Kernel_CAN_Id = lnToEcu_Kernel_CAN_Id + 0
		lnKernel_CAN_Id = lnKernel_CAN_Id + 0

		' Repeats until the entry is positive, a multiple of 8, and different from both the CAN_Id
		' base value and every ToEcu application id already in the list. Any other entry,
		' including an id already in use, simply shows the prompt again.
		Do
			Dim KO_OA As Boolean
			Dim orgmsgs(-1) As String
			Dim NewidS As String = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 31, orgmsgs, "0x" & Hex(lnToEcu_App_CAN_Id), "", KO_OA, False)
			' When the input routine sets KO_OA, the method returns before anything is written.
			' The same holds in the three prompts that follow.
			If KO_OA = True Then
				Exit Sub
			End If
			Dim lnNewToEcu_App_CAN_Id As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(NewidS))
			Dim lbRetVal As Boolean = False
			' The base value from the CAN_Id table counts as taken even though it is not a
			' CAN_Id_List row.
			If lnNewToEcu_App_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id")))) Then
				lbRetVal = True
			End If
			If lnNewToEcu_App_CAN_Id > 0 And lnNewToEcu_App_CAN_Id Mod 8 = 0 Then
				For Each lrDataRow2 As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows
					If lnNewToEcu_App_CAN_Id = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CStr(lrDataRow2("ToEcu_App_CAN_Id")))) Then
						lbRetVal = True
						Exit For
					End If
				Next
				If lbRetVal = False Then
					lnToEcu_App_CAN_Id = lnNewToEcu_App_CAN_Id
					Exit Do
				End If
			End If
		Loop

		' The remaining three prompts accept any positive value, with no uniqueness or
		' multiple-of-8 check. A zero or negative result repeats the prompt.
		Do
			Dim KO_OA As Boolean
			Dim NA(-1) As String
			Dim NewidS As String = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 32, NA, "0x" & Hex(lnApp_CAN_Id), "", KO_OA, False)
			If KO_OA = True Then
				Exit Sub
			End If
			Dim lnNewApp_CAN_Id As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(NewidS))
			If lnNewApp_CAN_Id > 0 Then
				lnApp_CAN_Id = lnNewApp_CAN_Id
				Exit Do
			End If
		Loop
		Do
			Dim KO_OA As Boolean
			Dim NA(-1) As String
			Dim NewidS As String = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 33, NA, "0x" & Hex(lnToEcu_Kernel_CAN_Id), "", KO_OA, False)
			If KO_OA = True Then
				Exit Sub
			End If
			Dim lnNewToEcu_Kernel_CAN_Id As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(NewidS))
			If lnNewToEcu_Kernel_CAN_Id > 0 Then
				lnToEcu_Kernel_CAN_Id = lnNewToEcu_Kernel_CAN_Id
				Exit Do
			End If
		Loop
		Do
			Dim KO_OA As Boolean
			Dim NA(-1) As String
			Dim NewidS As String = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 34, NA, "0x" & Hex(lnKernel_CAN_Id), "", KO_OA, False)
			If KO_OA = True Then
				Exit Sub
			End If
			Dim lnNewKernel_CAN_Id As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(NewidS))
			If lnNewKernel_CAN_Id > 0 Then
				lnKernel_CAN_Id = lnNewKernel_CAN_Id
				Exit Do
			End If
		Loop

		' Ids are stored as "0x" followed by the uppercase hex from Hex, so 1608 becomes "0x648".
		' This is the same form the defaults above were parsed from.
		lrNewRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").NewRow
		lrNewRow("ToEcu_App_CAN_Id") = "0x" & Hex(lnToEcu_App_CAN_Id)
		lrNewRow("App_CAN_Id") = "0x" & Hex(lnApp_CAN_Id)
		lrNewRow("ToEcu_Kernel_CAN_Id") = "0x" & Hex(lnToEcu_Kernel_CAN_Id)
		lrNewRow("Kernel_CAN_Id") = "0x" & Hex(lnKernel_CAN_Id)
		DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows.Add(lrNewRow)
		DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

		' The grid is rebuilt the same way as in RemoveIdClick, so the new set appears as the last
		' grid row, matching its table index.
		DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows.Clear()
		For Each lrDataRow As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id_List").Rows
			Dim valuestring As String = CStr(lrDataRow("ToEcu_App_CAN_Id"))
			Dim lbRetVal As Boolean = False
			Dim lnToEcu_App_CAN_Id_Value As Integer = CInt(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(valuestring, lbRetVal) / 8)
			Dim lcToEcu_App_CAN_Id_Text As String = lnToEcu_App_CAN_Id_Value & " (0x" & Hex(lnToEcu_App_CAN_Id_Value) & ")"
			Dim lnRow2 As Integer = DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows.Add(1)
			DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_ELVENO_ID").Value = lcToEcu_App_CAN_Id_Text
			DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_PC_ECU").Value = lrDataRow("ToEcu_App_CAN_Id")
			DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("APP_ECU_PC").Value = lrDataRow("App_CAN_Id")
			DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("KER_PC_ECU").Value = lrDataRow("ToEcu_Kernel_CAN_Id")
			DeviceEditorHost.EditorStartup.CurrentDescriptor.IDGrid.Rows(lnRow2).Cells("KER_ECU_PC").Value = lrDataRow("Kernel_CAN_Id")
		Next

		RemoveID.Enabled = IDGrid.Rows.Count > 0

		DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
	End Sub	'Handles AddID.Click
End Class
End Namespace
