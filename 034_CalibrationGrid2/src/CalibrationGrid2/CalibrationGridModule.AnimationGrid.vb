' Loads one calibration vector and its axis into the grid editor of one device, then prepares that
' editor's toolbar and animation state. InitializeAnimationGrid first clears the filter grid,
' layout row and animation channels and reads the object at ObjIndex. It then walks two
' consecutive blocks of the raw image: values scaled with riga(3) and axis points scaled with
' riga(2). Each raw number goes into both the displayed and default arrays of
' StartupModule.ContentArray, and each scaled number goes into a grid cell. The same deviceIndex
' selects entries in both ApplicationState.CalibrationEditors and ApplicationState.Calibrations,
' so the two arrays must stay in step.
Imports App.Data
Imports App.Highlight
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid
Imports LandaVik

Namespace CalibrationGrid2
	Partial Module CalibrationGridModule


		''' <summary>
		''' Carica un vettore nella griglia associata al device (index)
		''' </summary>
		''' <param name="deviceIndex">Indice della griglia nell'array di classe di DatiComuniCalibrationForm.vb</param>
		Public Sub InitializeAnimationGrid(ByVal deviceIndex As Integer, ByVal ObjIndex As Integer, Optional ByVal NoReferenceCheck As Boolean = False)

			Dim entry As String
			Dim IndexBp2 As Integer
			Dim Default_VAr_value As UInt64
			Dim effective_value As Double
			Dim totale_elementi_vettore As Integer
			Dim LeggiQuestaVar As Boolean = True

			'Aggiorno lo stato del Flag per la protronic reversal
			ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)

			HideGridFilter(deviceIndex)
			SetBp3dLabel(deviceIndex, False, "", "")
			' Setting the first row of LayOutVettore to zero height hides it; the Refresh makes
			' the change show before the grid is refilled.
			ApplicationState.CalibrationEditors(deviceIndex).LayOutVettore.RowStyles(0).Height = 0 * ApplicationState.ScaleY
			ApplicationState.CalibrationEditors(deviceIndex).LayOutVettore.Refresh()

			' This runs before the With block, which reads the fields of OGGETTI_ARRAY(ObjIndex).
			ReadCalibrationObject(deviceIndex, ObjIndex)

			ClearAnimationChannels(deviceIndex)

			Dim ReferenceName As String
			Dim DiffTrovate As Boolean

			With ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(ObjIndex)

				' The breakpoint count takes the axis format from riga(2), because riga(2)
				' describes the axis row.
				UpdateBpsCount(deviceIndex, 1, .Bp1Count, .riga(2).Format)
				ResetFilterHeaderHeight(deviceIndex)

				ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, LorneNex.COLORE_VALORI)
				' The padded name of the value row goes in the header cell of row 0; row 1 gets
				' the axis name below.
				entry = " " & Trim(.riga(3).VarName) & " "
				ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetCelltext(0, 0, entry, "")

				' X axis

				ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetFilteredCellBackColor(1, 0, LorneNex.COLORE_VALORI)
				entry = " " & Trim(.riga(2).VarName) & " "
				ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetCelltext(1, 0, entry, "")

				' The displayed vector is sized to one row of Bp1Count entries before the loops
				' below write into ContentArray.
				StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, ApplicationState.Calibrations(deviceIndex).GridTotRows, ApplicationState.Calibrations(deviceIndex).GridTotCols)

				ResetCellValues(deviceIndex)
				ColorGridHeaders(deviceIndex, ObjIndex)

				' BUTTON04 shows only when the calibration is not read-only. Any highlight left on
				' it from an earlier object is then cleared.
				ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.ReadOnlyFlag)
				Dim Button04 As ToolStripItem = ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON04")
				HighlightHelper.ClearHighlight(Button04)

				ApplicationState.Calibrations(deviceIndex).BPModificabileNelVettoreCorrente = True

				' Grid columns run from 1 to Bp1Count because column 0 holds the row names. If
				' Bp1Count is 0, no cells are read or written. When a read fails, 0 is stored, so
				' the row is still filled.
				For IndexBp2 = 0 To .Bp1Count - 1
					' Each element is read at a BytesSingolaVar stride from QByte. This row is scaled
					' with the riga(3) settings, the ones named in cell (0,0).
					If Not ReadValueFromBytes(deviceIndex, ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(ObjIndex), .byte_inizio.QByte + IndexBp2 * .BytesSingolaVar, ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), Default_VAr_value, LeggiQuestaVar) Then Default_VAr_value = 0
					effective_value = ScaleRawValue(Default_VAr_value, .riga(3), .BytesSingolaVar, .Signed)
					' The displayed and default arrays get the same raw value here; they only
					' differ once the user edits a cell.
					StartupModule.ContentArray.Vettore_visualizzato(deviceIndex, 0, IndexBp2 + 1) = CInt(Default_VAr_value)
					StartupModule.ContentArray.Vettore_default(deviceIndex, 0, IndexBp2 + 1) = CInt(Default_VAr_value)
					WriteCellValue(deviceIndex, 0, IndexBp2 + 1, effective_value, ObjIndex, 3)
				Next

				' The value count is kept so the second loop can step past the value block to
				' reach the axis block.
				totale_elementi_vettore = .Bp1Count

				For IndexBp2 = 0 To .Bp1Count - 1
					' The axis row follows the value row in the image. Example: with Bp1Count = 8,
					' 2-byte elements and QByte = 100, values are read from 100 to 114 and the
					' axis from 116 to 130.
					If Not ReadValueFromBytes(deviceIndex, ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(ObjIndex), .byte_inizio.QByte + (IndexBp2 + totale_elementi_vettore) * .BytesSingolaVar, ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), Default_VAr_value, LeggiQuestaVar) Then Default_VAr_value = 0
					effective_value = ScaleRawValue(Default_VAr_value, .riga(2), .BytesSingolaVar, .Signed)
					StartupModule.ContentArray.Vettore_visualizzato(deviceIndex, 1, IndexBp2 + 1) = CInt(Default_VAr_value)
					StartupModule.ContentArray.Vettore_default(deviceIndex, 1, IndexBp2 + 1) = CInt(Default_VAr_value)
					WriteCellValue(deviceIndex, 1, IndexBp2 + 1, effective_value, ObjIndex, 2)
				Next

				' Columns 1 to Bp1Count of row 0 take the header colour, and the same columns of
				' row 1 take the value colour.
				For IndexBp2 = 1 To .Bp1Count
					ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetFilteredCellBackColor(0, IndexBp2, LorneNex.COLORE_INTESTAZIONI)
				Next

				For IndexBp2 = 1 To .Bp1Count
					ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetFilteredCellBackColor(1, IndexBp2, LorneNex.COLORE_VALORI)
				Next

				' GiaLetto marks this object as already loaded.
				.GiaLetto = True

			End With

			SetBpsInEditPhase(deviceIndex, False)
			' The array view is switched on only when the vector flag is not already set.
			If Not IsVectorFlagSet(deviceIndex) Then SetArrayCalibrationView(deviceIndex, True)
			UpdateObjectLabel(deviceIndex, ObjIndex)

			ApplicationState.CalibrationEditors(deviceIndex).InfoAssiCondivisi.Text = ""
			' The grid scrolls back to the first data column, because column 0 holds the names.
			ApplicationState.CalibrationEditors(deviceIndex).Grid_Filter.SetFirstDisplayedBp1(1)

			GridCalibration.RefreshBreakpointVisibility(deviceIndex, ObjIndex, True, False)

			ApplicationState.Calibrations(deviceIndex).MEMO_indice_oggetto_modificato = 0

			UpdateToolbarButtons(deviceIndex, ObjIndex)

			' Only BUTTON11 stays visible in this group. BUTTON03 shows unless the calibration is
			' read-only, but it starts disabled.
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON11"), True)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON12"), False)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON13"), False)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON14"), False)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON21"), False)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.ReadOnlyFlag)
			ApplicationState.CalibrationEditors(deviceIndex).SetToolbarItemEnable(ApplicationState.CalibrationEditors(deviceIndex).ToolStripVettore.Items("BUTTON03"), False)

			ReferenceName = ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(ObjIndex).riga(3).ReferenceChannelStatTabOFactoryName

			' And binds tighter than Or, so this reads TabelType = 0 Or (TabelType = 1 And name
			' check). Neither operator short-circuits, so StoElfNameValidoRigido always runs. With
			' TabelType 0 animation is enabled whatever the check returns. With 1 it depends on
			' the check, and any other type disables it.
			If ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 1 And ApplicationState.Calibrations(deviceIndex).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(deviceIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), ReferenceName) Then
				' Both branches refresh row height and button visibility after setting the flag,
				' so the layout follows the new animation state.
				ApplicationState.Calibrations(deviceIndex).extern_animation_referenceOK = True
				UpdateTableRowHeight(deviceIndex)
				SetAnimationActive(deviceIndex, True)
				SetAnimationAvailable(deviceIndex, True)
				CalibrationCommands.RefreshButtonVisibility(deviceIndex)
			Else
				ApplicationState.Calibrations(deviceIndex).extern_animation_referenceOK = False
				UpdateTableRowHeight(deviceIndex)
				SetAnimationActive(deviceIndex, False)
				SetAnimationAvailable(deviceIndex, False)
				CalibrationCommands.RefreshButtonVisibility(deviceIndex)
			End If

			UpdateChartLayout(deviceIndex, ObjIndex)

			' The last found breakpoints and all three channel sources are reset, so tracking
			' starts fresh on the new object.
			ApplicationState.Calibrations(deviceIndex).LastBp2_trovato = 0
			ApplicationState.Calibrations(deviceIndex).LastBp1_trovato = 0
			ApplicationState.Calibrations(deviceIndex).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
			ApplicationState.Calibrations(deviceIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
			ApplicationState.Calibrations(deviceIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

			' The chart layout is recomputed again now that the channel sources have been
			' reinitialized.
			UpdateChartLayout(deviceIndex, ObjIndex)
			ColorizeComparison(deviceIndex, True, DiffTrovate, False)

			' Mette a 00 le coord del le 2 LastDatoZ
			ApplicationState.Calibrations(deviceIndex).LastDatoX_Grid(1) = ""
			ApplicationState.Calibrations(deviceIndex).LastDatoX_Grid(2) = ""
			' Cell (0,0) in the colour array is given the value colour.
			StartupModule.ContentArray.Vettore_colori(deviceIndex, 0, 0) = LorneNex.COLORE_VALORI

			' When NoReferenceCheck is True, the memo matrix and the toolbar state from the
			' previous object are left as they are.
			If Not NoReferenceCheck Then
				ResetMemoMatrix(deviceIndex)
				UpdateToolbarState(deviceIndex, ObjIndex)
			End If

			' The error display is updated last, after the grid, toolbar and animation state are
			' all set.
			UpdateErrorDisplay(deviceIndex, ObjIndex, False)

		End Sub

	End Module
End Namespace
