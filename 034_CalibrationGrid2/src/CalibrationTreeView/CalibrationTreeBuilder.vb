' Builds and refreshes each device's calibration tree in the editor, and picks the calibration
' descriptor that matches a category, an optional extension and an address. RebuildGroupTree
' collects the visible, named groups and sorts them by dotted ID. It nests them under an "ALL"
' root through AddGroupNodePath, fills every visible group through PopulateGroupNodes, then resets
' colours, prunes, sorts and shows the tree; UpdateNodeValues later refreshes item text and
' colours in place. Each node carries a NodeTag boxed in its DataKey, so reading it gives a copy
' that has to be assigned back for a change to stick. All of this reads and writes
' ApplicationState.Calibrations and CalibrationEditors indexed by deviceIndex.
Imports App.Data
Imports App.Messages
Imports App.State
Imports AppOptions
Imports CalibrationGrid2
Imports LandaVik
Imports Localization2

Namespace CalibrationTreeView
	Partial Module CalibrationTreeBuilder

		''' <summary>
		''' Value type stored in each tree node's DataKey; changing a copy taken with CType does not
		''' alter the node until it is assigned back to DataKey.
		''' </summary>
		Public Structure NodeTag
			Public Kind As CalibrationTreeBuilder.NodeKind
			Public GroupIndex As Integer
			Public ChildIndex As Integer
			''' <summary>
			''' Spare integer, read and written through ultimavariabilericercata and DrawMode.
			''' </summary>
			Public Spare As Integer
			Public NodeColor As System.Drawing.Color
			' The tree, comparison and history code read the same fields under these names.
			Public Property TypeOfCDE As CalibrationTreeBuilder.NodeKind
				Get
					Return Kind
				End Get
				Set(value As CalibrationTreeBuilder.NodeKind)
					Kind = value
				End Set
			End Property
			Public Property tiponodo As CalibrationTreeBuilder.NodeKind
				Get
					Return Kind
				End Get
				Set(value As CalibrationTreeBuilder.NodeKind)
					Kind = value
				End Set
			End Property
			Public Property Tipo As CalibrationTreeBuilder.NodeKind
				Get
					Return Kind
				End Get
				Set(value As CalibrationTreeBuilder.NodeKind)
					Kind = value
				End Set
			End Property
			Public Property GroupId As Integer
				Get
					Return GroupIndex
				End Get
				Set(value As Integer)
					GroupIndex = value
				End Set
			End Property
			Public Property ObjectId As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			Public Property indice_oggetto As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			Public Property indicevariabile As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			' The selected node's group (GetSelectedNodeIndex), which object and group nodes both carry.
			Public Property CalibrationIndex As Integer
				Get
					Return GroupIndex
				End Get
				Set(value As Integer)
					GroupIndex = value
				End Set
			End Property
			Public Property IndexNodeInGroup As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			''' <summary>
			''' Another alias of GroupIndex; the root node built in RebuildGroupTree stores 0 here.
			''' </summary>
			Public Property GROUP_IS_NODE_IF_MINUS_ONE_THIS_IS_A_MULTIVME_FOLDER As Integer
				Get
					Return GroupIndex
				End Get
				Set(value As Integer)
					GroupIndex = value
				End Set
			End Property
			Public Property NodeType As CalibrationTreeBuilder.NodeKind
				Get
					Return Kind
				End Get
				Set(value As CalibrationTreeBuilder.NodeKind)
					Kind = value
				End Set
			End Property
			Public Property ObjectIndex As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			Public Property Code As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			Public Property progr_id_obj As Integer
				Get
					Return ChildIndex
				End Get
				Set(value As Integer)
					ChildIndex = value
				End Set
			End Property
			Public Property ultimavariabilericercata As Integer
				Get
					Return Spare
				End Get
				Set(value As Integer)
					Spare = value
				End Set
			End Property
			Public Property DrawMode As Integer
				Get
					Return Spare
				End Get
				Set(value As Integer)
					Spare = value
				End Set
			End Property
		End Structure
		''' <summary>
		''' One input line for ParseDelimitedTable; LineType 3 marks a line that continues the table
		''' started on an earlier entry.
		''' </summary>
		Public Structure DelimitedEntry
			Public Text As String
			Public LineType As Integer
		End Structure

		''' <summary>
		''' Returns True once a CalibrationTypes row is chosen, even when it has no custom
		''' descriptor; cancelled is True only if the user cancels the chooser dialog. With several
		''' candidate rows, one is picked automatically only when exactly one row's Address equals
		''' the given address; otherwise the user chooses.
		''' </summary>
		Public Function TrySelectCalibration(ByRef calibrationData As DataSet, ByVal category As LandaVik.LorneNex.SoftwareCategory, ByVal deviceIndex As Integer, ByVal address As GallaNor.AddressS, ByVal extension As String, ByRef descriptor As GallaNor.OggettoDescrittoreClassFromDatabase, ByRef cancelled As Boolean) As Boolean
			Dim result As Boolean = False
			cancelled = False
			Dim filter As String
			Dim rows() As DataRow
			Dim selectedRow As DataRow
			Dim matchCount, rowIndex As Integer
			Dim addressError As Boolean
			Dim matchIndex As Integer

			Try
				If GallaNor.ECTCalibrationMethods.CalibrazioniValide(calibrationData) = True Then
					' Str puts a leading space before a non-negative number, so category 3 gives
					' "(Category =  3)", which Select still accepts.
					filter = "(Category = " & Str(category) & ")"
					If extension <> "" Then
						' Leading and trailing dots are trimmed and single quotes doubled for the
						' Select expression, so ".ab'c" becomes 'ab''c'.
						filter = filter & " AND (CustomDescriptorCalibrationExtension = '" & extension.Trim("."c).Replace("'", "''") & "')"
					End If
					rows = calibrationData.Tables("CalibrationTypes").Select(filter)
					If rows.Length > 0 Then
						selectedRow = Nothing
						If rows.Length = 1 Then
							selectedRow = rows(0)
						Else
							' Several matching rows are resolved only for OffsetGain tables; for
							' other table types selectedRow stays Nothing and message 43 is shown
							' below.
							If ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = GallaNor.ECTCalibrationMethods.TabelTypeGenerator.OffsetGain Then

								' Counts the rows whose Address, parsed by
								' ValTollerante_BinEsaDecSeparatori, equals the address value.
								matchCount = 0
								For rowIndex = 0 To rows.Length - 1
									Dim rowAddress As String
									rowAddress = rows(rowIndex).Item("Address")
									addressError = False
									If CLng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(rowAddress, addressError)) = address.ReadOnlyAddressValue Then
										matchCount = matchCount + 1
									End If
								Next rowIndex

								' Exactly one match is picked without asking; zero or two or more
								' matches fall through to the dialog.
								If matchCount = 1 Then
									For matchIndex = 0 To rows.Length - 1
										Dim matchAddress As String
										matchAddress = rows(matchIndex).Item("Address")
										addressError = False
										If LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(matchAddress, addressError) = address.ReadOnlyAddressValue Then
											selectedRow = rows(matchIndex)
											Exit For
										End If
									Next matchIndex
								Else
									Dim descriptorName As String
									Dim descriptorNotes As String
									Dim descriptorExtension As String
									Dim answer As System.Windows.Forms.DialogResult

									descriptorName = ""
									descriptorNotes = ""
									descriptorExtension = ""

									selectedRow = Nothing
									If selectedRow Is Nothing Then
										answer = CalibrationManager.SelectCalibrationDescriptor(category, descriptorName, descriptorNotes, descriptorExtension, calibrationData, deviceIndex, ApplicationState.Calibrations(deviceIndex).descriptorName)
										' On OK the chosen name, notes and upper-cased,
										' dot-prefixed extension are stored on the device's
										' calibration, and the row whose ID equals the chosen name
										' is selected; if no row has that ID, message 43 follows.
										If answer = DialogResult.OK Then
											ApplicationState.Calibrations(deviceIndex).descriptorName = descriptorName
											ApplicationState.Calibrations(deviceIndex).descriptorNotes = descriptorNotes
											ApplicationState.Calibrations(deviceIndex).descriptorCustomCalibrationExtensionWithStartingDot = LandaVik.FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(descriptorExtension)

											For Each candidate As DataRow In rows
												If CStr(candidate.Item("ID")) = descriptorName Then
													selectedRow = candidate
													Exit For
												End If
											Next candidate
										ElseIf answer = DialogResult.Cancel Then
											' A result other than OK or Cancel leaves cancelled
											' False and selectedRow Nothing, which leads to
											' message 43.
											cancelled = True

										End If
									End If
								End If
							End If
						End If
						If cancelled = False Then
							If selectedRow IsNot Nothing Then
								Dim descriptorId As String
								Dim descriptorIndex As Integer
								descriptorId = selectedRow.Item("ID")
								' HaOggettoNomeEdata records whether the chosen calibration holds
								' an object of type 50; the result is True either way.
								If TryFindCustomDescriptor(calibrationData, descriptorId, deviceIndex, descriptor, descriptorIndex) = True Then
									result = True
									ApplicationState.Calibrations(deviceIndex).HaOggettoNomeEdata = True
								Else
									result = True
									ApplicationState.Calibrations(deviceIndex).HaOggettoNomeEdata = False

								End If
							Else
								' Message 43 is shown in three cases: no row was chosen, the
								' filter matched no rows, or CalibrazioniValide rejected the data.
								Dim noArguments() As String
								Dim messageResult As MsgBoxResult
								ReDim noArguments(-1)
								messageResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 43, noArguments)

							End If
						End If

					Else
						Dim noArguments() As String
						Dim messageResult As MsgBoxResult
						ReDim noArguments(-1)
						messageResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 43, noArguments)
					End If
				Else
					Dim noArguments() As String
					Dim messageResult As MsgBoxResult
					ReDim noArguments(-1)
					messageResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 43, noArguments)
				End If


			Catch ex As Exception
				' Any exception is only printed; result keeps the value it had when the exception
				' was raised.
				GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
			End Try

			Return result

		End Function
		''' <summary>
		''' Returns the first object of type 50, scanning from index 1 of the array
		''' RicavaOggettiSenzaBuchi fills. foundIndex is its array index, or -1 when none is found,
		''' in which case descriptor is left as the caller passed it.
		''' </summary>
		Public Function TryFindCustomDescriptor(ByRef calibrationData As DataSet, ByVal calibrationId As String, ByVal deviceIndex As Integer, ByRef descriptor As GallaNor.OggettoDescrittoreClassFromDatabase, ByRef foundIndex As Integer) As Boolean
			Dim found As Boolean = False
			foundIndex = -1
			Dim objects(-1) As GallaNor.OggettoDescrittoreClassFromDatabase
			Dim otherObjects(-1) As GallaNor.OggettoDescrittoreClassFromDatabase
			Dim typeFilter As String
			Dim objectIndex As Integer
			' The type condition is appended to the query inside RicavaOggettiSenzaBuchi; the loop
			' below checks tipo again.
			typeFilter = " AND (Type = 50)"
			GallaNor.ECTCalibrationMethods.RicavaOggettiSenzaBuchi(calibrationData, objects, otherObjects, calibrationId, False, False, typeFilter, False)

			For objectIndex = 1 To UBound(objects)

				Select Case objects(objectIndex).tipo

					Case 50


						foundIndex = objectIndex
						descriptor = objects(objectIndex)
						found = True
						Exit For

				End Select

			Next objectIndex

			Return found

		End Function
		''' <summary>
		''' Rebuilds the whole group and object tree for one device. The tree stays hidden while
		''' nodes are added and becomes visible only after pruning and sorting.
		''' </summary>
		Public Sub RebuildGroupTree(ByVal deviceIndex As Integer)
			' The history tab is shown only when more than one history entry exists.
			ApplicationState.CalibrationEditors(deviceIndex).HistoryTabItem.Visible = ApplicationState.Calibrations(deviceIndex).historys.Length > 1
			ApplicationState.CalibrationEditors(deviceIndex).ClearHistory()
			ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Visible = False

			Dim groupTable As System.Data.DataTable = New System.Data.DataTable()
			groupTable.Columns.Add("ID", System.Type.GetType("System.String"))
			groupTable.Columns.Add("GroupName", System.Type.GetType("System.String"))
			groupTable.Columns.Add("ItemData", System.Type.GetType("System.Int32"))
			groupTable.Columns.Add("ItemCount", System.Type.GetType("System.Int32"))

			Dim sortedTable As System.Data.DataTable
			Dim rootNode As DevComponents.AdvTree.Node
			Dim rootTag As CalibrationTreeBuilder.NodeTag
			Dim rootPosition As Integer
			Dim index As Integer
			With ApplicationState.Calibrations(deviceIndex)
				For index = 1 To .num_gruppi
					' A group is listed only if its name in the current language (nome is indexed
					' from 1, hence LanguageIndex + 1) is non-blank and the group is visible.
					If Len(Trim(.GRUPPI_ARRAY(index).nome(ApplicationState.LanguageIndex + 1))) > 0 Then
						If .GRUPPI_ARRAY(index).GroupISVisible = True Then
							groupTable.Rows.Add()
							groupTable.Rows(groupTable.Rows.Count - 1).Item("ID") = .GRUPPI_ARRAY(index).ID_Db
							groupTable.Rows(groupTable.Rows.Count - 1).Item("GroupName") = .GRUPPI_ARRAY(index).nome(ApplicationState.LanguageIndex + 1)
							groupTable.Rows(groupTable.Rows.Count - 1).Item("ItemData") = index
							groupTable.Rows(groupTable.Rows.Count - 1).Item("ItemCount") = .GRUPPI_ARRAY(index).numero_oggetti
						End If
					End If
				Next index
				' A plain string sort on ID puts a prefix before its extensions, such as "1"
				' before "1.2" before "1.2.3", so a parent group is added before its subgroups.
				groupTable.DefaultView.Sort = "ID ASC"
				sortedTable = New System.Data.DataTable()
				sortedTable = groupTable.DefaultView.ToTable()
				groupTable.Dispose()
				ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.ClearAndDisposeAllNodes()
				' Clearing first leaves the "ALL" root as the only top-level node, which is why
				' the code below reaches it as Nodes.Item(0).
				rootNode = New DevComponents.AdvTree.Node(MenuTextHelper.GetMenuItemText("frmWinEditor", "ALL", Nothing)) With {
					.Style = New DevComponents.DotNetBar.ElementStyle() With {
					.Font = New Font(ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ApplicationState.FontSize))}}
				ApplicationState.CalibrationEditors(deviceIndex).MySelectedNodeStyle.Font = New Font(ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ApplicationState.FontSize))
				ApplicationState.CalibrationEditors(deviceIndex).MyNormalNodeStyle.Font = New Font(ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ApplicationState.FontSize))
				' The root is tagged as group 0, so groups at the top level register in
				' GRUPPI_ARRAY(0).ChildrenIndexes.
				rootTag.Kind = CalibrationTreeBuilder.NodeKind.Group
				rootTag.GroupIndex = 0
				rootTag.ChildIndex = 0
				rootNode.DataKey = rootTag
				rootPosition = ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Add(rootNode)

				For index = 0 To sortedTable.Rows.Count - 1
					AddGroupNodePath(deviceIndex, rootNode, sortedTable.Rows(index))
				Next index
				sortedTable.Dispose()
				CalibrationGridModule.LoadEditorSettings(deviceIndex)
				' The tree variable counter and every object's Places list are cleared before
				' PopulateGroupNodes refills the tree from the root.
				.numero_variabili_in_albero = 0
				For index = 1 To .num_oggetti
					DirectCast(.OGGETTI_ARRAY(index), GallaNor.OggettoDescrittoreClass).Places.Clear()
				Next index
				PopulateGroupNodes(deviceIndex, ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0))
				EnsureColorCapacity(deviceIndex)
			End With
			Dim changed As Boolean
			' Pruning runs after every group has been filled and before the deep sort that orders
			' each level.
			CalibrationGridModule.PruneNodes(deviceIndex, ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0), changed)
			ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Expand()
			ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.DeepSort = True
			ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Sort()
			ApplicationState.CalibrationEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Visible = True
			ApplicationState.CalibrationEditors(deviceIndex).minimumXTreeLimit = 0
			ApplicationState.CalibrationEditors(deviceIndex).AutoResizeTree(True)

		End Sub
		''' <summary>
		''' Makes sure the third dimension of PixelColors covers object indexes 0 to num_oggetti,
		''' then sets both colour planes of this device to COLORE_VALORI for every object index.
		''' </summary>
		Public Sub EnsureColorCapacity(ByVal deviceIndex As Integer)
			' ReDim Preserve can only change the last dimension, so the device and plane bounds
			' stay fixed and the array only grows. For example, an upper bound of 10 with 25
			' objects becomes 25, and other devices' entries are kept.
			If UBound(ApplicationState.PixelColors, 3) < ApplicationState.Calibrations(deviceIndex).num_oggetti Then ReDim Preserve ApplicationState.PixelColors(UBound(ApplicationState.PixelColors, 1), UBound(ApplicationState.PixelColors, 2), ApplicationState.Calibrations(deviceIndex).num_oggetti)
			Dim objectIndex As Integer
			For objectIndex = 0 To UBound(ApplicationState.PixelColors, 3)
				ApplicationState.PixelColors(deviceIndex, 0, objectIndex) = LandaVik.LorneNex.COLORE_VALORI
				ApplicationState.PixelColors(deviceIndex, 1, objectIndex) = LandaVik.LorneNex.COLORE_VALORI
			Next objectIndex

		End Sub
		''' <summary>
		''' Walks the children of parentNode recursively. Group nodes are always entered, subgroup
		''' nodes only while NodesVisible is True, and item nodes get their "cvalue" text and, if
		''' refreshColors is set, their text colour updated.
		''' </summary>
		Public Sub UpdateNodeValues(ByVal deviceIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node, ByVal refreshColors As Boolean)
			Dim childNode As DevComponents.AdvTree.Node
			Dim enumerator As System.Collections.IEnumerator = parentNode.Nodes.GetEnumerator
			Dim childTag As CalibrationTreeBuilder.NodeTag
			Dim itemTag As CalibrationTreeBuilder.NodeTag
			Dim objectIndex As Integer
			Dim textColor As Color
			While enumerator.MoveNext
				childNode = CType(enumerator.Current, DevComponents.AdvTree.Node)
				childTag = CType(childNode.DataKey, CalibrationTreeBuilder.NodeTag)

				Select Case childTag.Kind

					Case CalibrationTreeBuilder.NodeKind.Group
						'analizza contenuto del gruppo

						UpdateNodeValues(deviceIndex, childNode, refreshColors)

					Case CalibrationTreeBuilder.NodeKind.SubGroup
						'analizza il contenuto del sottogruppo
						If CalibrationGridModule.NodesVisible = True Then
							UpdateNodeValues(deviceIndex, childNode, refreshColors)
						End If
					Case CalibrationTreeBuilder.NodeKind.Item
						'analizza il contenuto dell'oggetto
						itemTag = CType(childNode.DataKey, CalibrationTreeBuilder.NodeTag)
						' An item node's OGGETTI_ARRAY index. Index 0 is skipped.
						objectIndex = itemTag.ObjectIndex

						If objectIndex > 0 Then
							' The cell is written only when its text differs from
							' GetObjectTypeLabel, so unchanged nodes are left untouched.
							If childNode.Cells.Item("cvalue").Text <> CalibrationGridModule.GetObjectTypeLabel(deviceIndex, objectIndex) Then
								childNode.Cells.Item("cvalue").Text = CalibrationGridModule.GetObjectTypeLabel(deviceIndex, objectIndex)
							End If


							' Every cell of the item turns red when the object has DaRiordinare or
							' DaRiassegnareInBpNascosti set; otherwise it turns black. Each colour
							' is set only when it differs.
							If refreshColors = True Then
								textColor = System.Drawing.Color.Black
								If DirectCast(ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).DaRiordinare = True Or DirectCast(ApplicationState.Calibrations(deviceIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).DaRiassegnareInBpNascosti = True Then

									textColor = System.Drawing.Color.Red
								End If

								Dim cell As DevComponents.AdvTree.Cell
								For Each cell In childNode.Cells

									If cell.StyleNormal.TextColor <> textColor Then
										cell.StyleNormal.TextColor = textColor
									End If
								Next
							End If
						End If

				End Select
			End While

		End Sub
		''' <summary>
		''' Fills one group node and then recurses into its visible child groups, so a parent's
		''' content is built before that of its subgroups.
		''' </summary>
		Public Sub PopulateGroupNodes(ByVal deviceIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node)
			Dim hasVisibleGroups As Boolean = False
			Dim nodePath As String
			Dim targetNode As DevComponents.AdvTree.Node
			Dim addedCount As Integer
			Dim childTag As CalibrationTreeBuilder.NodeTag
			' Decides whether any direct child group is visible; group visibility is looked up
			' with the child's ChildIndex as its GRUPPI_ARRAY index.
			For Each childNode As DevComponents.AdvTree.Node In parentNode.Nodes
				childTag = CType(childNode.DataKey, CalibrationTreeBuilder.NodeTag)
				If childTag.Kind = CalibrationTreeBuilder.NodeKind.Group Then
					If ApplicationState.Calibrations(deviceIndex).GRUPPI_ARRAY(CType(childNode.DataKey, CalibrationTreeBuilder.NodeTag).ChildIndex).GroupISVisible = True Then
						hasVisibleGroups = True
						Exit For
					End If
				End If
			Next
			nodePath = parentNode.FullPath
			targetNode = parentNode
			' Both nodePath and targetNode start as the parent itself and are then handed to
			' BuildNodeColumns and PopulateTreeNodes.
			CalibrationGridModule.BuildNodeColumns(deviceIndex, parentNode, hasVisibleGroups, nodePath, targetNode)
			' Objects are filled in for the group given by the parent tag's GroupIndex; the root
			' passes 0. The returned count is not used.
			addedCount = CalibrationGridModule.PopulateTreeNodes(deviceIndex, CType(parentNode.DataKey, CalibrationTreeBuilder.NodeTag).GroupIndex, nodePath, targetNode)
			' Children whose tag Kind is not Group are skipped by the check below, so any other
			' nodes under the parent are not entered.
			If hasVisibleGroups = True Then

				For Each groupNode As DevComponents.AdvTree.Node In parentNode.Nodes

					If CType(groupNode.DataKey, CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeBuilder.NodeKind.Group Then

						If ApplicationState.Calibrations(deviceIndex).GRUPPI_ARRAY(CType(groupNode.DataKey, CalibrationTreeBuilder.NodeTag).ChildIndex).GroupISVisible = True Then

							PopulateGroupNodes(deviceIndex, groupNode)
						End If
					End If
				Next groupNode
			End If
		End Sub
		''' <summary>
		''' Places one group under the deepest existing node along its dotted ID. For "1.2.3" it
		''' looks up "1", then "1.2", then "1.2.3", moving down at each prefix for which
		''' FindNodeByGroupId returns a node.
		''' </summary>
		Public Sub AddGroupNodePath(ByVal deviceIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node, ByVal groupRow As System.Data.DataRow)
			Dim groupIndex As Integer
			Dim groupId As String
			Dim groupName As String
			Dim partialId As String
			Dim idParts() As String
			Dim partIndex As Integer
			Dim foundNode, newNode As DevComponents.AdvTree.Node
			Dim nodeFound As Boolean
			Dim newTag As CalibrationTreeBuilder.NodeTag
			Dim addedPosition As Integer
			Dim existingNode As DevComponents.AdvTree.Node
			Dim existingTag As CalibrationTreeBuilder.NodeTag

			groupIndex = CInt(groupRow.Item("ItemData"))
			groupId = CStr(groupRow.Item("ID"))
			groupName = CStr(groupRow.Item("GroupName"))
			idParts = Split(groupId, ".")
			partialId = idParts(0)
			For partIndex = 0 To UBound(idParts)
				If partIndex > 0 Then partialId = partialId & "." & idParts(partIndex)
				foundNode = CalibrationGridModule.FindNodeByGroupId(deviceIndex, parentNode, partialId)
				nodeFound = foundNode IsNot Nothing
				If nodeFound = True Then
					parentNode = foundNode
				End If

				If nodeFound = False Then
					' A missing intermediate prefix adds nothing, so the group attaches to the
					' last ancestor found. If "1" is hidden, group "1.3" goes straight under the
					' root.
					If partIndex < UBound(idParts) Then

					Else

						' The new group is recorded as a child of the parent's group; for the root
						' that is GRUPPI_ARRAY(0).
						ApplicationState.Calibrations(deviceIndex).GRUPPI_ARRAY(CType(parentNode.DataKey, CalibrationTreeBuilder.NodeTag).GroupIndex).ChildrenIndexes.Add(groupIndex)
						ApplicationState.Calibrations(deviceIndex).GRUPPI_ARRAY(groupIndex).NodeTag = groupIndex

						newNode = New DevComponents.AdvTree.Node(groupName) With {
							.Style = New DevComponents.DotNetBar.ElementStyle()}
						newNode.Style.Font = New Font(parentNode.Style.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ApplicationState.FontSize))
						newTag.Kind = CalibrationTreeBuilder.NodeKind.Group
						newTag.GroupIndex = groupIndex
						newTag.ChildIndex = groupIndex
						newNode.DataKey = newTag
						addedPosition = parentNode.Nodes.Add(newNode)
					End If

				Else
					' When the full ID already has a node, no duplicate is added; a tag is
					' attached only if that node has none yet.
					If partIndex = UBound(idParts) Then
						existingNode = CalibrationGridModule.FindNodeByGroupId(deviceIndex, parentNode, groupId)
						If existingNode IsNot Nothing Then
							If existingNode.DataKey Is Nothing Then

								existingTag.Kind = CalibrationTreeBuilder.NodeKind.Group
								existingTag.GroupIndex = groupIndex
								existingTag.ChildIndex = groupIndex
								existingNode.DataKey = existingTag
								ApplicationState.Calibrations(deviceIndex).GRUPPI_ARRAY(groupIndex).NodeTag = groupIndex
							End If
						End If
					End If
				End If
			Next partIndex

		End Sub
		''' <summary>
		''' Reads a table of quoted fields from entries(entryIndex) and the LineType 3 entries that
		''' follow it, one row per line. Rows start at 1 and columns at 1, so row 0 and column 0
		''' stay empty. The first dimension is fixed at 10 rows.
		''' </summary>
		Public Sub ParseDelimitedTable(ByRef entries() As DelimitedEntry, ByRef entryIndex As Integer, ByRef lastIndex As Integer, ByRef fields(,) As String)
			Dim rowIndex As Short
			Dim token As String
			Dim tokenStart As Integer
			Dim tokenEnd As Integer
			Dim searchStart As Integer
			Dim columnIndex As Short
			Dim line As String
			token = ""
			' ReDim Preserve below can only widen the last dimension, so columns grow as needed
			' while the row count stays at 0 to 10.
			ReDim fields(10, 0)
			' Only the first line is upper-cased; continuation lines are read below as they are.
			line = UCase(entries(entryIndex).Text)
			Do
				rowIndex = rowIndex + 1
				searchStart = 1
				columnIndex = 0
				Do
					' tokenStart is 0 when no further quoted token is found, which ends the row.
					LandaVik.StringModule.EstrapolaStringaFraDelimitatori(searchStart, line, LandaVik.StringModule.Virgolette(), LandaVik.StringModule.Virgolette, token, tokenStart, tokenEnd, StringComparison.Ordinal)
					If tokenStart > 0 Then
						columnIndex = columnIndex + 1
						If UBound(fields, 2) < columnIndex Then ReDim Preserve fields(UBound(fields, 1), columnIndex)
						fields(rowIndex, columnIndex) = LandaVik.StringModule.DesNormalizzaGeneraleConSpazi(Trim(token))
						' The next search starts two characters past tokenEnd.
						searchStart = tokenEnd + 2
					End If
				Loop While tokenStart > 0

				' When this passes lastIndex, message 36 reports the index and the loop ends with
				' entryIndex at lastIndex + 1.
				entryIndex = entryIndex + 1
				If entryIndex > lastIndex Then
					Dim messageArguments() As String = {Str(entryIndex)}
					Dim messageResult As MsgBoxResult

					messageResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 36, messageArguments)
				Else
					line = entries(entryIndex).Text
					' A LineType 3 line is parsed as the next row. For example, rows "a","b" then
					' "c","d" give row 1 = A,B and row 2 = c,d.
					If entries(entryIndex).LineType = 3 Then
						Continue Do
					End If
					' Steps back so that entryIndex points at the last entry consumed, not at the
					' first line after the table.
					entryIndex = entryIndex - 1
					' Rows after the last parsed one are filled by copying the row above, so in
					' the example rows 3 to 10 all hold c,d. Only columns up to the last row's
					' column count are filled.
					For column As Integer = 0 To columnIndex
						For row As Integer = rowIndex + 1 To UBound(fields, 1)
							fields(row, column) = fields(row - 1, column)
						Next row
					Next column

				End If

				' The loop runs again only through Continue Do for a continuation line.
				Exit Do

			Loop
		End Sub
		''' <summary>
		''' Returns one past the highest end byte of the calibration's objects, scanning from index
		''' 1. With no objects it returns 1.
		''' </summary>
		Public Function GetNextFreeByteOffset(ByRef calibrationData As DataSet, ByVal calibrationId As String, ByVal deviceIndex As Integer) As Integer

			Dim objectIndex As Integer
			Dim lastByte As Integer
			Dim objects(-1) As GallaNor.OggettoDescrittoreClassFromDatabase
			Dim otherObjects(-1) As GallaNor.OggettoDescrittoreClassFromDatabase

			GallaNor.ECTCalibrationMethods.RicavaOggettiSenzaBuchi(calibrationData, objects, otherObjects, calibrationId, False, False, "", False)

			lastByte = 0
			For objectIndex = 1 To UBound(objects)
				With objects(objectIndex)
					' The end byte is inclusive: an object starting at byte 10 with length 4 ends
					' at 13, giving 14 if it is the highest.
					Dim endByte As Integer = .byte_inizio.QByte + .lunghezza_in_bytes.QByte - 1
					If endByte > lastByte Then lastByte = endByte
				End With
			Next objectIndex
			Return lastByte + 1
		End Function


	End Module

End Namespace
