' Turns an Enter key press on a calibration grid into an edit of the selected cells, and refreshes
' the vector toolbar when the grid selection changes. HandleGridKeyDown first keeps the current
' cell inside the visible breakpoint area, then saves the selection and asks TryLoadCellEditData
' to collect the scaling, limits, labels and breakpoint axis values for the cell. That data goes
' to StartupModule.ActiveCalibrationModifier, which runs the edit and returns the changed values.
' While that runs, selchange_proibito is True, so RefreshGridToolbarState returns at once and does
' not react to selection changes made during the edit. GetSelectedNodeIndex reads the calibration
' index stored on the tree view's selected node.
Imports DevComponents.AdvTree
Imports GallaNor
Imports GallaNor.EvneZa
Imports App.Data
Imports App.State
Imports CalibrationGrid2
Imports CalibrationTreeView

Namespace BpGridLayout
Partial Module CalibrationCommands

#Region "   Gestione Tastiera"

	''' <summary>
	''' e is the pressed key and m indexes both ApplicationState.Calibrations and
	''' ApplicationState.CalibrationEditors. Focus always returns to Grid_New at the end, whatever
	''' key was pressed.
	''' </summary>
	Sub HandleGridKeyDown(e As System.Windows.Forms.Keys, m As Int32)

		' An object index of 0 means no object is selected, so there is nothing to edit.
		Dim num_oggetto As Int32 = ApplicationState.Calibrations(m).indice_oggetto
		If num_oggetto = 0 Then Exit Sub

		Dim BP2_index As Int32, BP1_index As Int32
		ApplicationState.CalibrationEditors(m).Grid_Filter.GetCurrentCellBPsIndexes(BP2_index, BP1_index)
		' The current cell reports both breakpoint indexes as 0 when there is no usable cell.
		If BP2_index = 0 And BP1_index = 0 Then Exit Sub

		' The clamping only happens outside the breakpoint edit phase. In that phase, cells before
		' the first visible index stay reachable.
		If Not CalibrationGridModule.AreBpsInEditPhase(m) Then
			If BP2_index < CalibrationGridModule.GetFirstVisibleBp2Index(m, num_oggetto) Then ApplicationState.CalibrationEditors(m).Grid_Filter.SetCurrentCellCoordinates(num_oggetto, CalibrationGridModule.GetFirstVisibleBp2Index(m, num_oggetto), BP1_index)
			' This uses BP2_index, raised to the first visible one when it is below it.
			If BP1_index < CalibrationGridModule.GetFirstVisibleBp1Index(m, num_oggetto) Then ApplicationState.CalibrationEditors(m).Grid_Filter.SetCurrentCellCoordinates(num_oggetto, Math.Max(BP2_index, CalibrationGridModule.GetFirstVisibleBp2Index(m, num_oggetto)), CalibrationGridModule.GetFirstVisibleBp1Index(m, num_oggetto))
		End If


		' The key is ignored while the direct-input, absolute-correction or percentage-correction
		' box has focus, so Enter typed there is not taken as a grid edit.
		If Not ApplicationState.CalibrationEditors(m).Valore_input_diretto.Focused And Not ApplicationState.CalibrationEditors(m).correzione_assoluta_valore.Focused And Not ApplicationState.CalibrationEditors(m).correzione_percentuale_valore.Focused Then
			Select Case e
				Case Keys.Enter

					Dim Oggetto As OggettoDescrittoreClassFromDatabase = Nothing

					Dim Riga_indice As Int32, Colonna_indice As Int32
					Dim Scaling As New ScaleConverter
					Dim Valore_min As Double, Valore_max As Double
					Dim VarNameSpecification As String = "", FormatSpecification As String = "", UnitaText As String = ""
					Dim IndicesList As New List(Of GridBPsIndexes)
					Dim LastBP2Value As Double, LastBP1Value As Double
					Dim VarNameBP1 As String = ""
					Dim UnitaBp1 As String = ""
					Dim FormatBp1 As String = ""
					Dim Bp2Values() As Double = {}
					Dim VarNameBP2 As String = ""
					Dim UnitaBp2 As String = ""
					Dim FormatBp2 As String = ""
					Dim Bp1Values() As Double = {}


					' The selection is saved before the modifier runs, because the edit and
					' Apply_SettaggioBP can change what is selected.
					SaveGridSelection(m)

					' Passing -1, -1 tells TryLoadCellEditData to use the grid's current cell
					' instead of given indexes. A False result means the cell is read-only or
					' cannot be edited, and nothing else happens.
					If TryLoadCellEditData(m, (num_oggetto), Oggetto, -1, -1, Riga_indice, Colonna_indice, Scaling, Valore_min, Valore_max, VarNameSpecification, FormatSpecification, UnitaText, IndicesList, LastBP2Value, LastBP1Value, VarNameBP1, UnitaBp1, FormatBp1, Bp2Values, VarNameBP2, UnitaBp2, FormatBp2, Bp1Values) Then
						' This flag makes RefreshGridToolbarState return early until it is cleared
						' below, so selection events raised during the edit are ignored.
						ApplicationState.Calibrations(m).selchange_proibito = True

						' This tells the modifier whether a shared axis is in progress. The same
						' flag is passed back when the modified data is recovered.
						Dim AsseCondivisoInCorso As Boolean = ApplicationState.GetTableModified(m)

						StartupModule.ActiveCalibrationModifier.InizializzaDati(m, ApplicationState.Calibrations(m).BasicCalibrationInfo, ApplicationState.Calibrations(m).StepChangedBufferInfo, _
												  ApplicationState.Calibrations(m).ECTCommObj, ApplicationState.Calibrations(m).CalibJalvaNoObj, _
												 ApplicationState.CalibrationEditors(m), CType(Oggetto, OggettoDescrittoreClass), StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, _
												  ApplicationState.LanguageCode, ApplicationState.LanguageIndex, StartupModule.ContentArray, ApplicationState.Calibrations(m).Calibration_0based_Array, AsseCondivisoInCorso, ApplicationState.Calibrations(m).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(m).BasicCalibrationInfo.Devicename).LSBMSB, _
												  CalibrationGridModule.CalibrationMinValue, CalibrationGridModule.CalibrationMaxValue, CalibrationGridModule.GetFirstVisibleBp2Index(m, num_oggetto), CalibrationGridModule.GetFirstVisibleBp1Index(m, num_oggetto), Oggetto.Bp2Count, _
												  Oggetto.Bp1Count, ApplicationState.Calibrations(m).BPModificabileNelVettoreCorrente, CalibrationGridModule.CalibrationStepSize, ApplicationState.Calibrations(m).SessionDataLocalCopy)


						' Grid_key_filter receives the collected edit data and the three input
						' boxes. Only a True result is followed by copying the data back and
						' applying it.
						If (StartupModule.ActiveCalibrationModifier.Grid_key_filter(My.Forms.MainForm, ApplicationState.Calibrations(m).BPsInFaseEditazione, 7, Riga_indice, Colonna_indice, Scaling, Valore_min, Valore_max, VarNameSpecification, FormatSpecification, UnitaText, IndicesList, LastBP2Value, LastBP1Value, VarNameBP1, UnitaBp1, FormatBp1, Bp2Values, VarNameBP2, UnitaBp2, FormatBp2, Bp1Values, _
												ApplicationState.CalibrationEditors(m).correzione_assoluta_valore, ApplicationState.CalibrationEditors(m).correzione_percentuale_valore, ApplicationState.CalibrationEditors(m).Valore_input_diretto)) Then

							' The modified values are copied back into ContentArray and the
							' 0-based calibration array.
							StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati(StartupModule.ContentArray, ApplicationState.Calibrations(m).Calibration_0based_Array, AsseCondivisoInCorso, ApplicationState.Calibrations(m).StepChangedBufferInfo)


							' The new values are applied to the object's breakpoint settings.
							Apply_SettaggioBP(m, num_oggetto, True, False)


						End If
						' The flag is cleared whether or not the edit was confirmed.
						ApplicationState.Calibrations(m).selchange_proibito = False

					End If
			End Select
		End If

		' Any exception from moving focus back to the grid is swallowed.
		Try
			ApplicationState.CalibrationEditors(m).ActiveControl = ApplicationState.CalibrationEditors(m).Grid_New
		Catch ex As Exception

		End Try


	End Sub

#End Region

#Region "   Ricezione Selezione dalla griglia"

	''' <summary>
	''' The ByRef outputs are meant to be read only when the result is True. Outputs filled after a
	''' failed check keep whatever was written before the False return. A value above -1 in
	''' grid_bp2_index means the caller supplied the cell; otherwise the grid's current cell is
	''' used.
	''' </summary>
	Function TryLoadCellEditData(Devnumber As Int32, object_idx As Int32, ByRef Oggetto As OggettoDescrittoreClassFromDatabase, grid_bp2_index As Int32, grid_bp1_index As Int32, ByRef bp2_indexCELLA As Int32, ByRef bp1_indexCELLA As Int32, ByRef Scaling As ScaleConverter, ByRef Valore_min As Double, ByRef Valore_max As Double, ByRef VarNameSpecification As String, ByRef FormatSpecification As String, ByRef UnitaText As String, ByRef IndicesList As List(Of GridBPsIndexes), ByRef LastBP2Value As Double, ByRef LastBP1Value As Double, ByRef VarNameBP1 As String, ByRef UnitaBp1 As String, ByRef FormatBp1 As String, ByRef Bp2Values() As Double, ByRef VarNameBP2 As String, ByRef UnitaBp2 As String, ByRef FormatBp2 As String, ByRef Bp1Values() As Double) As Boolean


		If ApplicationState.Calibrations(Devnumber).BasicCalibrationInfo.ReadOnlyFlag Then Return False

		If object_idx = 0 Then Return False

		Oggetto = ApplicationState.Calibrations(Devnumber).OGGETTI_ARRAY(object_idx)

		If grid_bp2_index > -1 Then
			bp2_indexCELLA = grid_bp2_index
			bp1_indexCELLA = grid_bp1_index
		Else
			ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetCurrentCellBPsIndexes(bp2_indexCELLA, bp1_indexCELLA)
		End If

		' The selected cells are read here. RiordinaSelezione later reorders this list, and its
		' first and final entries then mark the edges of the edited block.
		ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetSelectedCells(IndicesList)

		If IndicesList.Count > 0 Then
			Dim BPsInList As Boolean = False

			For Each item As GridBPsIndexes In IndicesList
				If item.Bp1Index_Base1 = bp1_indexCELLA And item.Bp2Index_Base1 = bp2_indexCELLA Then
					BPsInList = True
					Exit For
				End If
			Next

			' If the anchor cell is not part of the selection, the first selected cell becomes the
			' anchor, so the row data below matches the cells being edited.
			If Not BPsInList Then
				If IndicesList.Count > 0 Then
					bp1_indexCELLA = IndicesList(0).Bp1Index_Base1
					bp2_indexCELLA = IndicesList(0).Bp2Index_Base1
				End If

			End If
		End If

		' GetDimensionKind picks which row descriptor of the object (riga) describes this cell.
		' Its scaling and limits are used for the edit.
		Dim Riga_indice As Int32 = CalibrationGridModule.GetDimensionKind(Devnumber, object_idx, bp2_indexCELLA, bp1_indexCELLA)


		' During breakpoint editing, cells whose dimension kind is 2 cannot be edited.
		If CalibrationGridModule.AreBpsInEditPhase(Devnumber) Then
			If Riga_indice = 2 Then Return False
		End If


		' Only objects with a tipondim of 1 or 2 are edited here. Every other type ends the
		' function with False.
		Select Case Oggetto.tipondim
			Case 1, 2
				'continuo l'esecuzione
			Case Else

				Return False ' termino la funzione
		End Select

		' The scaling is cloned, so changes the modifier makes to Scaling do not reach the
		' object's row descriptor.
		Scaling = CType(Oggetto.riga(Riga_indice).Scaling.Clone, ScaleConverter)
		Valore_min = CType(Oggetto.riga(Riga_indice), RigaClass).MinEdit
		Valore_max = CType(Oggetto.riga(Riga_indice), RigaClass).MaxEdit
		VarNameSpecification = CType(Oggetto.riga(Riga_indice), RigaClass).VarName
		FormatSpecification = CType(Oggetto.riga(Riga_indice), RigaClass).Format
		UnitaText = CType(Oggetto.riga(Riga_indice), RigaClass).Unita

		Dim MinIng As Double, MaxIng As Double
		Dim MinBin As UInt64, MaxBin As UInt64
		' MinMaxIngCalcolato works out the engineering and binary ranges from the scaling and
		' storage format. All four values at zero is taken as a variable with no settings, which
		' is treated as read-only.
		GallaNor.EvneZa.MinMaxIngCalcolato(Scaling, Oggetto.BytesSingolaVar, Oggetto.lunghezza_in_bytes.QBit, Oggetto.Signed, Oggetto.FloatValue, MinIng, MaxIng, MinBin, MaxBin)

		If MinIng = 0 And MaxIng = 0 And MinBin = 0 And MaxBin = 0 Then
			'variabile non impostata, si deve settare read only

			Return False

		End If

		Dim AsseCondiviso As Boolean = False
		' RiordinaSelezione reorders the list and reports through AsseCondiviso whether the
		' selection should get axis value arrays. When that flag is False, only the two Last
		' values are filled below.
		StartupModule.ActiveCalibrationModifier.RiordinaSelezione(IndicesList, AsseCondiviso)
		If IndicesList.Count > 0 Then
			With Oggetto

				' N.B. le prossime righe sono vere indipendentemente che si lavori su Dev 1 o Dev 2
				Dim lastBP2Index As Int32 = IndicesList(0).Bp2Index_Base1
				Dim lastBP1Index As Int32 = IndicesList(0).Bp1Index_Base1
				Dim firstBP2Index As Int32 = IndicesList(IndicesList.Count - 1).Bp2Index_Base1
				Dim firstBP1Index As Int32 = IndicesList(IndicesList.Count - 1).Bp1Index_Base1

				' Objects with a shared axis take the frame scaling from row 3 instead of row 2.
				Dim i_Rif As Int32 = 2
				If (.AsseCondiviso = True) Then
					i_Rif = 3
				Else
					i_Rif = 2
				End If


				' N.B. le prossime righe sono vere indipendentemente che si lavori su Dev 1 o Dev 2
				Dim RigaBp_indice As Int32

				' FrameScaling decodes both corner cells of the selection from the displayed
				' vector.
				Dim FrameScaling As New ScaleConverter
				FrameScaling = CType(.riga(i_Rif).Scaling.Clone, ScaleConverter)

				' calcolo BP2LastValue
				If .BytesSingolaVar = 1 Then
					Dim VarBP2ValoreCorrenteEnum As Byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), lastBP2Index, lastBP1Index))
					LastBP2Value = FrameScaling.BintoingDouble_X(VarBP2ValoreCorrenteEnum, CInt(.BytesSingolaVar), .Signed)
				Else
					Dim VarBP2ValoreCorrenteEnum As UInt64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), lastBP2Index, lastBP1Index))
					LastBP2Value = FrameScaling.BintoingDouble_X(VarBP2ValoreCorrenteEnum, CInt(.BytesSingolaVar), .Signed)
				End If

				' calcolo BP1LastValue

				If .BytesSingolaVar = 1 Then
					Dim VarBP1ValoreCorrenteEnum As Byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), firstBP2Index, firstBP1Index))
					LastBP1Value = FrameScaling.BintoingDouble_X(VarBP1ValoreCorrenteEnum, CInt(.BytesSingolaVar), .Signed)
				Else
					Dim VarBP1ValoreCorrenteEnum As UInt64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), firstBP2Index, firstBP1Index))
					LastBP1Value = FrameScaling.BintoingDouble_X(VarBP1ValoreCorrenteEnum, CInt(.BytesSingolaVar), .Signed)
				End If

				If AsseCondiviso Then

					' For shared-axis or virtual breakpoints there are no real axis values, so the
					' arrays hold 1-based positions. For example, lastBP1Index 3 and firstBP1Index
					' 6 give Bp2Values = {1, 2, 3, 4}.
					If .AsseCondiviso Or .BpVirtuali Then

						FormatBp1 = "#0"
						VarNameBP1 = "#"
						UnitaBp1 = "#"
						' ReDim takes the upper bound, so the array has one more element than the
						' index difference. The loop fills it only when lastBP1Index is not above
						' firstBP1Index.
						ReDim Bp2Values(Math.Abs(firstBP1Index - lastBP1Index))

						For k As Int32 = lastBP1Index To firstBP1Index
							Bp2Values(k - lastBP1Index) = k - lastBP1Index + 1
						Next

						If .tipondim = 2 Then

							FormatBp2 = "#0"
							VarNameBP2 = "#"
							UnitaBp2 = "#"

							ReDim Bp1Values(Math.Abs(firstBP2Index - lastBP2Index))

							For k As Int32 = lastBP2Index To firstBP2Index
								Bp1Values(k - lastBP2Index) = k - lastBP2Index + 1
							Next
						End If

					Else

						' Column indexes are looked up on breakpoint row 0. That row gives the
						' descriptor for the labels and scaling of this axis.
						RigaBp_indice = CalibrationGridModule.GetDimensionKind(Devnumber, object_idx, 0, lastBP1Index)

						Dim FrameScaling1 As New ScaleConverter
						FrameScaling1 = CType(.riga(RigaBp_indice).Scaling.Clone, ScaleConverter)

						FormatBp1 = CType(.riga(RigaBp_indice), RigaClass).Format
						VarNameBP1 = CType(Oggetto.riga(RigaBp_indice), RigaClass).VarName

						UnitaBp1 = CType(Oggetto.riga(RigaBp_indice), RigaClass).Unita

						ReDim Bp2Values(Math.Abs(firstBP1Index - lastBP1Index))

						For k As Int32 = lastBP1Index To firstBP1Index
							Dim BP2Valore As Double
							' For equally spaced arrays or arrays with shared axes, the value is
							' parsed from the grid header text with Val. Val reads only the
							' leading number. If the header call throws, the exception is only
							' printed, and BP2Valore, declared without an initializer inside the
							' loop, keeps its value from the previous pass, or 0 on the first.
							If .Equispaziato Or .ArrayConAssiCondivisi Then
								Try
									BP2Valore = Val(ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetBp1HeaderText(k))
								Catch ex As Exception
									SuperDebugPrint(ex.Message)
								End Try
							Else

								' calcolo BP2Value
								If .BytesSingolaVar = 1 Then
									Dim BP2ValoreEnum As Byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), 0, k))
									BP2Valore = FrameScaling1.BintoingDouble_X(BP2ValoreEnum, CInt(.BytesSingolaVar), .Signed)
								Else
									Dim BP2ValoreEnum As UInt64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), 0, k))
									BP2Valore = FrameScaling1.BintoingDouble_X(BP2ValoreEnum, CInt(.BytesSingolaVar), .Signed)
								End If
							End If


							' The array is indexed from the start of the selection, so position 0
							' is always lastBP1Index.
							Bp2Values(k - lastBP1Index) = BP2Valore

						Next


						' N.B. le prossime righe sono vere indipendentemente che si lavori su Dev 1 o Dev 2
						If Oggetto.tipondim = 2 Then


							' For two-dimensional objects the other axis is read from column 0,
							' row by row, with the descriptor for that column.
							RigaBp_indice = CalibrationGridModule.GetDimensionKind(Devnumber, object_idx, lastBP2Index, 0)

							Dim FrameScaling2 As New ScaleConverter
							FrameScaling2 = CType(.riga(RigaBp_indice).Scaling.Clone, ScaleConverter)

							FormatBp2 = CType(.riga(RigaBp_indice), RigaClass).Format
							VarNameBP2 = CType(Oggetto.riga(RigaBp_indice), RigaClass).VarName

							UnitaBp2 = CType(Oggetto.riga(RigaBp_indice), RigaClass).Unita

							ReDim Bp1Values(Math.Abs(firstBP2Index - lastBP2Index))

							For k As Int32 = lastBP2Index To firstBP2Index

								Dim BP1Valore As Double


								If .Equispaziato Or .ArrayConAssiCondivisi Then
									Try
										BP1Valore = Val(ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetBp2HeaderText(k))
									Catch ex As Exception
										SuperDebugPrint(ex.Message)
									End Try
								Else

									' calcolo BP1Value
									If .BytesSingolaVar = 1 Then
										Dim VarBP1ValoreEnum As Byte = CByte(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), k, 0))
										BP1Valore = FrameScaling2.BintoingDouble_X(VarBP1ValoreEnum, CInt(.BytesSingolaVar), .Signed)
									Else
										Dim VarBP1ValoreEnum As UInt64 = CULng(StartupModule.ContentArray.Vettore_visualizzato(CInt(Devnumber), k, 0))
										BP1Valore = FrameScaling2.BintoingDouble_X(VarBP1ValoreEnum, CInt(.BytesSingolaVar), .Signed)
									End If
								End If
								' When the object has a shared axis, every element receives
								' lastBP2Index instead of the decoded value.
								If .AsseCondiviso Then
									Bp1Values(k - lastBP2Index) = lastBP2Index
								Else

									Bp1Values(k - lastBP2Index) = BP1Valore
								End If
							Next


						End If
					End If
				End If
			End With
		End If


		' True is returned even when no cells are selected; in that case the axis arrays and Last
		' values are left as they were passed in.
		Return True

	End Function

#End Region

#Region "   Gestione cambiamenti nel vettore selezionato (click)"

	''' <summary>
	''' Refreshes the grid and the vector toolbar for one device after the selection changes. It
	''' stops early when no object is selected, while an Enter edit is in progress, or when the
	''' vector flag is not set.
	''' </summary>
	Sub RefreshGridToolbarState(Devnumber As Int32)

		Dim num_oggetto As Int32 = ApplicationState.Calibrations(Devnumber).indice_oggetto
		If num_oggetto = 0 Then Exit Sub


		If ApplicationState.Calibrations(Devnumber).selchange_proibito Then Exit Sub

		' gestione griglia minima
		If Not CalibrationGridModule.IsVectorFlagSet(Devnumber) Then Exit Sub


		' A cell that is in edit mode is set to read-only and then back, and the vector toolbar is
		' enabled again.
		If ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.IsCurrentCellInEditMode() Then
			ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.CurrentCell_ReadOnly = True
			ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.CurrentCell_ReadOnly = False
			ApplicationState.CalibrationEditors(Devnumber).ToolStripVettore.Enabled = True
		End If


		' BUTTON03 is only updated outside the breakpoint edit phase.
		If Not ApplicationState.Calibrations(Devnumber).BPsInFaseEditazione Then


			Dim Enabled As Boolean = False

			' A single selected cell always disables the button. With more cells,
			' RiordinaSelezione decides, through the same flag it uses in TryLoadCellEditData.
			If ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetOnlyOneSelected() = False Then
				Dim BPsIndices As New List(Of GridBPsIndexes)
				ApplicationState.CalibrationEditors(Devnumber).Grid_Filter.GetSelectedCells(BPsIndices)
				StartupModule.ActiveCalibrationModifier.RiordinaSelezione(BPsIndices, Enabled)


			Else
				Enabled = False
			End If

			' Visibility follows the calibration's read-only flag, and enablement follows the
			' selection, so a read-only calibration hides the button.
			ApplicationState.CalibrationEditors(Devnumber).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(Devnumber).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(Devnumber).BasicCalibrationInfo.ReadOnlyFlag)

			ApplicationState.CalibrationEditors(Devnumber).SetToolbarItemEnable(ApplicationState.CalibrationEditors(Devnumber).ToolStripVettore.Items("BUTTON03"), Enabled)

		End If

		' The selected cell and the correction display are refreshed on every call that gets this
		' far, including during breakpoint editing.
		CalibrationGridModule.RefreshSelectedCell(Devnumber)
		CalibrationGridModule.UpdateCorrectionDisplay(Devnumber)

	End Sub

	''' <summary>
	''' Returns the CalibrationIndex stored in the DataKey of the selected tree node, or -1 when no
	''' node is selected or reading the key throws.
	''' </summary>
	Public Function GetSelectedNodeIndex(TheCand As DalmeTra.CalibC) As Integer

		' Se -1 allora nulla, altrimenti ritorna indice calibrazione selezionata nel TreeView

		Dim IdxCal As Integer = -1

		Try
			If Not TheCand.ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then


				Dim TheDataKeyObject As Object = TheCand.ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey
				Dim TheDataKey As CalibrationTreeBuilder.NodeTag
				' A DataKey of another type makes DirectCast throw. The Catch prints the message
				' and -1 is returned.
				If TheDataKeyObject Is Nothing Then
					TheDataKey = Nothing
				Else
					TheDataKey = DirectCast(TheDataKeyObject, CalibrationTreeBuilder.NodeTag)
				End If

				IdxCal = TheDataKey.CalibrationIndex

			End If
		Catch ex As Exception
			CommonModuleAC.SuperDebugPrint(ex.Message)
		End Try

		' IdxCal stays -1 unless the CalibrationIndex assignment is reached without an exception.
		Return IdxCal

	End Function

#End Region

End Module
End Namespace
