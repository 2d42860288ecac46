' Loads one vector-shaped calibration object into a calibration editor's filtered grid. Row 0 gets
' breakpoint numbers 1 to Bp1Count and row 1 gets the scaled values; the editor's toolbar, layout,
' chart and animation state are then reset for vector display. LoadObjectIntoGrid4 takes each raw
' value from the in-memory Calibration_0based_Array, one byte per entry.
' LoadObjectIntoGridByReading fetches each value through ReadValueFromBytes at a two-byte stride,
' with the serial flag set. Both run ReadCalibrationObject before taking the descriptor from
' OGGETTI_ARRAY, fill ContentArray's displayed and default vectors with the same raw values, and
' hide the third-breakpoint controls through SetBp3dLabel.
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports App.Data
Imports App.State
Imports App.Highlight
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
	''' <summary>
	''' Draws the vector from bytes already held in memory; o_indice_cal selects the editor and
	''' calibration, and o_indice_OGGETTI_ARRAY_para selects the object descriptor. o_indietro skips
	''' the memo and toolbar-state reset at the end.
	''' </summary>
	Public Sub LoadObjectIntoGrid4(ByVal o_indice_cal As Integer, ByVal o_indice_OGGETTI_ARRAY_para As Integer, Optional ByVal o_indietro As Boolean = False)
		Dim s As String
		Dim j As Integer
		Dim o_byte_dato_hex As Byte
		Dim o_dato_single As Double
		Dim o_offset As Integer
		Dim o_da_seriale As Boolean = True
		Dim o_blocco_colonna_scer As Boolean
		Dim oggetto As OggettoDescrittoreClassFromDatabase
		' ProtonicReversal is True only while PageIndex is 1 and False on every other page.
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)
		HideGridFilter(o_indice_cal)
		SetBp3dLabel(o_indice_cal, False, "", "")
		' A zero height collapses the top row of the vector layout, and Refresh redraws it before
		' the grid is refilled.
		ApplicationState.CalibrationEditors(o_indice_cal).LayOutVettore.RowStyles.Item(0).Height = 0
		ApplicationState.CalibrationEditors(o_indice_cal).LayOutVettore.Refresh()
		' The object is read before its descriptor is fetched on the next lines, so the descriptor
		' reflects that read.
		ReadCalibrationObject(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ClearAnimationChannels(o_indice_cal)
		'**********settaggi del singolo oggetto
		oggetto = ApplicationState.Calibrations(o_indice_cal).OGGETTI_ARRAY(o_indice_OGGETTI_ARRAY_para)
		' The vector has a single breakpoint axis, so the count is passed for axis 1, with the
		' display format taken from descriptor row 2.
		UpdateBpsCount(o_indice_cal, 1, oggetto.Bp1Count, oggetto.riga(2).Format)
		ResetFilterHeaderHeight(o_indice_cal)
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)
		'**********variabile
		s = " " & (Trim(oggetto.riga(3).VarName)) & " "
		' Cell (1,0) is the row header carrying the variable name, and the corner cell (0,0) is
		' left empty.
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(1, 0, s, "")
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(0, 0, "", "")
		StartupModule.ContentArray.Dimensioni_vettore_visualizzato(0, oggetto.Bp1Count, ApplicationState.Calibrations(o_indice_cal).GridTotRows, ApplicationState.Calibrations(o_indice_cal).GridTotCols)
		ResetCellValues(o_indice_cal)
		ColorGridHeaders(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		'********** Blocco colonna (o Riga (qui no)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON04"), False)  'table OFF
		HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON04"))
		ApplicationState.Calibrations(o_indice_cal).BPModificabileNelVettoreCorrente = False
		o_offset = 0
		' Builds the header and values one column at a time, with grid column j+1 holding entry j.
		' With Bp1Count 0 the loop body never runs and only the headers set above remain.
		For j = 0 To oggetto.Bp1Count - 1
			' Str puts a leading space before positive numbers, which Trim removes: Str(3) gives "
			' 3" and the header shows "3".
			ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(0, j + 1, Trim(Str(j + 1)), "")
			Try
				' Each entry is one byte at QByte+j, since o_offset stays 0. For example, QByte
				' 100 and j 2 read index 102. An index outside the array throws, and the catch
				' logs the message and shows 0 instead of stopping the load.
				o_byte_dato_hex = ApplicationState.Calibrations(o_indice_cal).Calibration_0based_Array(oggetto.byte_inizio.QByte + j + o_offset)
			Catch ex As Exception
				SuperDebugPrint(ex.Message)
				o_byte_dato_hex = 0
			End Try
			' ScaleRawValue turns the raw byte into the shown number using descriptor row 3, the
			' per-variable byte size and the signed flag.
			o_dato_single = ScaleRawValue(o_byte_dato_hex, oggetto.riga(3), oggetto.BytesSingolaVar, oggetto.Signed)
			' Displayed and default vectors both receive the same raw value, so the freshly loaded
			' vector starts equal to its default.
			StartupModule.ContentArray.Vettore_visualizzato(o_indice_cal, 1, j + 1) = o_byte_dato_hex
			StartupModule.ContentArray.Vettore_default(o_indice_cal, 1, j + 1) = o_byte_dato_hex
			WriteCellValue(o_indice_cal, 1, j + 1, o_dato_single, o_indice_OGGETTI_ARRAY_para, 3)
		Next j
		' Colours value cells 1 to Bp1Count; cell 0 of that row was coloured before the loop.
		For j = 1 To oggetto.Bp1Count
			ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFilteredCellBackColor(1, j, COLORE_VALORI)
		Next
		' Here the flag is set even if some bytes fell into the catch and were shown as 0.
		oggetto.GiaLetto = True 'flag già letto (x NON leggere ogni volta seriale)

		' This only clears the local reference; the descriptor stays in OGGETTI_ARRAY with
		' GiaLetto already set.
		oggetto = Nothing 'dealloca

		'**********settaggi generali
		SetBpsInEditPhase(o_indice_cal, False)
		' The array view is switched on only when the vector flag is not already set.
		If Not IsVectorFlagSet(o_indice_cal) Then SetArrayCalibrationView(o_indice_cal, True)
		UpdateChartLayout(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		UpdateObjectLabel(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ApplicationState.CalibrationEditors(o_indice_cal).InfoAssiCondivisi.Text = ""
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFirstDisplayedBp1(1)
		' The modified-object index is reset to 0 for the newly loaded object.
		ApplicationState.Calibrations(o_indice_cal).MEMO_indice_oggetto_modificato = 0
		UpdateToolbarButtons(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON11"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON12"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON13"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON14"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON21"), False)
		' BUTTON03 is shown only for calibrations not marked read-only, and the next line disables
		' it in either case.
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(o_indice_cal).BasicCalibrationInfo.ReadOnlyFlag) 'calibration Buttone  
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemEnable(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON03"), False) 'calibration Buttone  
		' Zero row height and column width collapse the first row and column of Grid_layout.
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_layout.RowStyles(0).Height = 0
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_layout.ColumnStyles(0).Width = 0
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON26"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON40"), False)

		' Vectors get no animation, so the external reference is cleared and animation is turned
		' off and marked unavailable.
		ApplicationState.Calibrations(o_indice_cal).extern_animation_referenceOK = False
		UpdateTableRowHeight(o_indice_cal)
		SetAnimationActive(o_indice_cal, False)
		SetAnimationAvailable(o_indice_cal, False)
		CalibrationCommands.RefreshButtonVisibility(o_indice_cal)
		' Clears the last found breakpoint positions on both axes back to 0.
		ApplicationState.Calibrations(o_indice_cal).LastBp2_trovato = 0
		ApplicationState.Calibrations(o_indice_cal).LastBp1_trovato = 0
		' Resets the source buffers of animation channels 0, 1 and 2, so CanaliAnimazioni needs at
		' least three entries.
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		' Chart layout is recomputed again now that toolbar, layout and animation state have been
		' reset.
		UpdateChartLayout(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		'*********
		ColorizeComparison(o_indice_cal, True, o_blocco_colonna_scer, False)
		' Entries 1 and 2 of the last X data are cleared to empty strings for the new object.
		ApplicationState.Calibrations(o_indice_cal).LastDatoX_Grid(1) = ""
		ApplicationState.Calibrations(o_indice_cal).LastDatoX_Grid(2) = ""
		StartupModule.ContentArray.Vettore_colori(o_indice_cal, 0, 0) = COLORE_VALORI
		' When o_indietro is True, the memo matrix and toolbar state are left as they were.
		If o_indietro = False Then
			ResetMemoMatrix(o_indice_cal)
			UpdateToolbarState(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		End If

		' The error display is refreshed last, after all grid and toolbar state is in place.
		UpdateErrorDisplay(o_indice_cal, o_indice_OGGETTI_ARRAY_para, False)
	End Sub

	''' <summary>
	''' flag drives the visibility of the separator, label and text box together. The text box is
	''' always set read-only, and both loaders call this with False and empty strings to hide it.
	''' </summary>
	Public Sub SetBp3dLabel(ByVal indice_cal As Integer, ByVal flag As Boolean, Optional ByVal Etichetta As String = "", Optional ByVal Testo As String = "")
		ApplicationState.CalibrationEditors(indice_cal).BP3D_Separator.Visible = flag
		ApplicationState.CalibrationEditors(indice_cal).BP3D_Label.Text = Etichetta
		ApplicationState.CalibrationEditors(indice_cal).BP3D_Label.Visible = flag
		ApplicationState.CalibrationEditors(indice_cal).BP3D_TEXT.ReadOnly() = True
		ApplicationState.CalibrationEditors(indice_cal).BP3D_TEXT.Text = Testo
		ApplicationState.CalibrationEditors(indice_cal).BP3D_TEXT.Visible = flag
	End Sub

	''' <summary>
	''' Same sequence as LoadObjectIntoGrid4, but each value comes through ReadValueFromBytes, and
	''' GiaLetto is set only when every read succeeds.
	''' </summary>
	Public Sub LoadObjectIntoGridByReading(ByVal o_indice_cal As Integer, ByVal o_indice_OGGETTI_ARRAY_para As Integer, Optional ByVal o_indietro As Boolean = False) ' disegna la Vettore corrente
		Dim s As String
		Dim j As Integer
		' Unsigned 64-bit rather than Byte, so values wider than one byte are kept.
		Dim o_byte_dato_hex As UInt64
		' Starts True and turns False on the first failed read; it is never set back to True.
		Dim o_lettura_ok As Boolean = True
		Dim o_dato_single As Double
		Dim o_offset As Integer
		Dim o_da_seriale As Boolean = True
		Dim o_blocco_colonna_scer As Boolean
		Dim oggetto As OggettoDescrittoreClassFromDatabase
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)
		HideGridFilter(o_indice_cal)
		SetBp3dLabel(o_indice_cal, False, "", "")
		ApplicationState.CalibrationEditors(o_indice_cal).LayOutVettore.RowStyles.Item(0).Height = 0
		ApplicationState.CalibrationEditors(o_indice_cal).LayOutVettore.Refresh()
		ReadCalibrationObject(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ClearAnimationChannels(o_indice_cal)
		'**********settaggi del singolo oggetto
		oggetto = ApplicationState.Calibrations(o_indice_cal).OGGETTI_ARRAY(o_indice_OGGETTI_ARRAY_para)
		UpdateBpsCount(o_indice_cal, 1, oggetto.Bp1Count, oggetto.riga(2).Format)
		ResetFilterHeaderHeight(o_indice_cal)
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)
		'**********variabile
		s = " " & (Trim(oggetto.riga(3).VarName)) & " "
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(1, 0, s, "")
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(0, 0, "", "")
		StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, oggetto.Bp1Count, ApplicationState.Calibrations(o_indice_cal).GridTotRows, ApplicationState.Calibrations(o_indice_cal).GridTotCols)
		ResetCellValues(o_indice_cal)
		ColorGridHeaders(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		'********** Blocco colonna (o Riga (qui no)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON04"), False)  'table OFF
		HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON04"))
		ApplicationState.Calibrations(o_indice_cal).BPModificabileNelVettoreCorrente = False
		o_offset = 0
		For j = 0 To oggetto.Bp1Count - 1
			ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetCelltext(0, j + 1, Trim(Str(j + 1)), "")
			' The address advances two bytes per entry: QByte 200 and j 3 give 206. The device
			' name and the selected table's absolute start address are passed along with
			' o_da_seriale True. A failed read shows 0 and clears o_lettura_ok, and the loop
			' continues so every cell is still filled.
			If ReadValueFromBytes(o_indice_cal, ApplicationState.Calibrations(o_indice_cal).OGGETTI_ARRAY(o_indice_OGGETTI_ARRAY_para), oggetto.byte_inizio.QByte + (j + o_offset) * 2, ApplicationState.Calibrations(o_indice_cal).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(o_indice_cal).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), o_byte_dato_hex, o_da_seriale) = False Then '****SerialComm****
				o_byte_dato_hex = 0
				o_lettura_ok = False
			End If
			' The raw value is scaled exactly as in LoadObjectIntoGrid4, using descriptor row 3,
			' byte size and sign.
			o_dato_single = ScaleRawValue(o_byte_dato_hex, oggetto.riga(3), oggetto.BytesSingolaVar, oggetto.Signed)
			StartupModule.ContentArray.Vettore_visualizzato(o_indice_cal, 1, j + 1) = o_byte_dato_hex
			StartupModule.ContentArray.Vettore_default(o_indice_cal, 1, j + 1) = o_byte_dato_hex
			WriteCellValue(o_indice_cal, 1, j + 1, o_dato_single, o_indice_OGGETTI_ARRAY_para, 3)
		Next j
		For j = 1 To oggetto.Bp1Count
			ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFilteredCellBackColor(1, j, COLORE_VALORI)
		Next
		' Set only after every entry has been read successfully and written to the grid.
		If o_lettura_ok Then oggetto.GiaLetto = True 'flag già letto (x NON leggere ogni volta seriale)

		' Clears only the local reference; the descriptor in OGGETTI_ARRAY keeps its GiaLetto
		' state.
		oggetto = Nothing 'dealloca

		'**********settaggi generali
		SetBpsInEditPhase(o_indice_cal, False)
		' As in LoadObjectIntoGrid4, the array view is only enabled when the vector flag is clear.
		If Not IsVectorFlagSet(o_indice_cal) Then SetArrayCalibrationView(o_indice_cal, True)
		UpdateChartLayout(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		UpdateObjectLabel(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ApplicationState.CalibrationEditors(o_indice_cal).InfoAssiCondivisi.Text = ""
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_Filter.SetFirstDisplayedBp1(1)
		ApplicationState.Calibrations(o_indice_cal).MEMO_indice_oggetto_modificato = 0
		UpdateToolbarButtons(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON11"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON12"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON13"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON14"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON21"), False)
		' BUTTON03 is visible for writable calibrations but stays disabled after the next line.
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(o_indice_cal).BasicCalibrationInfo.ReadOnlyFlag) 'calibration Buttone  
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemEnable(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON03"), False) 'calibration Buttone  
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_layout.RowStyles(0).Height = 0
		ApplicationState.CalibrationEditors(o_indice_cal).Grid_layout.ColumnStyles(0).Width = 0
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON26"), False)
		ApplicationState.CalibrationEditors(o_indice_cal).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(o_indice_cal).ToolStripVettore.Items("BUTTON40"), False)

		ApplicationState.Calibrations(o_indice_cal).extern_animation_referenceOK = False
		UpdateTableRowHeight(o_indice_cal)
		SetAnimationActive(o_indice_cal, False)
		SetAnimationAvailable(o_indice_cal, False)
		CalibrationCommands.RefreshButtonVisibility(o_indice_cal)
		ApplicationState.Calibrations(o_indice_cal).LastBp2_trovato = 0
		ApplicationState.Calibrations(o_indice_cal).LastBp1_trovato = 0
		' Animation channels 0 to 2 get fresh source buffers, matching LoadObjectIntoGrid4.
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		ApplicationState.Calibrations(o_indice_cal).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize() 'init simulator buffer 
		UpdateChartLayout(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		'*********
		ColorizeComparison(o_indice_cal, True, o_blocco_colonna_scer, False)
		ApplicationState.Calibrations(o_indice_cal).LastDatoX_Grid(1) = ""
		ApplicationState.Calibrations(o_indice_cal).LastDatoX_Grid(2) = ""
		StartupModule.ContentArray.Vettore_colori(o_indice_cal, 0, 0) = COLORE_VALORI
		' Going back (o_indietro True) keeps the existing memo matrix and toolbar state.
		If o_indietro = False Then
			ResetMemoMatrix(o_indice_cal)
			UpdateToolbarState(o_indice_cal, o_indice_OGGETTI_ARRAY_para)
		End If

		' Errors are displayed only after the grid has been filled and the toolbar, layout and
		' animation state have been reset.
		UpdateErrorDisplay(o_indice_cal, o_indice_OGGETTI_ARRAY_para, False)
	End Sub
End Module
End Namespace
