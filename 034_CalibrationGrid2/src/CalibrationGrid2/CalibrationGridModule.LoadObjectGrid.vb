' Loads one calibration object into a form's grid editor. The object is a two-axis table stored as
' consecutive raw values in the calibration array. LoadObjectGrid reads the first axis, then the
' second axis, then the table body, and scales each value through the descriptor row that belongs
' to its part. It keeps each raw value in the displayed and default arrays and writes the scaled
' value to the grid. It then recolors the grid, resets per-object state, sets toolbar items and
' enables or disables animation for the object.
Imports System.Data.SqlClient

Imports VallaLin
Imports ECTBaseClassLibrary.ECTChartRoutines
Imports ECTBaseClassLibrary.ECTUserRoutines
Imports IxneLor.FormAndControlModule
Imports IxneLor.DialogoRicercaBase
Imports ZalreTra.CheckSumProviderClass
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Runtime.InteropServices
Imports System
Imports System.Reflection
Imports System.Xml.XPath
Imports System.Data.SqlTypes
Imports System.Data.Common
Imports TalvaLor
Imports GallaNor
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Presentation
Imports Nevron.System
Imports ExpandableGridView
Imports LandaVik
Imports App.State.ApplicationState
Imports App.Data.StartupModule
Imports App.Highlight
Imports CalibrationGrid
Imports BpGridLayout

Namespace CalibrationGrid2
	Partial Module CalibrationGridModule
		Public Sub LoadObjectGrid(ByVal indice_form As Integer, ByVal index_oggetto As Integer, Optional ByVal NoDoEvents As Boolean = False)

			' ProtonicReversal is True only when MaxIterations equals 1. It later decides which
			' axis name comes first in the corner cell.
			CalibrationEditors(indice_form).Grid_Filter.ProtonicReversal = (MaxIterations = 1)

			HideGridFilter(indice_form)

			SetBp3dLabel(indice_form, False, "", "")

			' Collapses row 0 of the layout to zero height. The row is scaled by ScaleY, so zero
			' stays zero at any DPI.
			CalibrationEditors(indice_form).LayOutVettore.RowStyles(0).Height = (0) * ScaleY

			CalibrationEditors(indice_form).LayOutVettore.Refresh()

			ReadCalibrationObject(indice_form, index_oggetto)

			ClearAnimationChannels(indice_form)

			Dim Rip As Integer

			Dim descrittore As GallaNor.OggettoDescrittoreClassFromDatabase
			Dim indice As UInt64, ValoreNum As Double

			descrittore = Calibrations(indice_form).OGGETTI_ARRAY(index_oggetto)


			' The counts are passed in the order second axis, first axis, followed by the display
			' format of the table-body row riga(2).
			UpdateBpsCount(indice_form, descrittore.Bp2Count, descrittore.Bp1Count, CType(descrittore.riga(2), RigaClass).Format)

			ResetFilterHeaderHeight(indice_form)

			' Sizes the display arrays to the axis counts and the grid totals before any cell is
			' written. The loops below index up to row Bp2Count and column Bp1Count.
			ContentArray.Dimensioni_vettore_visualizzato(CType(descrittore.Bp2Count, Integer), CType(descrittore.Bp1Count, Integer), Calibrations(indice_form).GridTotRows, Calibrations(indice_form).GridTotCols)

			ResetCellValues(indice_form)

			ColorGridHeaders(indice_form, index_oggetto)

			' BUTTON04 is shown only when the calibration is not read-only.
			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON04"), Not Calibrations(indice_form).BasicCalibrationInfo.ReadOnlyFlag)
			HighlightHelper.ClearHighlight(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON04"))

			Calibrations(indice_form).BPModificabileNelVettoreCorrente = True

			Rip = 0


			SetBp3dLabel(indice_form, False, "", "")

			CalibrationEditors(indice_form).LayOutVettore.RowStyles(0).Height = (0) * ScaleY

			CalibrationEditors(indice_form).LayOutVettore.Refresh()

			' GPaneltop is in twips, so it is converted to pixels for the grid's Top.
			CalibrationEditors(indice_form).Grid_Filter.Top = IxneLor.FormAndControlModule.TwipsToPixelsY(CalibrationEditors(indice_form), Calibrations(indice_form).GPaneltop)

			' First axis: Bp1Count values starting at QByte, one array element per value. They go
			' to row 0, columns 1..Bp1Count, scaled by riga(3).
			For index1 As Integer = 0 To (descrittore.Bp1Count - 1)
				Try
					' A failed read logs the message and uses 0. A descriptor that runs past the
					' array end shows zeros instead of aborting the whole load.
					indice = Calibrations(indice_form).Calibration_0based_Array(descrittore.byte_inizio.QByte + index1 + Rip)
				Catch ex As Exception
					SuperDebugPrint(ex.Message)
					indice = 0
				End Try

				ValoreNum = ScaleRawValue(indice, descrittore.riga(3), descrittore.BytesSingolaVar, descrittore.Signed)

				' Displayed and default arrays start equal, indexed as form, row, column; cell 0,0
				' is the corner.
				ContentArray.Vettore_visualizzato(indice_form, 0, index1 + 1) = CType(indice, Integer)
				ContentArray.Vettore_default(indice_form, 0, index1 + 1) = CType(indice, Integer)
				WriteCellValue(indice_form, 0, index1 + 1, ValoreNum, index_oggetto, 3)
			Next

			' Rip now skips the first axis, so the second axis starts right after it.
			Rip = Rip + descrittore.Bp1Count

			' Second axis: Bp2Count values placed in column 0, rows 1..Bp2Count, scaled by
			' riga(4).
			For index1 As Integer = 0 To (descrittore.Bp2Count - 1)

				Try
					indice = Calibrations(indice_form).Calibration_0based_Array(descrittore.byte_inizio.QByte + index1 + Rip)
				Catch ex As Exception
					SuperDebugPrint(ex.Message)
					indice = 0
				End Try
				ValoreNum = ScaleRawValue(indice, descrittore.riga(4), descrittore.BytesSingolaVar, descrittore.Signed)

				ContentArray.Vettore_visualizzato(indice_form, index1 + 1, 0) = CType(indice, Integer)
				ContentArray.Vettore_default(indice_form, index1 + 1, 0) = CType(indice, Integer)

				WriteCellValue(indice_form, index1 + 1, 0, ValoreNum, index_oggetto, 4)

			Next

			' After this line, Rip points past both axes to the start of the table body.
			Rip = Rip + descrittore.Bp2Count

			Dim BpVarVettore As Integer

			For index2 As Integer = 1 To (descrittore.Bp2Count)

				For index1 As Integer = 1 To (descrittore.Bp1Count)

					' The body is row-major with Bp1Count values per row. Example: QByte 100,
					' Bp1Count 3, Bp2Count 2 gives axes at 100..104 and body from 105. Cell
					' index2=2, index1=3 reads 105 + 1*3 + 2 = 110, the last of 11 values.
					BpVarVettore = (descrittore.byte_inizio.QByte + Rip)

					BpVarVettore = BpVarVettore + ((index2 - 1) * descrittore.Bp1Count)
					BpVarVettore = BpVarVettore + ((index1 - 1))

					Try
						indice = Calibrations(indice_form).Calibration_0based_Array(BpVarVettore)
					Catch ex As Exception
						SuperDebugPrint(ex.Message)
						indice = 0
					End Try

					' Body cells are scaled through riga(2), unlike the axes, which use riga(3)
					' and riga(4).
					ValoreNum = ScaleRawValue(indice, descrittore.riga(2), descrittore.BytesSingolaVar, descrittore.Signed)
					ContentArray.Vettore_visualizzato(indice_form, index2, index1) = CType(indice, Integer)
					ContentArray.Vettore_default(indice_form, index2, index1) = CType(indice, Integer)

					WriteCellValue(indice_form, index2, index1, ValoreNum, index_oggetto, 2)
				Next

			Next

			Dim stringa_errore As String

			CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(0, 0, LorneNex.COLORE_VALORI)
			' The corner label names both axes. When ProtonicReversal is True it reads "riga(3)
			' name \ riga(4) name"; otherwise the order is swapped.
			If CalibrationEditors(indice_form).Grid_Filter.ProtonicReversal = True Then
				stringa_errore = " " &
			Trim(CType(descrittore.riga(3), RigaClass).VarName) &
			" \ " &
			Trim(CType(descrittore.riga(4), RigaClass).VarName) & " "
			Else
				stringa_errore = " " &
				Trim(CType(descrittore.riga(4), RigaClass).VarName) &
				" \ " &
				Trim(CType(descrittore.riga(3), RigaClass).VarName) & " "
			End If


			CalibrationEditors(indice_form).Grid_Filter.SetCelltext(0, 0, stringa_errore, "")

			' Header cells (row 0 and column 0) take the header color, and every body cell takes
			' the value color.
			For I As Integer = 1 To descrittore.Bp1Count
				CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(0, I, LorneNex.COLORE_INTESTAZIONI)
			Next

			For I As Integer = 1 To descrittore.Bp2Count
				CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(I, 0, LorneNex.COLORE_INTESTAZIONI)
			Next

			For I As Integer = 1 To descrittore.Bp2Count
				For J As Integer = 1 To descrittore.Bp1Count
					CalibrationEditors(indice_form).Grid_Filter.SetFilteredCellBackColor(I, J, LorneNex.COLORE_VALORI)
				Next
			Next

			' Marks the descriptor as already read. Setting the local variable to Nothing
			' afterwards only drops this reference; the element in OGGETTI_ARRAY keeps the object,
			' and later lines read it again from there.
			descrittore.GiaLetto = True

			descrittore = Nothing

			SetBpsInEditPhase(indice_form, False)

			If IsVectorFlagSet(indice_form) = False Then
				SetArrayCalibrationView(indice_form, True)
			End If

			UpdateObjectLabel(indice_form, index_oggetto)

			CalibrationEditors(indice_form).InfoAssiCondivisi.Text = ""

			CalibrationEditors(indice_form).Grid_Filter.SetFirstDisplayedBp2(1)

			GridCalibration.RefreshBreakpointVisibility(indice_form, index_oggetto, True, False)

			' Clears the modified-object index for the newly loaded object.
			Calibrations(indice_form).MEMO_indice_oggetto_modificato = 0

			UpdateToolbarButtons(indice_form, index_oggetto)

			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON11"), False)
			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON12"), False)
			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON13"), False)
			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON14"), False)


			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON21"), False)
			' BUTTON03 is visible only on writable calibrations but always starts disabled here.
			CalibrationEditors(indice_form).SetToolbarItemVisibility(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON03"), (Calibrations(indice_form).BasicCalibrationInfo.ReadOnlyFlag = False))
			CalibrationEditors(indice_form).SetToolbarItemEnable(CalibrationEditors(indice_form).ToolStripVettore.Items("BUTTON03"), False)

			Dim Necessità_caricamento_canali_esterni As Boolean, Riga3 As String, Riga4 As String


			Riga3 = CType(Calibrations(indice_form).OGGETTI_ARRAY(index_oggetto).riga(3), RigaClass).ReferenceChannelStatTabOFactoryName

			Riga4 = CType(Calibrations(indice_form).OGGETTI_ARRAY(index_oggetto).riga(4), RigaClass).ReferenceChannelStatTabOFactoryName
			' Animation is enabled for TabelType 0 without further checks. For TabelType 1, both
			' axis reference channel names must be valid against animation channel 1's base and
			' the object must not be 3D. Any other TabelType disables it.
			If (Calibrations(indice_form).BasicCalibrationInfo.TabelType = 0) Or (Calibrations(indice_form).BasicCalibrationInfo.TabelType = 1 And Calibrations(indice_form).ECTCommObj.StoElfNameValidoRigido(Calibrations(indice_form).CanaliAnimazioni(1).DbMisBasePuro_get(), Riga3) And Calibrations(indice_form).ECTCommObj.StoElfNameValidoRigido(Calibrations(indice_form).CanaliAnimazioni(1).DbMisBasePuro_get(), Riga4) And (CType(Calibrations(indice_form).OGGETTI_ARRAY(index_oggetto), OggettoDescrittoreClass).ThreeD_type = False)) Then

				Calibrations(indice_form).extern_animation_referenceOK = True
				' Row height is updated after the flag is set, in both branches, so it can depend
				' on extern_animation_referenceOK.
				UpdateTableRowHeight(indice_form)

				SetAnimationActive(indice_form, True)
				SetAnimationAvailable(indice_form, True)
				CalibrationCommands.RefreshButtonVisibility(indice_form)
			Else
				Calibrations(indice_form).extern_animation_referenceOK = False
				UpdateTableRowHeight(indice_form)

				SetAnimationActive(indice_form, False)
				SetAnimationAvailable(indice_form, False)
				CalibrationCommands.RefreshButtonVisibility(indice_form)
			End If


			' UpdateChartLayout runs once before the breakpoint and channel-source resets below
			' and once after them.
			UpdateChartLayout(indice_form, index_oggetto)

			Calibrations(indice_form).LastBp2_trovato = 0
			Calibrations(indice_form).LastBp1_trovato = 0
			Calibrations(indice_form).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
			Calibrations(indice_form).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
			Calibrations(indice_form).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
			UpdateChartLayout(indice_form, index_oggetto)

			' Necessità_caricamento_canali_esterni is passed without being assigned here, so it
			' holds False unless the call sets it.
			ColorizeComparison(indice_form, True, Necessità_caricamento_canali_esterni, False)

			Calibrations(indice_form).LastDatoX_Grid(1) = ""
			Calibrations(indice_form).LastDatoX_Grid(2) = ""

			ContentArray.Vettore_colori(indice_form, 0, 0) = LorneNex.COLORE_VALORI

			' When NoDoEvents is True, the memo matrix reset and the toolbar-state update are
			' skipped. The error display update below still runs in every case.
			If Not NoDoEvents Then
				ResetMemoMatrix(indice_form)

				UpdateToolbarState(indice_form, index_oggetto)
			End If

			UpdateErrorDisplay(indice_form, index_oggetto, False)
		End Sub
	End Module
End Namespace
