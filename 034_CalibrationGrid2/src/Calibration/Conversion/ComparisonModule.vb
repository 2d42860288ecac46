' Pairs loaded calibrations held in slots 0 to 3 so that two comparable ones compare against each
' other, then colours their differences. RefreshCalibrationMenus walks the slots, resets menu
' items and header label colours, and sends each loaded taratura or fcode calibration to
' UpdateComparisonPair. UpdateComparisonPair picks a partner slot, links both sides through
' finestra_confronto and sets their compare mode flags. It may also download the whole table, then
' calls RefreshComparisonDisplay. RefreshComparisonDisplay recomputes per-object compare flags and
' colours the header labels, the group tree and the grid. IsRefreshing stops the slot walk from
' re-entering itself.
#Region "Imports"

Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports LandaVik.LorneNex
Imports LandaVik.GetDati
Imports LandaVik.FunzioniGrafiche
Imports LandaVik.GestioneMessaggi
Imports GallaNor
Imports GallaNor.DatabaseClass
Imports GallaNor.UtilityLowClass
Imports IxneLor.FunzioniGrafiche
Imports IxneLor.FunzioniGrafiche.nsCalibrationCommon
Imports App.State
Imports CalibrationGrid2

#End Region


Namespace Calibration.Conversion
Partial Module ComparisonModule

#Region "Variables"

	Private _calibrationBusy As Boolean

#End Region

#Region "Public Shared Variables"

	''' <summary>
	''' Set to True while RefreshCalibrationMenus runs, so a nested call returns at once instead of
	''' walking the slots again.
	''' </summary>
	Public IsRefreshing As Boolean

	Public IdentifierColumn As Integer
	Public DescriptionColumn As Integer
	Public NotesColumn As Integer
	Public SpareIndex4 As Integer
	Public SpareIndex5 As Integer
	Public SpareIndex6 As Integer
	Public ComparisonColumn As Integer

#End Region

#Region "Funcions"

	''' <summary>
	''' Finds group IndexC of calibration indexG inside calibration indexClibr by matching ID_Db,
	''' and returns its 1-based index there. Returns 0 when IndexC is 0 and -1 when no group
	''' matches; indexClibr is read but never changed.
	''' </summary>
	Public Function FindGroupIndex(IndexC As Integer, indexG As Integer, ByRef indexClibr As Integer) As Integer

		' Index 0 returns 0 at once, without touching either group array.
		If IndexC = 0 Then Return 0

		Dim iLoop As Integer
		Dim IDstring As String

		IDstring = Calibrations(indexG).GRUPPI_ARRAY(IndexC).nome(LanguageIndex + 1)

		With Calibrations(indexG)

			For iLoop = 1 To Calibrations(indexClibr).num_gruppi
				' The match ignores case and the first hit wins, so if two groups share an ID_Db
				' the lower index is returned.
				If StrComp(.GRUPPI_ARRAY(IndexC).ID_Db, Calibrations(indexClibr).GRUPPI_ARRAY(iLoop).ID_Db, CompareMethod.Text) = 0 Then
					FindGroupIndex = iLoop
					Exit Function
				End If
			Next iLoop

			' Also reached when num_gruppi is 0, because the loop body then never runs.
			FindGroupIndex = -1

		End With

	End Function

	''' <summary>
	''' Doneicons is passed on to UpdateComparisonPair. There, True keeps the current
	''' memberCompareMode wherever it would otherwise be set to 4 or 2.
	''' </summary>
	Public Sub RefreshCalibrationMenus(Optional Doneicons As Boolean = False)

		If IsRefreshing Then Exit Sub

		IsRefreshing = True

		Dim iCalibration As Integer

		' Fixed range of four slots; reference calibrations and unloaded slots are skipped.
		For iCalibration = 0 To 3 'MAX NUM DEVICES

			If Not Calibrations(iCalibration).ReferenceCalibrationType Then
				If Calibrations(iCalibration).CalibrazioneCaricata Then

					If CalibrationEditors(iCalibration) IsNot Nothing Then

						'NASCONDO LE VOCI DI MENU NON  FUNZIONANTI

						CalibrationEditors(iCalibration).clonemenu_Separator.Visible = False
						CalibrationEditors(iCalibration).Clonemenu2.Visible = False

						' The edit menu and its separator show only when the filter grid is
						' visible, Vettoreflag is set and BPs are not being edited.
						CalibrationEditors(iCalibration).modificamenu_separator.Visible = CalibrationEditors(iCalibration).Grid_Filter.Visible And Calibrations(iCalibration).Vettoreflag And Not Calibrations(iCalibration).BPsInFaseEditazione
						CalibrationEditors(iCalibration).modificamenu.Visible = CalibrationEditors(iCalibration).Grid_Filter.Visible And Calibrations(iCalibration).Vettoreflag And Not Calibrations(iCalibration).BPsInFaseEditazione

						' Header colours are cleared here; RefreshComparisonDisplay sets them
						' again for slots that end up paired.
						CalibrationEditors(iCalibration).NOME_LABEL.BackColor = Color.Transparent
						CalibrationEditors(iCalibration).DATA_LABEL.BackColor = Color.Transparent
						CalibrationEditors(iCalibration).CHECKSUM_LABEL.BackColor = Color.Transparent

					End If

					' Only taratura and fcode tables take part in pairing, always with a forced
					' recompare.
					If (Calibrations(iCalibration).BasicCalibrationInfo.TabelType = TipoTabella.taratura Or Calibrations(iCalibration).BasicCalibrationInfo.TabelType = TipoTabella.fcode) Then UpdateComparisonPair(iCalibration, True, Doneicons)

				End If
			End If

		Next iCalibration

		IsRefreshing = False

	End Sub

	''' <summary>
	''' treeview is a slot index. A slot that is not a loaded taratura or fcode calibration is
	''' unlinked together with its partner. Any other slot is paired with the first other loaded,
	''' non-reference taratura or fcode slot.
	''' </summary>
	Public Sub UpdateComparisonPair(ByVal treeview As Integer, ByVal triggerB7a As Boolean, ByVal Doneicons As Boolean)

		Dim iLoop As Integer
		Dim indice_secondo_record As Integer
		Dim conta1 As Integer

		If (Calibrations(treeview).BasicCalibrationInfo.TabelType <> TipoTabella.taratura And Not (Calibrations(treeview).BasicCalibrationInfo.TabelType = TipoTabella.fcode)) Or Not Calibrations(treeview).CalibrazioneCaricata Then

			' The partner is unlinked first because its index is read from finestra_confronto,
			' which is overwritten with -1 just below.
			If Calibrations(treeview).finestra_confronto <> -1 Then
				Calibrations(Calibrations(treeview).finestra_confronto).finestra_confronto = -1
				RefreshComparisonDisplay(Calibrations(treeview).finestra_confronto, True, False)
			End If

			Calibrations(treeview).finestra_confronto = -1
			RefreshComparisonDisplay(treeview, True, False)

		Else

			Dim tipo_comparazione_cmb1 As Integer
			Dim tipo_comparazione_cmb2 As Integer

			' Exit For stops at the first candidate, so conta1 is never above 1. For example, with
			' treeview 3 and slots 0 and 2 both comparable, slot 0 becomes the partner.
			For iLoop = 0 To 3

				If Not Calibrations(iLoop).ReferenceCalibrationType Then

					If Not (iLoop = treeview) Then

						If Calibrations(iLoop).CalibrazioneCaricata Then

							If (Calibrations(iLoop).BasicCalibrationInfo.TabelType = TipoTabella.taratura Or Calibrations(iLoop).BasicCalibrationInfo.TabelType = TipoTabella.fcode) Then

								conta1 += 1

								indice_secondo_record = iLoop ' carica indice_secondo_record

								Exit For

							End If

						End If

					End If

				End If

			Next iLoop

			'ANALISI SE CI SONO ALTRE DUE CALIBRAZIONI CONFRONTABILI
			If conta1 = 0 Then

				' No comparable partner exists, so this slot is left unlinked and redrawn on its
				' own.
				Calibrations(treeview).finestra_confronto = -1	'ANNULLA LA CONNESSIONE
				RefreshComparisonDisplay(treeview, True, False)

			Else

				tipo_comparazione_cmb1 = Calibrations(treeview).Requested_Calibration_Category
				tipo_comparazione_cmb2 = Calibrations(indice_secondo_record).Requested_Calibration_Category

				'CHECK SULLA CATEGORIA
				Dim abilita_confronto = True		'serve per verificare la corrispondenza tra la categoria

				' Categories are checked only when SaveStep is 0; at any other step, calibrations
				' of different categories still get paired.
				If SaveStep = 0 Then

					If tipo_comparazione_cmb1 <> tipo_comparazione_cmb2 Then

						' A category mismatch unlinks and redraws both sides.
						Calibrations(indice_secondo_record).finestra_confronto = -1
						RefreshComparisonDisplay(indice_secondo_record, True, False)

						Calibrations(treeview).finestra_confronto = -1
						RefreshComparisonDisplay(treeview, True, False)
						abilita_confronto = False

					End If

				End If

				If abilita_confronto Then

					'AGGIORNO VETTORI CONFRONTO TRA DE1 e DE2=indice_secondo_record
					Calibrations(treeview).finestra_confronto = indice_secondo_record
					Calibrations(indice_secondo_record).finestra_confronto = treeview

					' Runs after both links are set, and is passed only the current slot.
					MergeCalibrationArrays(treeview)

					Dim Require_re_draw_afterCopare As Boolean

					' Compare mode class 2 means both sides are Elf oriented: name compare is
					' possible and the default mode is 4. Class 1 means same orientation but not
					' both Elf oriented: the mode depends on CompareCalibrations. Class 0 means
					' the orientations differ.
					If HaveSameElfOrientation(treeview, indice_secondo_record) Then

						If IsElfOriented(treeview) And IsElfOriented(indice_secondo_record) Then

							CalibrationEditors(treeview).clonemenu_Separator.Visible = True
							CalibrationEditors(treeview).Clonemenu2.Visible = True
							CalibrationEditors(indice_secondo_record).clonemenu_Separator.Visible = True
							CalibrationEditors(indice_secondo_record).Clonemenu2.Visible = True

							''Abilito il menu a tendina
							Calibrations(treeview).CompareMode_Class = 2
							Calibrations(treeview).CompareMode_NAME_Possibile = True

							If Not Doneicons Then Calibrations(treeview).memberCompareMode = 4

							Calibrations(indice_secondo_record).CompareMode_Class = 2
							Calibrations(indice_secondo_record).CompareMode_NAME_Possibile = True

							If Not Doneicons Then Calibrations(indice_secondo_record).memberCompareMode = 4
						Else

							' finestra_confronto was just set to a slot index from 0 to 3, so the
							' first case is the one taken here.
							Select Case Calibrations(treeview).finestra_confronto

								Case Is > -1

									CalibrationEditors(treeview).clonemenu_Separator.Visible = True
									CalibrationEditors(treeview).Clonemenu2.Visible = True
									CalibrationEditors(indice_secondo_record).clonemenu_Separator.Visible = True
									CalibrationEditors(indice_secondo_record).Clonemenu2.Visible = True

								Case Else	'NO REFERENCE

									CalibrationEditors(treeview).clonemenu_Separator.Visible = False
									CalibrationEditors(treeview).Clonemenu2.Visible = False
									CalibrationEditors(indice_secondo_record).clonemenu_Separator.Visible = False
									CalibrationEditors(indice_secondo_record).Clonemenu2.Visible = False

							End Select

							''Disabilito il menu a tendina
							Calibrations(treeview).CompareMode_Class = 1
							Calibrations(indice_secondo_record).CompareMode_Class = 1

							If CompareCalibrations(treeview, indice_secondo_record) Then

								''Abilito il menu a tendina
								Calibrations(treeview).CompareMode_ING_Possibile = True
								If Not Doneicons Then Calibrations(treeview).memberCompareMode = 2

								Calibrations(indice_secondo_record).CompareMode_ING_Possibile = True
								If Not Doneicons Then Calibrations(indice_secondo_record).memberCompareMode = 2

							Else
								''Disabilito il menu a tendina
								Calibrations(treeview).CompareMode_ING_Possibile = False
								' A failed CompareCalibrations forces mode 1 on both sides,
								' whatever Doneicons is.
								Calibrations(treeview).memberCompareMode = 1
								Calibrations(indice_secondo_record).CompareMode_ING_Possibile = False
								Calibrations(indice_secondo_record).memberCompareMode = 1

							End If

						End If

					Else	'CALIBRAZIONI NON VALIDE

						' Mode 0 makes RefreshComparisonDisplay leave the header labels
						' transparent.
						Calibrations(treeview).CompareMode_Class = 0
						Calibrations(treeview).CompareMode_ING_Possibile = False
						Calibrations(treeview).CompareMode_NAME_Possibile = False
						Calibrations(treeview).memberCompareMode = 0
						Calibrations(indice_secondo_record).CompareMode_Class = 0
						Calibrations(indice_secondo_record).CompareMode_ING_Possibile = False
						Calibrations(indice_secondo_record).CompareMode_NAME_Possibile = False
						Calibrations(indice_secondo_record).memberCompareMode = 0

					End If

					Require_re_draw_afterCopare = triggerB7a
					' A taratura table not yet fully read is downloaded from byte 0 to
					' num_bytes_tabella - 1, passing MaxDownloadBuffer. On success every object is
					' marked as read; on failure both sides are unlinked. In both cases a redraw
					' is forced.
					If Calibrations(treeview).BasicCalibrationInfo.TabelType = TipoTabella.taratura Then
						If Not Calibrations(treeview).GiaLettaTutta Then
							If CalibrationGridModule.DownloadCalibrationRange(treeview, 0, Calibrations(treeview).BasicCalibrationInfo.num_bytes_tabella - 1, Calibrations(treeview).BasicCalibrationInfo.MaxDownloadBuffer) Then
								Calibrations(treeview).GiaLettaTutta = True
								CalibrationGridModule.MarkAllObjectsRead(treeview)
							Else
								Calibrations(treeview).finestra_confronto = -1
								Calibrations(indice_secondo_record).finestra_confronto = -1

							End If

							'forzo il triggerB7a al true
							Require_re_draw_afterCopare = True

						End If
					End If

					RefreshComparisonDisplay(treeview, Require_re_draw_afterCopare, False)

				End If

			End If

			' Runs for every comparable slot, whether or not a partner was found.
			RecalculateWithReference(treeview, triggerB7a)

		End If

		' Reached on both paths, so the toolbar always reflects the new links.
		RefreshCompareToolbar()

	End Sub

	''' <summary>
	''' Returns False on the first object whose display identifier is Nothing or repeats an earlier
	''' one; autovalue and text objects are skipped. With identifiers A, B, A it fails on the third
	''' object. With no objects it returns True.
	''' </summary>
	Public Function AreObjectIdentifiersUnique(calibrationIndex As Integer) As Boolean

		AreObjectIdentifiersUnique = True

		Dim oggetto_selezionato As Integer
		Dim identifiers As New List(Of String)

		For oggetto_selezionato = 1 To Calibrations(calibrationIndex).num_oggetti

			Select Case CType(Calibrations(calibrationIndex).OGGETTI_ARRAY(oggetto_selezionato), OggettoDescrittoreClass).tipo

				Case TipoOggetto.autovalue, TipoOggetto.text

					Continue For

				Case Else

					'do nothing

			End Select

			Dim valore As String
			valore = CType(Calibrations(calibrationIndex).OGGETTI_ARRAY(oggetto_selezionato), OggettoDescrittoreClass).DisplayIdentifierOggetto(LanguageIndex + 1)

			If valore Is Nothing Then

				AreObjectIdentifiersUnique = False
				Exit Function

			ElseIf identifiers.Contains(valore) Then

				' List.Contains uses ordinary string equality, so identifiers that differ only in
				' case count as distinct.
				AreObjectIdentifiersUnique = False
				Exit Function

			Else

				identifiers.Add(valore)

			End If

		Next

	End Function

	''' <summary>
	''' Clears the stable and equal flags on every object and sets its partner object index to -1,
	''' so results left from an earlier pairing are not reused.
	''' </summary>
	Public Sub ResetObjectCompareFlags(tree As Integer)

		Dim iobject As Integer

		'item
		For iobject = 1 To Calibrations(tree).num_oggetti

			CType(Calibrations(tree).OGGETTI_ARRAY(iobject), OggettoDescrittoreClass).Compare_Stabile = False
			CType(Calibrations(tree).OGGETTI_ARRAY(iobject), OggettoDescrittoreClass).Compare_Uguale = False
			CType(Calibrations(tree).OGGETTI_ARRAY(iobject), OggettoDescrittoreClass).Compare_indice_oggetto_finestra_confronto = -1

		Next

	End Sub

	''' <summary>
	''' Calls CompareObject once per object, from 1 to num_oggetti. The same LoopItem variable,
	''' starting at 0, is passed to every call.
	''' </summary>
	Public Sub RefreshObjectCompareStates(tree As Integer)

		Dim LoopItem As Integer
		Dim iobject As Integer

		'item
		For iobject = 1 To Calibrations(tree).num_oggetti

			CompareObject(tree, True, iobject, LoopItem)

		Next

	End Sub

	''' <summary>
	''' The argument is the partner slot. A reference partner gives the reference difference colour;
	''' a negative index or a non-reference partner gives the side-by-side colour.
	''' </summary>
	Public Function GetDifferenceColor(indice_calibrazione_corrente As Integer) As System.Drawing.Color
		If indice_calibrazione_corrente < 0 Then Return COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE
		If Calibrations(indice_calibrazione_corrente).ReferenceCalibrationType Then
			Return COLORE_VALORI_DIVERSI_DA_REFERENCE
		Else
			Return COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE
		End If
	End Function

	Public Sub RefreshComparisonDisplay(calibrationTree_Index1 As Integer, RequiredCompare As Boolean, ByVal disabilitaClass As Boolean)

		' Reset comes before recompute so that the partner indices of the previous pairing are
		' cleared first.
		If RequiredCompare = True Then

			ResetObjectCompareFlags(calibrationTree_Index1)
			RefreshObjectCompareStates(calibrationTree_Index1)

		End If

		' Header labels are coloured only when the slot is linked, its mode is not 0 and no
		' reference calibration is loaded. The name, date and checksum texts are compared with the
		' partner editor's labels.
		If Calibrations(calibrationTree_Index1).finestra_confronto >= 0 And Calibrations(calibrationTree_Index1).memberCompareMode <> 0 And Not Calibrations(calibrationTree_Index1).ReferenceCalibrationLoaded Then

			'A parte nome ecu può essere uguale verificare il testo nella combo o nella tabsheet
			If CalibrationEditors(calibrationTree_Index1).NOME_LABEL.Text <> CalibrationEditors(Calibrations(calibrationTree_Index1).finestra_confronto).NOME_LABEL.Text Then
				CalibrationEditors(calibrationTree_Index1).NOME_LABEL.BackColor = GetDifferenceColor(Calibrations(calibrationTree_Index1).finestra_confronto)
			Else
				CalibrationEditors(calibrationTree_Index1).NOME_LABEL.BackColor = Color.Transparent
			End If

			If CalibrationEditors(calibrationTree_Index1).DATA_LABEL.Text <> CalibrationEditors(Calibrations(calibrationTree_Index1).finestra_confronto).DATA_LABEL.Text Then
				CalibrationEditors(calibrationTree_Index1).DATA_LABEL.BackColor = GetDifferenceColor(Calibrations(calibrationTree_Index1).finestra_confronto)
			Else
				CalibrationEditors(calibrationTree_Index1).DATA_LABEL.BackColor = Color.Transparent
			End If

			If CalibrationEditors(calibrationTree_Index1).CHECKSUM_LABEL.Text <> CalibrationEditors(Calibrations(calibrationTree_Index1).finestra_confronto).CHECKSUM_LABEL.Text Then
				CalibrationEditors(calibrationTree_Index1).CHECKSUM_LABEL.BackColor = GetDifferenceColor(Calibrations(calibrationTree_Index1).finestra_confronto)
			Else
				CalibrationEditors(calibrationTree_Index1).CHECKSUM_LABEL.BackColor = Color.Transparent
			End If

		Else

			CalibrationEditors(calibrationTree_Index1).NOME_LABEL.BackColor = Color.Transparent
			CalibrationEditors(calibrationTree_Index1).DATA_LABEL.BackColor = Color.Transparent
			CalibrationEditors(calibrationTree_Index1).CHECKSUM_LABEL.BackColor = Color.Transparent

		End If

		Dim colorized As Boolean

		' The tree is recoloured only when HasComparison holds, starting from its first root node.
		If HasComparison(calibrationTree_Index1) Then

			If (CalibrationEditors(calibrationTree_Index1).ElencoGruppiEOggettiTreeDEV.Nodes).Count > 0 Then

				ApplyGroupColorsRecursive(calibrationTree_Index1, CalibrationEditors(calibrationTree_Index1).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)

				Dim flg As Boolean

				' flg is True when the comparison is marked svalidato and the slot is either
				' unlinked or has a non-zero mode.
				If Calibrations(calibrationTree_Index1).confronto_svalidato = True And (Calibrations(calibrationTree_Index1).finestra_confronto = -1 Or Calibrations(calibrationTree_Index1).memberCompareMode <> 0) Then
					flg = True
				Else
					flg = False
				End If

				'mostra eventuali differenze
				RefreshComparisonColumns(calibrationTree_Index1, CalibrationEditors(calibrationTree_Index1).ElencoGruppiEOggettiTreeDEV.Nodes(0), flg)

				Program_tree_item_border_reset(calibrationTree_Index1)

			End If

			CalibrationEditors(calibrationTree_Index1).ElencoGruppiEOggettiTreeDEV.Refresh()

		End If

		' Grid colouring runs only for slots whose vector flag is set; disabilitaClass is passed
		' through unchanged.
		If CalibrationGridModule.IsVectorFlagSet(calibrationTree_Index1) Then CalibrationGridModule.ColorizeComparison(calibrationTree_Index1, True, colorized, disabilitaClass)

	End Sub

	''' <summary>
	''' Skips the assignment when the colour already matches, so an unchanged cell style is not
	''' written again.
	''' </summary>
	Public Sub SetCellBackColor(cell As DevComponents.AdvTree.Cell, newColor As System.Drawing.Color)

		If cell.StyleNormal.BackColor = newColor Then Exit Sub

		cell.StyleNormal.BackColor = newColor

	End Sub

#End Region

End Module
End Namespace
