' This partial of a Windows Forms user control gets the control ready for use and then keeps the
' selected memory area up to date. It loads captions and tooltips in the selected language from
' the shared menu tables, using the "frmDeviceEditor" section. It fills the transfer-mode and
' memory-area combo boxes, records in the calibration importer's ConversionCodes which code each
' transfer-mode entry stands for, and attaches shared handlers to the many address text boxes. It
' also starts one refresh timer and passes a combo index on to the memory-area manager, whose
' current area index is the state these routines share.
Option Strict On
Option Explicit On

Imports EvneZa = GallaNor.EvneZa
Imports StringModule = LandaVik.StringModule
Imports IxneLor
Imports ECTDbClassLibrary


Namespace IxdeLio
	Partial Public Class Memory_Control
		Inherits System.Windows.Forms.UserControl

		''' <summary>
		''' Sets language texts for the control, then builds a new ToolTip and assigns its
		''' per-control texts; each call replaces _toolTip with a fresh instance, so the tooltip
		''' texts are set again here every time.
		''' </summary>
		Private Sub ApplyLocalizedTexts()

			' The control reads its texts from the "frmDeviceEditor" section rather than from a
			' section of its own, so any caption change in that section also shows up here.
			FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

			'Tooltip
			_toolTip = New System.Windows.Forms.ToolTip() With {
				.AutoPopDelay = 5000,
				.InitialDelay = 0,
				.ReshowDelay = 0,
				.ShowAlways = True
			}

			' FlashCodeStart and FlashCodeSize both use the "OLNYDECIMAL" key and so show the same
			' tooltip text; the key must match the menu table entry character for character.
			_toolTip.SetToolTip(FlashCodeStart, FormAndControlModule.Gestione_ToolTip(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, "OLNYDECIMAL", Nothing))
			_toolTip.SetToolTip(FlashCodeSize, FormAndControlModule.Gestione_ToolTip(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, "OLNYDECIMAL", Nothing))
			' FlashCodeStart, FlashCodeSize and ID_Extension are the only controls given tooltip
			' text here, and each of them also gets MouseEnter and MouseLeave handlers in
			' WireEventHandlers.
			_toolTip.SetToolTip(ID_Extension, FormAndControlModule.Gestione_ToolTip(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, "EXTENSION", Nothing))

			' Tab captions come through a different lookup, which takes the whole SharedVars
			' object instead of the menu and language arguments passed separately above.
			Tab_Main.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FRAME_MM_MAIN", Nothing)
			Tab_Flashing.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FRAME_MM_FLASHING", Nothing)
			Tab_CalibrationEditing.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FRAME_MM_CALIBRATIONMAMAGEMENT", Nothing)
			Tab_MainCalibrationParameters.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FRAME_MM_MAINCALIBRATIONPARAMETERS", Nothing)
			Tab_SRecord.Text = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FRAME_MM_SRecord", Nothing)

		End Sub

		''' <summary>
		''' Fills ToDeviceViaComboBox with one entry per LISTTODEVICEVIA key found in the language
		''' table, and fills ModeComboBox with the memory-area type names. Each time a key is found,
		''' a fixed ConversionCodes slot gets the conversion code that key stands for.
		''' </summary>
		Private Sub LoadComboBoxItems()

			ToDeviceViaComboBox.Items.Clear()

			' FoundIt is read after each transfer-mode lookup; an entry is added and its code
			' recorded only when the key exists.
			Dim FoundIt As Boolean
			Dim Stmp As String

			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA0", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				' ConversionCodes is indexed by list slot, and the value stored is the conversion
				' code; for the first two keys, slot and code are the same.
				DeviceCalibration.CalibrationImporter.ConversionCodes(0) = 0
			End If

			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA1", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				DeviceCalibration.CalibrationImporter.ConversionCodes(1) = 1
			End If

			' The keys are looked up in the order 0, 1, 3, 2, 4, 5, so slot 2 holds code 3 and
			' slot 3 holds code 2. For example, if all six keys are found, the third combo entry
			' shows the LISTTODEVICEVIA3 text and ConversionCodes(2) = 3.
			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA3", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				DeviceCalibration.CalibrationImporter.ConversionCodes(2) = 3
			End If

			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA2", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				DeviceCalibration.CalibrationImporter.ConversionCodes(3) = 2
			End If

			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA4", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				DeviceCalibration.CalibrationImporter.ConversionCodes(4) = 4
			End If

			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTTODEVICEVIA5", "", Nothing, FoundIt)
			If FoundIt Then
				ToDeviceViaComboBox.Items.Add(Stmp)
				DeviceCalibration.CalibrationImporter.ConversionCodes(5) = 5
			End If

			' The memory-area names are added without checking FoundIt, so there is always one
			' item for each counter value and item position matches the counter.
			ModeComboBox.Items.Clear()
			Dim intCleaningCounter As Integer = 0

			' VB6_Formatxx with "#0" turns the counter into its plain digits, so counter 0 looks
			' up "MEMAREATYPE0" and counter 3 looks up "MEMAREATYPE3".
			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "MEMAREATYPE" & StringModule.VB6_Formatxx(intCleaningCounter, "#0"), "", Nothing, FoundIt)
			ModeComboBox.Items.Add(Stmp)

			intCleaningCounter = 1
			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "MEMAREATYPE" & StringModule.VB6_Formatxx(intCleaningCounter, "#0"), "", Nothing, FoundIt)
			ModeComboBox.Items.Add(Stmp)

			intCleaningCounter = 2
			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "MEMAREATYPE" & StringModule.VB6_Formatxx(intCleaningCounter, "#0"), "", Nothing, FoundIt)
			ModeComboBox.Items.Add(Stmp)

			intCleaningCounter = 3
			Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "MEMAREATYPE" & StringModule.VB6_Formatxx(intCleaningCounter, "#0"), "", Nothing, FoundIt)
			ModeComboBox.Items.Add(Stmp)

			' A fifth memory-area type (MEMAREATYPE4) is listed only when custom calibration is
			' enabled, so ModeComboBox ends up with either four or five items.
			If LandaVik.ECTDeviceFunctions.CustomCalibrationIsEnabled Then
				intCleaningCounter = 4
				Stmp = EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "MEMAREATYPE" & StringModule.VB6_Formatxx(intCleaningCounter, "#0"), "", Nothing, FoundIt)
				ModeComboBox.Items.Add(Stmp)
			End If

		End Sub

		''' <summary>
		''' Attaches handlers to the address fields. Each AddHandler adds another subscription, so
		''' calling this routine twice would make every handler run twice per event; it should run
		''' once per control instance.
		''' </summary>
		Private Sub WireEventHandlers()

			AddHandler XA_FlashStartAddress.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XA_ResetECUAddress.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XA_AMMStopAddress.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XA_AMMStartAddress.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XAV_SizeBox.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XAV_PageSizeValue.TextChanged, AddressOf OnAddressFieldTextChanged

			' The PermanentWrite fields and the shutdown-time field share the same TextChanged
			' handler as the main address fields.
			AddHandler XA_AMMStopAddress_PermanentWrite.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XA_AMMStartAddress_PermanentWrite.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XAV_SizeBox_PermanentWrite.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XAV_PageSizeValue_PermanentWrite.TextChanged, AddressOf OnAddressFieldTextChanged
			AddHandler XA_ShutDownTimeAddressBox.TextChanged, AddressOf OnAddressFieldTextChanged

			' The three SRecord fields each have their own TextChanged validator instead of the
			' shared address handler.
			AddHandler SRecordStartAddress.TextChanged, AddressOf OnSRecordStartAddressValidate
			AddHandler SRecordMaxSize.TextChanged, AddressOf OnSRecordSizeValidate
			AddHandler SRecordFill.TextChanged, AddressOf OnSRecordFillValidate

			AddHandler XA_FlashStartAddress.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XA_ResetECUAddress.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XA_AMMStopAddress.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XA_AMMStartAddress.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XAV_SizeBox.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XAV_PageSizeValue.LostFocus, AddressOf OnAddressFieldLostFocus

			AddHandler XA_AMMStopAddress_PermanentWrite.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XA_AMMStartAddress_PermanentWrite.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XAV_SizeBox_PermanentWrite.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XAV_PageSizeValue_PermanentWrite.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler XA_ShutDownTimeAddressBox.LostFocus, AddressOf OnAddressFieldLostFocus

			' SRecordStartAddress uses the shared LostFocus handler, while SRecordMaxSize and
			' SRecordFill each use a handler of their own.
			AddHandler SRecordStartAddress.LostFocus, AddressOf OnAddressFieldLostFocus
			AddHandler SRecordMaxSize.LostFocus, AddressOf SRecordMaxSize_LostFocus
			AddHandler SRecordFill.LostFocus, AddressOf SRecordFill_LostFocus


			' DoubleClick is wired only for the fields listed here: the two page-size fields,
			' SRecordMaxSize and SRecordFill get no double-click handler.
			AddHandler XA_FlashStartAddress.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XA_ResetECUAddress.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XA_AMMStopAddress.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XA_AMMStartAddress.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XAV_SizeBox.DoubleClick, AddressOf OnAddressDoubleClick

			AddHandler XA_AMMStopAddress_PermanentWrite.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XA_AMMStartAddress_PermanentWrite.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XAV_SizeBox_PermanentWrite.DoubleClick, AddressOf OnAddressDoubleClick
			AddHandler XA_ShutDownTimeAddressBox.DoubleClick, AddressOf OnAddressDoubleClick

			AddHandler SRecordStartAddress.DoubleClick, AddressOf OnAddressDoubleClick

			' KeyDown for the address fields, including both page-size fields and
			' SRecordStartAddress, goes to one shared handler.
			AddHandler XA_FlashStartAddress.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XA_ResetECUAddress.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XA_AMMStopAddress.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XA_AMMStartAddress.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XAV_SizeBox.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XAV_PageSizeValue.KeyDown, AddressOf OnAddressFieldKeyDown

			AddHandler XA_AMMStopAddress_PermanentWrite.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XA_AMMStartAddress_PermanentWrite.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XAV_SizeBox_PermanentWrite.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XAV_PageSizeValue_PermanentWrite.KeyDown, AddressOf OnAddressFieldKeyDown
			AddHandler XA_ShutDownTimeAddressBox.KeyDown, AddressOf OnAddressFieldKeyDown

			AddHandler SRecordStartAddress.KeyDown, AddressOf OnAddressFieldKeyDown
			' SRecordMaxSize and SRecordFill use their own KeyDown handlers. All other address
			' fields share OnAddressFieldKeyDown.
			AddHandler SRecordMaxSize.KeyDown, AddressOf SRecordMaxSize_KeyDown
			AddHandler SRecordFill.KeyDown, AddressOf SRecordFill_KeyDown

			' Each MouseEnter handler below is paired with a MouseLeave handler for the same
			' control; SRecordFill gets neither.
			AddHandler XA_FlashStartAddress.MouseEnter, AddressOf OnShowToolTip
			AddHandler XA_AMMStartAddress.MouseEnter, AddressOf OnShowToolTip
			AddHandler XAV_SizeBox.MouseEnter, AddressOf OnShowToolTip
			AddHandler XA_AMMStopAddress.MouseEnter, AddressOf OnShowToolTip
			AddHandler XAV_PageSizeValue.MouseEnter, AddressOf OnShowToolTip

			AddHandler XA_AMMStartAddress_PermanentWrite.MouseEnter, AddressOf OnShowToolTip
			AddHandler XAV_SizeBox_PermanentWrite.MouseEnter, AddressOf OnShowToolTip
			AddHandler XA_AMMStopAddress_PermanentWrite.MouseEnter, AddressOf OnShowToolTip
			AddHandler XAV_PageSizeValue_PermanentWrite.MouseEnter, AddressOf OnShowToolTip

			AddHandler XA_ResetECUAddress.MouseEnter, AddressOf OnShowToolTip
			AddHandler XA_ShutDownTimeAddressBox.MouseEnter, AddressOf OnShowToolTip
			' These three controls are the ones given tooltip text in ApplyLocalizedTexts.
			AddHandler FlashCodeStart.MouseEnter, AddressOf OnShowToolTip
			AddHandler FlashCodeSize.MouseEnter, AddressOf OnShowToolTip
			AddHandler ID_Extension.MouseEnter, AddressOf OnShowToolTip

			AddHandler SRecordStartAddress.MouseEnter, AddressOf OnShowToolTip
			AddHandler SRecordMaxSize.MouseEnter, AddressOf OnShowToolTip

			AddHandler XA_FlashStartAddress.MouseLeave, AddressOf OnHideToolTip
			AddHandler XA_AMMStartAddress.MouseLeave, AddressOf OnHideToolTip
			AddHandler XAV_SizeBox.MouseLeave, AddressOf OnHideToolTip
			AddHandler XA_AMMStopAddress.MouseLeave, AddressOf OnHideToolTip
			AddHandler XAV_PageSizeValue.MouseLeave, AddressOf OnHideToolTip

			AddHandler XA_AMMStartAddress_PermanentWrite.MouseLeave, AddressOf OnHideToolTip
			AddHandler XAV_SizeBox_PermanentWrite.MouseLeave, AddressOf OnHideToolTip
			AddHandler XA_AMMStopAddress_PermanentWrite.MouseLeave, AddressOf OnHideToolTip
			AddHandler XAV_PageSizeValue_PermanentWrite.MouseLeave, AddressOf OnHideToolTip

			AddHandler XA_ResetECUAddress.MouseLeave, AddressOf OnHideToolTip
			AddHandler XA_ShutDownTimeAddressBox.MouseLeave, AddressOf OnHideToolTip
			AddHandler FlashCodeStart.MouseLeave, AddressOf OnHideToolTip
			AddHandler FlashCodeSize.MouseLeave, AddressOf OnHideToolTip
			AddHandler ID_Extension.MouseLeave, AddressOf OnHideToolTip

			AddHandler SRecordStartAddress.MouseLeave, AddressOf OnHideToolTip
			AddHandler SRecordMaxSize.MouseLeave, AddressOf OnHideToolTip

			' ModeComboBox is filled in LoadComboBoxItems, and its selection changes are handled
			' by OnModeComboBoxSelectedIndexChanged.
			AddHandler ModeComboBox.SelectedIndexChanged, AddressOf OnModeComboBoxSelectedIndexChanged

			' Row selection in the memory map grid is handled by OnMemoryMapSelectionChanged.
			AddHandler Me.MemoryMapDataGrid.SelectionChanged, AddressOf OnMemoryMapSelectionChanged

		End Sub

		''' <summary>
		''' Creates and starts the refresh timer once. A later call leaves at the Nothing check
		''' before AddHandler, so Tick never gets a second subscription. The interval is not set
		''' here, so the timer uses its default interval.
		''' </summary>
		Private Sub StartRefreshTimer()

			If _refreshTimer Is Nothing Then
				_refreshTimer = New Timer
			Else
				Exit Sub
			End If

			AddHandler _refreshTimer.Tick, AddressOf OnSelectionTimerTick

			_refreshTimer.Enabled = True

		End Sub

		''' <summary>
		''' Passes the combo index unchanged to the memory-area manager as the current area index;
		''' no range check is made here, so any limits on the index are enforced by the manager.
		''' </summary>
		Private Sub OnTypeComboBoxChange(ByVal ComboIndex As Integer)

			_memoryAreaManager.CurrentMemoryAreaIndex = ComboIndex

		End Sub

	End Class

End Namespace
