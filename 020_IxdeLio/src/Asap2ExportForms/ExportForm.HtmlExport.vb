' Exports the active device's calibration structure as an HTML or other file produced by an XSLT
' stylesheet, and saves the device database from the form. ExportHtml reads the device structure
' into a DataSet and drops calibration types. It then reduces tables and columns to the chosen
' language and to the fields the stylesheet uses, and splits rows that belong to several groups.
' It keeps only groups that pass a linkage check, writes the result to a temporary XML file, and
' transforms that file into the output path. The save handler wraps the database save in pushes
' and pops of the grid states, which must stay paired.
Imports System.IO
Imports System.Xml.Xsl
Imports IxdeLio
Imports DeviceCalibration

Imports LandaVik.StringModule
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.LorneNex
Imports ECTDbClassLibrary.ZenbeDor
Imports ECTDbClassLibrary.CymeTix
Imports ECTDbClassLibrary.ASAPExportModule
Imports LandaVik.FileModule
Imports GallaNor.CommonModuleAC

Namespace Asap2ExportForms
	Partial Friend Class ExportForm
		Inherits System.Windows.Forms.Form
#Region "Variabili generiche"
		''' <summary>
		''' When True, ExportHtml deletes rows whose Open column is False before writing, and the
		''' export setting is saved as "0" rather than "1".
		''' </summary>
		Public ExportOpenOnly As Boolean
#End Region

#Region "Funzioni riservate"
		Public Sub ExportHtml()
			Dim o As Boolean
			Const m As Integer = 255
			Dim e As String = Space(m)

			'if already exist, ask for remove
			If File.Exists(LABEL_OUTPPUTNAME.Text) Then
				' Message 25 asks whether to overwrite the existing output; any answer other than
				' Yes ends the export before anything is read or written.
				Dim Answer1 As Integer = Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.extern_LinguaSel, MsgBoxStyle.YesNo, 25, LABEL_OUTPPUTNAME.Text)
				If Answer1 <> DialogResult.Yes Then Exit Sub
			End If

			' A random name in the temp folder with an .xml extension holds the reduced DataSet
			' for the transform. It is deleted after the transform, whether the transform
			' succeeded or not.
			Dim MyTempFile As String = Path.Combine(Path.GetTempPath(), Path.ChangeExtension(Path.GetRandomFileName(), ".xml"))

			Dim Dataset_Struttura As New DataSet
			Dim Is_Struttura_Modified As Boolean = False
			Dim Is_Missing_Scaling_Corrected As Boolean = False


			' The structure is read only when this call returns True. Otherwise no temp file is
			' written, the transform below has no input, and its Catch branch reports the error.
			If Generico.SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, Generico.SharedVars.MyAlterParameter, Dataset_Struttura, Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice), o, Is_Struttura_Modified, Is_Missing_Scaling_Corrected) = True Then
				Dim i As Integer
				Dim Result As Boolean
				If Dataset_Struttura.Tables.Contains("Channels") Then
					' Channels are passed through AsapReplacement before any filtering, so the
					' columns kept later are the ones it produced.
					AsapReplacement(Dataset_Struttura, "Channels", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				' Each pass deletes at most one calibration type and then restarts from row 0,
				' because AcceptChanges removes the deleted row and shifts the indexes. When the
				' descriptor combo index is above 0, every type whose upper-cased ID is not in
				' ExcludedCalibrationIds is removed. For example, with types A, B, C and B
				' excluded, pass 1 removes A, pass 2 removes C, and pass 3 finds nothing and ends
				' the loop. With combo index 0 or below, nothing is removed.
				Do
					Result = False
					For i = 0 To Dataset_Struttura.Tables("CalibrationTypes").Rows.Count - 1
						Dim ID_CalibrationType As String = Dataset_Struttura.Tables("CalibrationTypes").Rows(i).Item("ID")
						If ExcludedCalibrationIds.Contains(ID_CalibrationType.ToUpper) = False And CType(Descrittori, ComboBox).SelectedIndex > 0 Then
							If Dataset_Struttura.Tables.Contains("CalibrationLimits") = True Then
								Dim MyRowList As DataRow()
								' Single quotes in the ID are doubled so the Select filter
								' expression stays valid for an ID such as O'X.
								MyRowList = Dataset_Struttura.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							If Dataset_Struttura.Tables.Contains("CalibrationValues") = True Then
								Dim MyRowList As DataRow()
								MyRowList = Dataset_Struttura.Tables("CalibrationValues").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							If Dataset_Struttura.Tables.Contains("CalibrationCurves") = True Then
								Dim MyRowList As DataRow()
								MyRowList = Dataset_Struttura.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							If Dataset_Struttura.Tables.Contains("CalibrationMaps") = True Then
								Dim MyRowList As DataRow()
								MyRowList = Dataset_Struttura.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							If Dataset_Struttura.Tables.Contains("CalibrationCuboids") = True Then
								Dim MyRowList As DataRow()
								MyRowList = Dataset_Struttura.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							If Dataset_Struttura.Tables.Contains("CalibrationSharedAxes") = True Then
								Dim MyRowList As DataRow()
								MyRowList = Dataset_Struttura.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & ID_CalibrationType.Replace("'", "''") & "'")
								For Each MyRow As DataRow In MyRowList
									MyRow.Delete()
								Next
							End If
							' The dependent rows in the six child tables are deleted before their
							' type row, so no table keeps rows that point to a removed type.
							Dataset_Struttura.Tables("CalibrationTypes").Rows(i).Delete()
							Dataset_Struttura.AcceptChanges()
							Result = True
							Exit For
						End If
					Next
				Loop While Result = True

				' Name replacement runs after the pruning, so only the calibration types that
				' remain are processed.
				If Dataset_Struttura.Tables.Contains("CalibrationLimits") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationLimits", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				If Dataset_Struttura.Tables.Contains("CalibrationValues") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationValues", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				If Dataset_Struttura.Tables.Contains("CalibrationCurves") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationCurves", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				If Dataset_Struttura.Tables.Contains("CalibrationMaps") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationMaps", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				If Dataset_Struttura.Tables.Contains("CalibrationCuboids") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationCuboids", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				If Dataset_Struttura.Tables.Contains("CalibrationSharedAxes") = True Then
					AsapReplacement(Dataset_Struttura, "CalibrationSharedAxes", LanguageIndex, AsapKeepIds, AsapKeepNames)
				End If

				Dim ApplicationToExplorerBarGroups As Boolean = EliminaScalatureInutilizzate(Dataset_Struttura)
				'elimino le tabelle che nn sono di ID
				Dim i2 As Integer
				' The loop walks backwards because RemoveAt in the Case Else and the empty-table
				' branches shifts the indexes of later tables.
				For i2 = Dataset_Struttura.Tables.Count - 1 To 0 Step -1
					Select Case Dataset_Struttura.Tables(i2).TableName
						' Scaling tables are kept whole, without row or column changes.
						Case "CalibrationScalings"
						Case "Groups"
							' A column cannot be removed while For Each enumerates the Columns
							' collection, so each removal exits the loop and starts a new pass
							' until a pass removes nothing. Renaming does not change the
							' collection, so it needs no restart.
							Do
								Result = False
								For Each Column As DataColumn In Dataset_Struttura.Tables(i2).Columns
									If Column.ColumnName.StartsWith("VarNameL") Then
										' Str puts a leading space before a non-negative number
										' and Trim removes it, so LanguageIndex 2 matches
										' "VarNameL2". That column becomes VarName, and the
										' VarNameL columns for other languages are dropped.
										If Column.ColumnName = "VarNameL" & Trim(Str(LanguageIndex)) Then
											Column.ColumnName = "VarName"
											Dataset_Struttura.AcceptChanges()
										Else
											Dataset_Struttura.Tables(i2).Columns.Remove(Column)
											Result = True
											Exit For
										End If
									ElseIf Column.ColumnName.StartsWith("DescL") Then
										If Column.ColumnName = "DescL" & Trim(Str(LanguageIndex)) Then
											Column.ColumnName = "Desc"
										Else
											Dataset_Struttura.Tables(i2).Columns.Remove(Column)
											Result = True
											Exit For
										End If
									ElseIf Column.ColumnName.Contains("ID") = True Or Column.ColumnName.Contains("VarName") = True Or Column.ColumnName.Contains("Desc") = True Then
									Else
										Dataset_Struttura.Tables(i2).Columns.Remove(Column)
										Result = True
										Exit For
									End If
								Next
								Dataset_Struttura.AcceptChanges()
							Loop While Result = True
						Case "CalibrationTypes"
							Do
								Result = False
								For Each Column As DataColumn In Dataset_Struttura.Tables(i2).Columns
									' Only columns whose names contain ID, Category or Notes
									' survive in CalibrationTypes.
									If Column.ColumnName.Contains("ID") = True Or Column.ColumnName.Contains("Category") = True Or Column.ColumnName.Contains("Notes") = True Then
									Else
										Dataset_Struttura.Tables(i2).Columns.Remove(Column)
										Result = True
										Exit For
									End If
								Next
								Dataset_Struttura.AcceptChanges()
							Loop While Result = True

						Case "Channels", "CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationLimits", "CalibrationSharedAxes"
							' An empty data table is removed from the DataSet instead of being
							' filtered.
							If Dataset_Struttura.Tables(i2).Rows.Count > 0 Then
								If ExportOpenOnly = True Then
									If Dataset_Struttura.Tables(i2).Columns.Contains("Open") = True Then
										For Each Row As DataRow In Dataset_Struttura.Tables(i2).Rows
											' Rows already marked deleted are skipped, because
											' reading an item of a deleted row throws. The marked
											' rows are discarded at the next AcceptChanges.
											If Row.RowState <> DataRowState.Deleted Then
												If CBool(Row.Item("Open")) = False Then
													Row.Delete()
												End If
											End If
										Next
									End If
								End If
								If Dataset_Struttura.Tables(i2).Columns.Contains("GroupID") Then
									Do
										Result = False
										For Each Row As DataRow In Dataset_Struttura.Tables(i2).Rows
											If Row.RowState <> DataRowState.Deleted Then
												' A row listing several groups separated by ";"
												' becomes one row per group, with the IDs
												' upper-cased. For example, "a;b;c" leaves the
												' original row with "A" and adds copies with "B" and
												' "C". Adding rows changes the Rows collection, so
												' each split restarts the scan.
												If StringaNonNull(Row, "GroupID").Contains(";") Then
													Dim MyGroups() As String
													MyGroups = Split(StringaNonNull(Row, "GroupID").ToUpper, ";")
													Dim Index As Integer
													Row.Item("GroupID") = MyGroups(0)
													For Index = 1 To MyGroups.Length - 1
														Dim row2 As DataRow = Dataset_Struttura.Tables(i2).NewRow
														row2.ItemArray = Row.ItemArray.Clone
														row2.Item("GroupID") = MyGroups(Index)
														Dataset_Struttura.Tables(i2).Rows.Add(row2)
													Next
													Dataset_Struttura.AcceptChanges()
													Result = True
													Exit For
												End If
											End If
										Next
									Loop While Result = True
								End If

								Do
									Result = False
									For Each Column As DataColumn In Dataset_Struttura.Tables(i2).Columns
										If Column.ColumnName.StartsWith("VarNameL") Then
											If Column.ColumnName = "VarNameL" & Trim(Str(LanguageIndex)) Then
												Column.ColumnName = "VarName"
												Dataset_Struttura.AcceptChanges()
											Else
												Dataset_Struttura.Tables(i2).Columns.Remove(Column)
												Result = True
												Exit For
											End If
										ElseIf Column.ColumnName.StartsWith("DescL") Then
											If Column.ColumnName = "DescL" & Trim(Str(LanguageIndex)) Then
												Column.ColumnName = "Desc"
											Else
												Dataset_Struttura.Tables(i2).Columns.Remove(Column)
												Result = True
												Exit For
											End If
										Else
											' MinGraph and MaxGraph columns are renamed to MinEdit
											' and MaxEdit before the keep-list test, so they
											' survive it under the new names.
											If Column.ColumnName.Contains("MinGraph") = True Then
												Column.ColumnName = "MinEdit"
											End If
											If Column.ColumnName.Contains("MaxGraph") = True Then
												Column.ColumnName = "MaxEdit"
											End If
											' A column survives when its name contains one of
											' these fragments or ends with "_ScalingID". Matching
											' is by substring, so any name containing "ID" as part
											' of "GroupID" or "Count" as a fragment also stays.
											If Column.ColumnName.Contains("CalibrationTypeID") = True Or Column.ColumnName.Contains("GroupID") = True Or Column.ColumnName.Contains("VarName") = True Or Column.ColumnName.Contains("Desc") = True Or Column.ColumnName.Contains("FactoryName") = True Or Column.ColumnName.Contains("MinEdit") = True Or Column.ColumnName.Contains("MaxEdit") = True Or Column.ColumnName.Contains("Unit") = True Or Column.ColumnName.Contains("Count") = True Or Column.ColumnName.Contains("Label") = True Or Column.ColumnName.Contains("ReferenceChannel") = True Or Column.ColumnName.Contains("Notes") = True Or Column.ColumnName.EndsWith("_ScalingID") Then
											Else
												Dataset_Struttura.Tables(i2).Columns.Remove(Column)
												Result = True
												Exit For
											End If
										End If
									Next
									Dataset_Struttura.AcceptChanges()
								Loop While Result = True
							Else
								Dataset_Struttura.Tables.RemoveAt(i2)
								Dataset_Struttura.AcceptChanges()
							End If
						Case Else
							' Any table not named above is dropped from the export.
							Dataset_Struttura.Tables.RemoveAt(i2)
					End Select
				Next

				' Groups is rebuilt from a copy. Only groups for which
				' EsistonoOggettiCollegatiAQuestoGruppoRadice returns True are re-added, and each
				' value is copied by column name.
				Dim Tabella_Temporanea As DataTable = Dataset_Struttura.Tables("Groups").Copy
				CopyTables(Dataset_Struttura.Tables("Groups"), Tabella_Temporanea, "")
				Dataset_Struttura.Tables("Groups").Rows.Clear()
				For Each RowImport As DataRow In Tabella_Temporanea.Select
					Dim GroupIDImport As String = CStr(RowImport.Item("ID"))
					If EsistonoOggettiCollegatiAQuestoGruppoRadice(Dataset_Struttura, GroupIDImport) = True Then
						Dim Rowcopy_child As DataRow = Dataset_Struttura.Tables("Groups").Rows.Add
						For Each col As DataColumn In Dataset_Struttura.Tables("Groups").Columns
							Rowcopy_child.Item(col.ColumnName) = RowImport.Item(col.ColumnName)
						Next
					End If
				Next
				' After the filtered groups, one extra row with empty ID, VarName and Desc is
				' appended as the last group.
				Dim NewRow As DataRow = Dataset_Struttura.Tables("Groups").Rows.Add
				NewRow.Item("ID") = ""
				NewRow.Item("VarName") = ""
				NewRow.Item("Desc") = ""

				Dataset_Struttura.AcceptChanges()
				' The reduced DataSet is written to the temp file, which then serves as the input
				' of the XSLT transform.
				Generico.SharedVars.JalvaNoObj.MyWrite_GENERAL_MACRO(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Dataset_Struttura, DatabaseTypeEnum.DatabaseInMemory, MyTempFile, o)
			End If

			' The DataSet is disposed before the transform, because only the temp file is used
			' from here on.
			Dataset_Struttura.Dispose()

			Dim xsltFile As String
			Dim xmlFile As String
			Try
				xsltFile = LABEL_OUTPPUTNAME.Text
				xmlFile = LABEL_SETTINGSFILE_NAME.Text
				Dim transformer As New XslCompiledTransform()
				' The stylesheet is loaded from the path shown in LABEL_SETTINGSFILE_NAME, and the
				' output goes to the path in LABEL_OUTPPUTNAME.
				transformer.Load(xmlFile)
				transformer.Transform(MyTempFile, xsltFile)
				Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.extern_LinguaSel, MsgBoxStyle.OkOnly, 73, LABEL_OUTPPUTNAME.Text)
			Catch ex As Exception
				' Any failure while loading or transforming is logged and shown with message 76.
				' The export then still goes on to clean up the temp file and save the setting.
				SuperDebugPrintError(ex.Message)
				Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.extern_LinguaSel, MsgBoxStyle.OkOnly, 76, ex.Message)
			End Try
			If File.Exists(MyTempFile) Then
				File_SafeDelete(MyTempFile)
			End If

			' The setting is saved after every export that got past the overwrite prompt. It is
			' "0" for open-only exports and "1" for exports of all variables.
			If ExportOpenOnly = True Then
				Generico.SharedVars.JalvaNoObj.Salva_Settaggi(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "HTML", "ExportAllVariables", "0", False, False)
			Else
				Generico.SharedVars.JalvaNoObj.Salva_Settaggi(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "HTML", "ExportAllVariables", "1", False, False)
			End If
		End Sub
#End Region

#Region "Funzioni pubbliche"
		''' <summary>
		''' The six name lists are pushed before the save and popped after it, in the same order. A
		''' new list needs both a push and a matching pop. Only the channels' page is always built:
		''' a device without one of the calibration tables has no page (and no list) for it.
		''' </summary>
		Private Sub COMMAND_save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COMMAND_save.Click
			CalibrationImporter.PushGridState(ChannelNameFormat.SymbolNames)
			CalibrationImporter.PushGridState(SymbolFormatSecondary?.SymbolNames)
			CalibrationImporter.PushGridState(CurveNameFormat?.SymbolNames)
			CalibrationImporter.PushGridState(MapNameFormat?.SymbolNames)
			CalibrationImporter.PushGridState(CuboidNameFormat?.SymbolNames)
			CalibrationImporter.PushGridState(SharedAxesNameFormat?.SymbolNames)

			' UpdateExportState runs after the save but before the grid states are popped and
			' applied.
			CalibrationImporter.UpdateChangeFlagAndRefresh()
			CalibrationImporter.SaveDeviceDatabase()
			UpdateExportState()

			CalibrationImporter.ApplyAndPopGridState(ChannelNameFormat.SymbolNames)
			CalibrationImporter.ApplyAndPopGridState(SymbolFormatSecondary?.SymbolNames)
			CalibrationImporter.ApplyAndPopGridState(CurveNameFormat?.SymbolNames)
			CalibrationImporter.ApplyAndPopGridState(MapNameFormat?.SymbolNames)
			CalibrationImporter.ApplyAndPopGridState(CuboidNameFormat?.SymbolNames)
			CalibrationImporter.ApplyAndPopGridState(SharedAxesNameFormat?.SymbolNames)
		End Sub
#End Region
	End Class

End Namespace
