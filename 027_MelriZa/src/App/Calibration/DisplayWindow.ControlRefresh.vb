' Turns each display control's raw device reading into on-screen text and lays the window's
' controls out for refresh or teardown. FormatValue and FormatValueWithFallback pick a branch from
' the representation type, build the text and store the scaled number back on the control in
' Dato_ING_Scaled; the fallback variant first treats non-representable controls in automatic or
' hex modes as strings. RefreshControls pauses polling and the communication timer, then either
' rebuilds the sorted _writeOrders list, sizes the shared "VScrollBarO" scrollbar and places
' updatable controls in rotated order (embedded mode), or places each updatable control directly
' (direct-multi mode). RebuildLayout repeats the same rotation to restack control Top positions,
' and needs the scrollbar that embedded RefreshControls creates. LoadCalibrationFormulas fills a
' caller's dictionary from a device file's CalibrationFormulas table, and ResetWindow releases the
' chart, the control cache and the per-window collections.
Imports LandaVik.StringModule
Imports App.Devices
Imports AppState
Imports ControlConfiguration
Imports BitSequenceConversion
Imports CommonTools
Imports ZenmeRix
Namespace App.Calibration
	Partial Friend Class DisplayWindow

		'''<summary>Called to update a string to be shown over the control</summary>
		'''<param name="bClassObj">Reporting control</param>
		'''<returns>Formatted string</returns>
		Public Function FormatValue(ByRef bClassObj As VallaLin.CtrlWinClass) As String
			Dim st As String = ""
			' Hex and S-decimal modes show "0x" plus the hex text, binary and string modes convert
			' the same hex text, and every other mode goes through the numeric scaling path below.
			Select Case bClassObj.RepresentationAndControlType

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_ESADECIMALE, MelriZa.ECTBlockClass.RAPPRESENTAZIONE_SDECIMALE
					'Esadecimale
					st = "0x" & bClassObj.DatoHex_Interpretato

					'Questo dato dovra' poi essere scritto in una variabile di tipo DOUBLE
					Try
						' The number shown as hex is also stored on the control; if ValEsa throws,
						' the message goes to debug output and the stored value becomes 0, while
						' the "0x" text is still returned.
						bClassObj.Dato_ING_Scaled = ValEsa("0x" & bClassObj.DatoHex_Interpretato)
					Catch ex As Exception
						'Overflow integer 
						GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
						bClassObj.Dato_ING_Scaled = 0
					End Try

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_BINARIA
					' Only the displayed text is binary; the stored numeric value is still taken
					' from the "0x" hex form, exactly as in the hex branch.
					st = BIN_FROM_HEX(bClassObj.DatoHex_Interpretato)
					'Questo dato dovra' poi essere scritto in una variabile di tipo DOUBLE
					Try
						bClassObj.Dato_ING_Scaled = ValEsa("0x" & bClassObj.DatoHex_Interpretato)
					Catch ex As Exception
						'Overflow integer 
						GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
						bClassObj.Dato_ING_Scaled = 0
					End Try

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_STRINGA
					' The width passed is CustomSize evaluated with DisplayState.IsTooltipShown,
					' the same width used below for sign extension and the 8-byte test;
					' Dato_ING_Scaled is not updated in this branch and keeps whatever value it
					' had.
					st = STRING_FROM_HEX(bClassObj.DatoHex_Interpretato, bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
				Case Else

					' Float variables skip the G/O formula used for integers and are scaled by
					' IngOrigToScaledIng_X_Single before being formatted with CustomFormat.
					If bClassObj.DtbELFVarType = TalvaLor.VarType.FLOAT Then
						Dim my_value As Single = bClassObj.Valore_FLOAT_DaDevice
						my_value = bClassObj.CustomScaling.IngOrigToScaledIng_X_Single(my_value)
						bClassObj.Dato_ING_Scaled = my_value
						'Devo formattarlo come stringa
						st = NUM_to_STRINGA_formato(bClassObj.Dato_ING_Scaled, bClassObj.CustomFormat)
					Else
						Dim value_to_display As ULong = bClassObj.Valore_ULONG_DaDevice
						Dim value_expanded As Long

						' Signedness comes from the representation type. The raw unsigned reading
						' is sign-extended using CustomSize (bytes) as the width.
						If GallaNor.EvneZa.IsSigned(bClassObj.RepresentationAndControlType) Then
							'se è un numero negativo va considerato negativo e va convertito in category più grande
							'Rileggo il dato senza segno e poi lo metto nella variabile come intero
							value_expanded = BitSequenceHelper.ToSignedValue(value_to_display, CUShort(bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)))
						Else
							value_expanded = CLng(value_to_display)
						End If

						' Widths under 8 bytes are scaled in Double; 8-byte values go to the
						' identity shortcut or to Decimal, since a Double's 53-bit mantissa cannot
						' hold every 64-bit integer exactly.
						If bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) < 8 Then
							Dim my_value As Double = value_expanded
							' Scaling is y = ((x*G1+O1)/(x*G2+O2))*G3+O3; e.g. x=100, G1=2, O1=0,
							' G2=0, O2=1, G3=1, O3=-50 gives DEN=1, 200/1=200, then 200-50=150.
							Dim DEN As Double = my_value * bClassObj.CustomScaling.G2 + bClassObj.CustomScaling.O2
							If DEN <> 0 Then
								my_value = (my_value * bClassObj.CustomScaling.G1 + bClassObj.CustomScaling.O1) / DEN
							Else
								' A zero denominator gives 0 here, so after the last stage the
								' result equals O3 alone.
								my_value = 0.0R
							End If
							my_value = my_value * bClassObj.CustomScaling.G3 + bClassObj.CustomScaling.O3
							bClassObj.Dato_ING_Scaled = my_value
							st = NUM_to_STRINGA_formato(bClassObj.Dato_ING_Scaled, bClassObj.CustomFormat)
						Else
							' With identity scaling the integer is stored and formatted unchanged,
							' so no 64-bit precision is lost to arithmetic.
							If bClassObj.CustomScaling.IsIdentity Then
								bClassObj.Dato_ING_Scaled = value_expanded
								Dim format_str As String = bClassObj.CustomFormat
								' Every comma in the format string and in the formatted text
								' becomes a dot, so output such as "1,5" is returned as "1.5";
								' Trim removes surrounding spaces.
								format_str = Replace(format_str, ",", ".")
								Dim st_tmp As String = ""
								st_tmp = Trim(Format(value_expanded, format_str))
								st = Replace(st_tmp, ",", ".")
							Else
								' Same three-stage formula as the Double branch, computed in
								' Decimal for 8-byte values.
								Dim my_value As Decimal = value_expanded
								Dim DEN As Decimal = my_value * bClassObj.CustomScaling.G2 + bClassObj.CustomScaling.O2
								If DEN <> 0 Then
									my_value = (my_value * bClassObj.CustomScaling.G1 + bClassObj.CustomScaling.O1) / DEN
								Else
									' The Double literal 0.0R converts to Decimal zero, so the
									' result again reduces to O3 after the final stage.
									my_value = 0.0R
								End If
								my_value = my_value * bClassObj.CustomScaling.G3 + bClassObj.CustomScaling.O3
								bClassObj.Dato_ING_Scaled = my_value
								Dim format_str As String = bClassObj.CustomFormat
								format_str = Replace(format_str, ",", ".")
								Dim st_tmp As String = ""
								st_tmp = Trim(Format(my_value, format_str))
								st = Replace(st_tmp, ",", ".")
							End If
						End If
					End If
			End Select
			Return st
		End Function


		'''<summary>Can be used to offer a formatted string to a Release, whishing to offer some way of representing a control 
		''' </summary>
		'''<param name="bClassObj">Reporting control</param>
		'''<returns>Formatted string</returns>
		Public Function FormatValueWithFallback(ByRef bClassObj As VallaLin.CtrlWinClass) As String
			Dim st As String = ""

			' A local copy is switched, so the control's own RepresentationAndControlType is never
			' changed by the fallback.
			Dim rappresentazione_lavoro As Integer = bClassObj.RepresentationAndControlType

			' Only automatic, hex-disc and hex modes are forced to string when Rappresentabile is
			' False; e.g. a hex control becomes STRING_FROM_HEX text instead of "0x..." text,
			' while binary or numeric modes keep their branch.
			If bClassObj.Rappresentabile = False Then
				' STRUTTURA COMPLESSA
				If rappresentazione_lavoro = MelriZa.ECTBlockClass.RAPPRESENTAZIONE_AUTOMATICA OrElse rappresentazione_lavoro = MelriZa.ECTBlockClass.RAPPRESENTAZIONE_ESADECIMALE_DISC OrElse rappresentazione_lavoro = MelriZa.ECTBlockClass.RAPPRESENTAZIONE_ESADECIMALE Then
					rappresentazione_lavoro = MelriZa.ECTBlockClass.RAPPRESENTAZIONE_STRINGA
				End If
			End If
			' From here the branches match FormatValue, selected by the possibly overridden local
			' mode.
			Select Case rappresentazione_lavoro

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_ESADECIMALE, MelriZa.ECTBlockClass.RAPPRESENTAZIONE_SDECIMALE
					'Esadecimale
					st = "0x" & bClassObj.DatoHex_Interpretato

					'Questo dato dovra' poi essere scritto in una variabile di tipo DOUBLE
					Try
						bClassObj.Dato_ING_Scaled = ValEsa("0x" & bClassObj.DatoHex_Interpretato)
					Catch ex As Exception
						'Overflow integer 
						GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
						bClassObj.Dato_ING_Scaled = 0
					End Try

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_BINARIA
					st = BIN_FROM_HEX(bClassObj.DatoHex_Interpretato)
					'Questo dato dovra' poi essere scritto in una variabile di tipo DOUBLE
					Try
						bClassObj.Dato_ING_Scaled = ValEsa("0x" & bClassObj.DatoHex_Interpretato)
					Catch ex As Exception
						'Overflow integer 
						GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
						bClassObj.Dato_ING_Scaled = 0
					End Try

				Case MelriZa.ECTBlockClass.RAPPRESENTAZIONE_STRINGA
					st = STRING_FROM_HEX(bClassObj.DatoHex_Interpretato, bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))
				Case Else

					If bClassObj.DtbELFVarType = TalvaLor.VarType.FLOAT Then
						Dim my_value As Single = bClassObj.Valore_FLOAT_DaDevice
						my_value = bClassObj.CustomScaling.IngOrigToScaledIng_X_Single(my_value)
						bClassObj.Dato_ING_Scaled = my_value
						'Devo formattarlo come stringa
						st = NUM_to_STRINGA_formato(bClassObj.Dato_ING_Scaled, bClassObj.CustomFormat)
					Else
						Dim value_to_display As ULong = bClassObj.Valore_ULONG_DaDevice
						Dim value_expanded As Long
						' Signedness is still read from the control's own representation type, not
						' from the local override.
						If GallaNor.EvneZa.IsSigned(bClassObj.RepresentationAndControlType) Then
							'se è un numero negativo va considerato negativo e va convertito in category più grande
							'Rileggo il dato senza segno e poi lo metto nella variabile come intero
							value_expanded = BitSequenceHelper.ToSignedValue(value_to_display, CUShort(bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)))
						Else
							value_expanded = CLng(value_to_display)
						End If

						If bClassObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) < 8 Then
							Dim my_value As Double = value_expanded
							Dim DEN As Double = my_value * bClassObj.CustomScaling.G2 + bClassObj.CustomScaling.O2
							If DEN <> 0 Then
								my_value = (my_value * bClassObj.CustomScaling.G1 + bClassObj.CustomScaling.O1) / DEN
							Else
								my_value = 0.0R
							End If
							my_value = my_value * bClassObj.CustomScaling.G3 + bClassObj.CustomScaling.O3
							bClassObj.Dato_ING_Scaled = my_value
							st = NUM_to_STRINGA_formato(bClassObj.Dato_ING_Scaled, bClassObj.CustomFormat)
						Else
							If bClassObj.CustomScaling.IsIdentity Then
								bClassObj.Dato_ING_Scaled = value_expanded
								Dim format_str As String = bClassObj.CustomFormat
								format_str = Replace(format_str, ",", ".")
								Dim st_tmp As String = ""
								st_tmp = Trim(Format(value_expanded, format_str))
								st = Replace(st_tmp, ",", ".")
							Else
								Dim my_value As Decimal = value_expanded
								Dim DEN As Decimal = my_value * bClassObj.CustomScaling.G2 + bClassObj.CustomScaling.O2
								If DEN <> 0 Then
									my_value = (my_value * bClassObj.CustomScaling.G1 + bClassObj.CustomScaling.O1) / DEN
								Else
									my_value = 0.0R
								End If
								my_value = my_value * bClassObj.CustomScaling.G3 + bClassObj.CustomScaling.O3
								bClassObj.Dato_ING_Scaled = my_value
								Dim format_str As String = bClassObj.CustomFormat
								format_str = Replace(format_str, ",", ".")
								Dim st_tmp As String = ""
								st_tmp = Trim(Format(my_value, format_str))
								st = Replace(st_tmp, ",", ".")
							End If
						End If
					End If
			End Select
			Return st
		End Function

		' Recupera le variabili "Tx" relative ad un dispositivo di tipo Driver per una certa subdevice
		Public Function LoadCalibrationFormulas(ByRef mDict As Dictionary(Of String, GallaNor.CalibrationValueStructureAndContent), ByVal driverSubDevice As String) As Boolean
			' Returns True only when the CalibrationFormulas table is absent or the on-line read
			' returns True; when MyRead_DEVICE_MACRO returns False nothing is loaded and False is
			' returned.
			Dim merror As Boolean = False
			Dim bMultiVersionDevice As Boolean
			Dim DriverFileData As New DataSet
			Dim bProtectedDevice As System.Boolean = False
			Dim bOnlyHiddenForDeveloper As System.Boolean = False
			Dim EcuSeriesThatCanManageDevice As String = ""
			Dim bIsExportableDevice As System.Boolean = False
			Dim bCanBeAddedToList As Boolean = False

			' The device file name is passed through CleanMultiDeviceSuffix before the read, which
			' fills DriverFileData and the ByRef flags.
			If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode,
																DriverFileData, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full), bMultiVersionDevice,
																bProtectedDevice, bOnlyHiddenForDeveloper, EcuSeriesThatCanManageDevice, False, bIsExportableDevice, bCanBeAddedToList, False, True) Then
				'DeviceFound
				If DriverFileData.Tables.Contains("CalibrationFormulas") = False Then
					'formule non trovate, nessuna gestione
					merror = True
				Else

					' Formula variables for the trimmed subdevice name are added to the caller's
					' dictionary, which the on-line read below then also receives.
					GallaNor.EvneZa.RicavaVariabiliFormule(DriverFileData, mDict, Trim(driverSubDevice))

					Dim device_istance_al_file As String = DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full
					' The limits object uses the first server node's communication object and is
					' disposed whatever the read result.
					Dim myLimit As New TalvaLor.ECTLimitsClass(MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CalibrationEditor, MdiController.MenuDataSet, DisplayState.TitleText)
					If myLimit.Leggi_valori_formula_on_line(CType(MdiController.MdiForm, Form).Text, WindowMessageNotifier.DisplayMessageManagerName(), MdiController.RemoteDeviceManager, MdiController.RemoteAgent,
														   MdiController.CurrentAlterDeviceMode, device_istance_al_file, LandaVik.LorneNex.SoftwareCategory.DISPLAY, mDict) Then
						merror = True
					End If
					myLimit.Dispose()
				End If
			End If
			' The DataSet is disposed on every path, including when the device read fails.
			DriverFileData.Dispose()
			Return merror

		End Function

		Public Sub RebuildLayout()
			' Control order is renumbered first so the collected write orders match the current
			' controls.
			CalibrationWindowLoader.RenumberControlOrder(WindowIndex)
			_writeOrders.Clear()
			_sampleCount = 0

			' _sampleCount always ends equal to the number of entries in _writeOrders, one per
			' updatable control.
			For Each a_control As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
				If a_control.CtrlAggiornabile = True Then
					_writeOrders.Add(a_control.OrdineScritturaPerLogStoreEChart)
					_sampleCount += 1
				End If
			Next

			' Ascending sort makes the rotation below walk controls in write order.
			_writeOrders.Sort()

			' Prima ipotesi: assegno valori crescenti a partire da 5
			Dim yCord As Integer = 5

			' The scrollbar Value picks the first order shown: with 4 orders and Value=3, x=0..3
			' gives yy=2, 3, 0, 1; a single subtraction wraps correctly only while Value does not
			' exceed the count, which RefreshControls enforces.
			For x As Integer = 0 To _writeOrders.Count - 1
				'trovo il controllo con ordine = x

				' Scorre cicliche
				Dim xx As Integer = CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value
				' A Value of 0 is treated as 1, i.e. no rotation.
				If xx = 0 Then
					xx = 1
				End If
				Dim yy As Integer = x + xx - 1
				If yy >= _writeOrders.Count Then
					yy = yy - _writeOrders.Count
				End If

				' Unlike RefreshControls, the scan has no early exit, so every updatable control
				' sharing this order is stacked.
				Dim JumpOrdAtt As Integer = _writeOrders(yy)
				For Each a_control As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
					'Devo scansionare per trovare quello che ha l'ordine valido
					If a_control.CtrlAggiornabile = True Then
						If a_control.OrdineScritturaPerLogStoreEChart = JumpOrdAtt Then
							Dim thisControl As New Control
							Dim myVisibility As Boolean
							' Only visible controls are stacked, starting at y=5 with each next
							' Top at previous Top plus Height: heights 20 and 30 give Tops 5 and
							' 25, and the next starts at 55; hidden controls take no space.
							TryGetControl(a_control.MyKeyInCollection, myVisibility, thisControl)
							If myVisibility = True Then
								' Top is assigned only when it differs, avoiding a layout change
								' for controls already in place.
								If thisControl.Top <> yCord Then
									thisControl.Top = yCord
								End If
								yCord = yCord + thisControl.Size.Height
							End If
						End If
					End If
				Next

			Next
		End Sub


		''' <summary>Procedure to refresh the window controls with the current ECU Variables.</summary>
		''' <param name="must_reload">Specifies if window controls are shown again before being reloaded</param>
		''' <param name="assign_default_values">Passed to each control placement</param>
		''' <param name="force_update">Passed to each control placement when the window is not embedded</param>
		Public Sub RefreshControls(ByVal must_reload As Boolean, ByVal assign_default_values As Boolean, Optional ByVal force_update As Boolean = False)
			' Polling and the communication timer stay off while controls are rebuilt and are
			' restored to their previous states afterwards, not forced on.
			Dim old_attivo As Boolean = MainModule.PollingActive
			MainModule.PollingActive = False
			Dim old_enable_comms As Boolean = MdiController.MdiForm.CommunicationTimer.Enabled
			MdiController.MdiForm.CommunicationTimer.Enabled = False

			If GetChildKind() = CalibrationWindowLoader.WindowResult.MODALITA_COMUNICAZIONE_EMBEDDED Then
				Dim has_scroll_bar As Boolean = False
				' The scrollbar is found by name, so it is created once per panel and its
				' ValueChanged handler is attached only at creation.
				For Each CYZ As Control In ContentPanel.Controls
					If CYZ.Name = "VScrollBarO" Then
						has_scroll_bar = True
						Exit For
					End If
				Next
				If Not has_scroll_bar Then
					'Scrollbar generale senza sottofinestre
					Dim ScrollBarOb As New VScrollBar With {.Name = "VScrollBarO", .Dock = DockStyle.Right, .LargeChange = 1, .Value = 1, .Minimum = 1, .Maximum = 1, .Enabled = True, .Visible = True}
					ContentPanel.Controls.Add(ScrollBarOb)
					AddHandler CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
					CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Refresh()
					ContentPanel.Refresh()

					' The bar hosting this window in the active tab is recalculated so its layout
					' accounts for the newly docked scrollbar.
					Dim CurrTab As MelriZa.UserControlTabContainer = CalibrationWindowLoader.FindTabByPageKey(CalibrationOptions.ActiveTabTracker.GetActivePageKey())
					If CurrTab IsNot Nothing Then
						Dim MyBar As DevComponents.DotNetBar.Bar = CurrTab.GetBarFromWindowIndex(WindowIndex)
						If MyBar IsNot Nothing Then
							MyBar.RecalcLayout()
							MyBar.Refresh()
						End If
					End If

				End If
				'rebuild array
				CalibrationWindowLoader.RenumberControlOrder(WindowIndex)
				_writeOrders.Clear()
				_sampleCount = 0
				For Each a_control As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
					If a_control.CtrlAggiornabile = True Then
						_writeOrders.Add(a_control.OrdineScritturaPerLogStoreEChart)
						_sampleCount += 1
					End If
				Next

				_writeOrders.Sort()


				' Value is clamped to the count first, keeping the rotation index x+Value-1 under
				' twice the count so one wrap suffices.
				If _sampleCount > 0 Then
					If CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value > _sampleCount Then
						CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value = _sampleCount
						ContentPanel.Controls("VScrollBarO").Refresh()
					End If
				End If
				' Maximum equals the control count so each scroll step rotates by one control;
				' with no updatable controls the range stays 1..1 and the bar is disabled
				' afterwards.
				If _sampleCount > 0 Then
					If CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Maximum <> _sampleCount Then
						CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Minimum = 1
						CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Maximum = _sampleCount
						ContentPanel.Controls("VScrollBarO").Refresh()
					End If
				ElseIf _sampleCount <= 0 Then
					If CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Maximum <> 1 Then
						CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Minimum = 1
						CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Maximum = 1
						ContentPanel.Controls("VScrollBarO").Refresh()
					End If
				End If
				' A negative Value is reset to 1, while 0 is handled as 1 inside the loop.
				If CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value < 0 Then
					CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value = 1
					ContentPanel.Controls("VScrollBarO").Refresh()
				End If

				For x As Integer = 0 To _writeOrders.Count - 1

					Dim xx As Integer = CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value
					If xx = 0 Then
						xx = 1
					End If
					Dim yy As Integer = x + xx - 1
					If yy >= _writeOrders.Count Then
						yy = yy - _writeOrders.Count
					End If

					Dim JumpOrdAtt As Integer = _writeOrders(yy)
					For Each a_control As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
						'Devo scansionare per trovare quello che ha l'ordine valido
						If a_control.CtrlAggiornabile = True Then
							If a_control.OrdineScritturaPerLogStoreEChart = JumpOrdAtt Then
								Dim placed As Boolean = False
								' Only the first control with the matching order is placed, and
								' force_update is not passed in this mode.
								PlaceControl(assign_default_values, a_control, -1, placed, True, True, False)
								Exit For
							End If
						End If
					Next

				Next

				ContentPanel.Controls("VScrollBarO").Enabled = _sampleCount > 0
				ContentPanel.Controls("VScrollBarO").Refresh()
			ElseIf GetChildKind() = CalibrationWindowLoader.WindowResult.MODALITA_COMUNICAZIONE_DIRECT_MULTI Then


				' Direct-multi mode places every updatable control in cache order without the
				' scrollbar; with must_reload, controls reported visible are made Visible before
				' placement.
				For Each a_control As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
					If a_control.CtrlAggiornabile = True Then

						If must_reload Then
							Dim thisControl As New Control
							Dim myVisibility As Boolean
							TryGetControl(a_control.MyKeyInCollection, myVisibility, thisControl)
							If myVisibility = True Then
								thisControl.Visible = True
							End If
						End If
						Dim placed As Boolean = False
						PlaceControl(assign_default_values, a_control, -1, placed, True, True, force_update)

					End If
				Next
			End If
			' Previous polling and timer states are restored before the z-order and fit steps run.
			MainModule.PollingActive = old_attivo
			MdiController.MdiForm.CommunicationTimer.Enabled = old_enable_comms
			Dim hasInfo As Boolean = False
			' The "info" strip, the session strip and MoveButton are brought to front in that
			' order, leaving MoveButton topmost.
			For Each CYZ As Control In ContentPanel.Controls
				If CYZ.Name = "info" Then
					hasInfo = True
					Exit For
				End If
			Next
			If hasInfo = True Then
				CType(ContentPanel.Controls("info"), StatusStrip).BringToFront()
			End If
			ContentPanel.GetCalibrationSessionStrip().BringToFront()
			MoveButton.BringToFront()
			Dim myzoom As Single = 1.0F
			' ComputeFitRatio and SelectStackedControls are called for their effects; their
			' Boolean results are not acted on.
			If ComputeFitRatio(True, False, myzoom) Then

			End If
			If SelectStackedControls(True) Then

			End If

		End Sub

		''' <summary>Procedure to release internally allocated memory for window initialization.</summary>
		''' <param name="clean_controls">True to clear all the Windows Controls in the given container, false to release only objects holding data for the Window.</param>
		Public Sub ResetWindow(ByVal clean_controls As Boolean)
			' The chart timer is stopped before its variables are reset; if either call throws,
			' the message is printed and the reference is not cleared.
			If RealTimeStripChartObject IsNot Nothing Then
				Try
					RealTimeStripChartObject.StopTimer2()
					RealTimeStripChartObject.ResetChartVariables()
					RealTimeStripChartObject = Nothing
				Catch ex As Exception
					GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
				End Try
			End If

			' Object count and operation counters for this window return to zero before the cache
			' is released.
			DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra = 0
			SelectedControls.Clear()
			PendingKeys.Clear()
			DisplayState.FormStates(WindowIndex).OperationCounter = 0
			DisplayState.FormStates(WindowIndex).OperationIndex = 0

			' The cache entry may already be gone, for instance when a reset runs twice.
			If DisplayState.ControlCache.ContainsKey(WindowIndex) = True Then


				For Each Ctrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
					' In calibration sub-mode cached controls are not disposed; instead, for each
					' cached control, the calibration payload is sent with code 1100 when its
					' object GUID is not blank.
					If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
						'cancello solo gli Obj dell'oggetto passaggio per la calibrazione
						If New String(DisplayState.FormStates(WindowIndex).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
							WindowMessageNotifier.SendCopyDataPayload(DisplayState.FormStates(WindowIndex).CalibrazionePassaggio, 1100, Nothing)
						End If
					Else
						Ctrl.Dispose()
					End If
				Next
				' The entry is cleared and then removed, so the next load creates a fresh
				' dictionary for this window index.
				DisplayState.ControlCache(WindowIndex).Clear()
				DisplayState.ControlCache.Remove(WindowIndex)
			Else
			End If
			' With clean_controls False the WinForms controls stay on the panel, but ControlsByKey
			' is still emptied.
			If clean_controls Then
				ContentPanel.Controls.Clear()
			End If
			ControlsByKey.Clear()
			DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
		End Sub

	End Class
End Namespace
