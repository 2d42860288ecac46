' Fills a two-row vector calibration grid for one project and one object index, then resets the
' editor's toolbar, layout, animation and chart state to match. Row 0 holds the breakpoint axis
' (index plus ZoomLevel), and row 1 holds raw calibration bytes, which are scaled for display.
' Both rows are written to Vettore_visualizzato and to Vettore_default, so the displayed and
' default copies start out equal. The chart layout is computed twice: once before and once after
' the stored breakpoint positions and animation channel sources are cleared.
Imports Microsoft.VisualBasic.ControlChars
Imports BRISATIXBaseClassLibrary.BRISATIXBaseClass
Imports BRISATIXBaseClassLibrary.ContenutoArray

Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports GallaNor.CommonModuleProtocolliAntiColl
Imports GallaNor.ProjPath_Class
Imports GallaNor.CalibLib_Class
Imports GallaNor.Oggetti_Descrittori_Class
Imports GallaNor.Stat_Class
Imports GallaNor.InputList_Class
Imports GallaNor.TreeView_Class
Imports GallaNor.Config_Area_Class
Imports GallaNor.Graphic_Config_Class
Imports GallaNor.Scale_Class
Imports GallaNor.SystemTime_Class
Imports LandaVik.LorneNex
Imports App.State.ApplicationState
Imports App.Data
Imports App.Highlight
Imports BpGridLayout
Imports CalibrationGrid


Namespace CalibrationGrid2
Partial Module CalibrationGridModule
	Public Sub ShowVectorCalibration(ByVal idx_Progetto As Integer, ByVal liv As Integer, Optional ByVal applico_modifiche As Boolean = False)
		Dim updateOK As Boolean
		Dim ForceRefreshNonModificabile As Boolean = True
		Dim t_errore As String

		' ProtonicReversal is true only when PageIndex is 1, and false for every other page.
		CalibrationEditors(idx_Progetto).Grid_Filter.ProtonicReversal = (PageIndex = 1)

		Call HideGridFilter(idx_Progetto)
		Call SetBp3dLabel(idx_Progetto, False, "", "")

		' The header row height scales with ScaleY; for example, 25 at ScaleY 1.5 gives 37.5.
		CalibrationEditors(idx_Progetto).LayOutVettore.RowStyles(0).Height = 25 * ScaleY
		CalibrationEditors(idx_Progetto).LayOutVettore.Refresh()

		' The return value is not acted on, so the grid is filled whether or not the read
		' succeeds.
		If ReadCalibrationObject(idx_Progetto, liv) Then
		End If

		Dim oggetto As OggettoDescrittoreClassFromDatabase = Calibrations(idx_Progetto).OGGETTI_ARRAY(liv)

		With Calibrations(idx_Progetto).OGGETTI_ARRAY(liv)
			Call UpdateBpsCount(idx_Progetto, 1, .Bp1Count, CType(.riga(2), RigaClass).Format)
			Call ResetFilterHeaderHeight(idx_Progetto)

			'Riga TITOLI VALORI ***********************************************************************************
			CalibrationEditors(idx_Progetto).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)
			' Cell (0,0) is the axis-row title and cell (1,0) the value-row title, so data columns
			' start at 1.
			t_errore = " #"
			CalibrationEditors(idx_Progetto).Grid_Filter.SetCelltext(0, 0, t_errore, "")

			CalibrationEditors(idx_Progetto).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)
			' The value-row title is the variable name from riga(2), trimmed and padded with one
			' space on each side.
			t_errore = " " & Trim(CType(.riga(2), RigaClass).VarName) & " "
			CalibrationEditors(idx_Progetto).Grid_Filter.SetCelltext(1, 0, t_errore, "")

			Call StartupModule.ContentArray.Dimensioni_vettore_visualizzato( _
			   1, .Bp1Count, Calibrations(idx_Progetto).GridTotRows, Calibrations(idx_Progetto).GridTotCols)

			Call ResetCellValues(idx_Progetto)
			Call ColorGridHeaders(idx_Progetto, liv)

			CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			  CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON04"), False)
			HighlightHelper.ClearHighlight( _
			  CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON04"))

			Calibrations(idx_Progetto).BPModificabileNelVettoreCorrente = False

			Dim dato_double As Double
			Dim dato_ulong As ULong

			Dim varByte As Byte

			Dim i_col As Integer
			Dim idx_valore_var As Integer

			i_col = 0
			' Column idx+1 of row 0 gets idx+ZoomLevel; for example, ZoomLevel 5 and Bp1Count 3
			' give columns 1 to 3 the values 5, 6 and 7. CULng raises an overflow if the sum is
			' negative.
			For idx_valore_var = 0 To (oggetto.Bp1Count - 1)

				dato_ulong = CULng(idx_valore_var + ZoomLevel)
				dato_double = dato_ulong

				' Integer copies go into both the displayed and default arrays, while the grid
				' cell receives the Double form.
				StartupModule.ContentArray.Vettore_visualizzato(idx_Progetto, 0, idx_valore_var + 1) = CInt(dato_ulong)
				StartupModule.ContentArray.Vettore_default(idx_Progetto, 0, idx_valore_var + 1) = CInt(dato_ulong)

				WriteCellValue(idx_Progetto, 0, idx_valore_var + 1, dato_double, liv, 3)

			Next idx_valore_var

			' i_col stays 0, so byte idx is read from QByte+idx; for example, QByte 100 and
			' Bp1Count 3 read bytes 100, 101 and 102.
			i_col = 0
			For idx_valore_var = 0 To (.Bp1Count - 1)

				' Any failure on the read, such as an index beyond the calibration array, is
				' logged and the value becomes 0, so the remaining columns are still filled.
				Try
					varByte = Calibrations(idx_Progetto).Calibration_0based_Array(.byte_inizio.QByte + idx_valore_var + i_col)
				Catch ex As Exception
					Call SuperDebugPrint(ex.Message)
					varByte = 0
				End Try
				' Only the scaled value reaches the visible cell; the arrays keep the unscaled
				' byte.
				dato_double = ScaleRawValue(varByte, .riga(2), .BytesSingolaVar, .Signed)
				StartupModule.ContentArray.Vettore_visualizzato(idx_Progetto, 1, idx_valore_var + 1) = CType(varByte, Integer)
				StartupModule.ContentArray.Vettore_default(idx_Progetto, 1, idx_valore_var + 1) = CType(varByte, Integer)
				WriteCellValue(idx_Progetto, 1, idx_valore_var + 1, dato_double, liv, 2)

			Next idx_valore_var

			' Colours cover columns 1 to Bp1Count, which are the same columns the two loops above
			' filled.
			For idx_valore_var = 1 To .Bp1Count
				CalibrationEditors(idx_Progetto).Grid_Filter.SetFilteredCellBackColor(0, idx_valore_var, COLORE_INTESTAZIONI)
			Next

			For idx_valore_var = 1 To .Bp1Count
				CalibrationEditors(idx_Progetto).Grid_Filter.SetFilteredCellBackColor(1, idx_valore_var, COLORE_VALORI)
			Next

			' GiaLetto is set only after both rows are written.
			.GiaLetto = True

		End With

		Call SetBpsInEditPhase(idx_Progetto, False)

		' The array view is switched on only when the vector flag is not already set.
		If Not IsVectorFlagSet(idx_Progetto) Then
			Call SetArrayCalibrationView(idx_Progetto, True)
		End If

		Call UpdateObjectLabel(idx_Progetto, liv)

		'SISTEMA IL VERTICAL SCROLL PER FARLO COINCIDERE CON LA PRIMA RIGA VISUALIZZATA

		CalibrationEditors(idx_Progetto).Grid_Filter.SetFirstDisplayedBp1(1)

		Call GridCalibration.RefreshBreakpointVisibility(idx_Progetto, liv, True, False)

		' The remembered index of the modified object is cleared for the newly shown vector.
		Calibrations(idx_Progetto).MEMO_indice_oggetto_modificato = 0

		'setta i bottoni ON-OFF-AUTO
		Call UpdateToolbarButtons(idx_Progetto, liv)

		'Page updwond and downwond buttons

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
				  CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON11"), True)

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			 CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON12"), False)  'pagina - 1

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			 CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON13"), False)  'pagina - 1

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			 CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON14"), False)  'pagina + 1


		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
				CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON21"), False)


		' The save button is shown only for calibrations that are not read-only, and it starts
		' disabled in either case.
		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
		   CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON03"), Not Calibrations(idx_Progetto).BasicCalibrationInfo.ReadOnlyFlag)  'Disable Save button if not available

		CalibrationEditors(idx_Progetto).SetToolbarItemEnable( _
			 CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON03"), False)

		'END Page updwond and downwond buttons

		'set layoutVettore Pag-s no visible

		CalibrationEditors(idx_Progetto).Grid_layout.RowStyles(0).Height = 0.0F  'tr 0
		CalibrationEditors(idx_Progetto).Grid_layout.ColumnStyles(0).Width = 0.0F  'tr 0

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			 CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON26"), False)  'toolbar 26

		CalibrationEditors(idx_Progetto).SetToolbarItemVisibility( _
			   CalibrationEditors(idx_Progetto).ToolStripVettore.Items("BUTTON40"), False)  'pagS------------------------------------

		Dim StrReferenceChannel As String
		StrReferenceChannel = oggetto.riga(3).ReferenceChannelStatTabOFactoryName

		Calibrations(idx_Progetto).extern_animation_referenceOK = False

		Call UpdateTableRowHeight(idx_Progetto)

		Call SetAnimationActive(idx_Progetto, False)
		Call SetAnimationAvailable(idx_Progetto, False)
		Call CalibrationCommands.RefreshButtonVisibility(idx_Progetto)

		UpdateChartLayout(idx_Progetto, liv)

		'###########################################################################
		'important patch +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
		'per inizializzare questi due valori 
		'       LastBp2_trovato
		'       LastBp1_trovato
		'necessario per utilizzare la risoluzione della scala GraphViewSize verticale
		'con grafica variabile

		Calibrations(idx_Progetto).LastBp2_trovato = 0
		Calibrations(idx_Progetto).LastBp1_trovato = 0

		' Indices 0, 1 and 2 are fixed, so CanaliAnimazioni needs at least three entries.
		Calibrations(idx_Progetto).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
		Calibrations(idx_Progetto).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
		Calibrations(idx_Progetto).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

		' The second layout pass runs after the breakpoint positions and channel sources are
		' reset, so it works from the cleared values.
		UpdateChartLayout(idx_Progetto, liv)
		'###########################################################################


		Call ColorizeComparison(idx_Progetto, True, updateOK, False)

		'azzeramento indice ultimo valore Y
		Calibrations(idx_Progetto).LastDatoX_Grid(1) = ""
		' Only entries 1 and 2 are cleared; entry 0 is left as it was.
		Calibrations(idx_Progetto).LastDatoX_Grid(2) = ""

		' The top-left colour entry matches the COLORE_VALORI given to grid cell (0,0) above.
		StartupModule.ContentArray.Vettore_colori(idx_Progetto, 0, 0) = COLORE_VALORI

		' When changes are being applied, the memo matrix and the toolbar state are kept rather
		' than reset.
		If Not applico_modifiche Then
			Call ResetMemoMatrix(idx_Progetto)

			Call UpdateToolbarState(idx_Progetto, liv)
		End If

		' The error display is refreshed last, after the grid, toolbar and chart state above have
		' been set.
		Call UpdateErrorDisplay(idx_Progetto, liv, False)

	End Sub
End Module
End Namespace
