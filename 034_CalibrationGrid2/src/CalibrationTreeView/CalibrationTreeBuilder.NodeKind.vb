Namespace CalibrationTreeView
	Partial Module CalibrationTreeBuilder

		''' <summary>
		''' What a node of the editor's trees stands for (NodeTag.Kind and the kinds the tree, comparison and history code
		''' compare): a group and an object under their Italian and English names, the value groups, the channels, the
		''' comparison results and the file-tree kinds.
		''' </summary>
		Public Enum NodeKind
			Normal = 0
			GRUPPO = 1
			Group = GRUPPO
			SubGroup = 2
			' An object (a calibration parameter) is the plain node: the grid, cell and edit code test its kind against 0.
			OGGETTO = Normal
			Item = OGGETTO
			[Object] = OGGETTO
			RAGGRUPPAMENTO = 4
			GruppoValori = 5
			GruppoValoriReference = 6
			channel = 8
			modOGGGroup = 10
			TitoloGruppo = 11
			TitoloGruppoUtente = 12
			FLAG_NODALIBERO = 13
			' The tree's leaves (objects) and branches (groups) under the names its search and pruning use.
			CalibResultOk = OGGETTO
			CalibResultPartial = GRUPPO
			' and under the name the search by index/name and the comparison colouring use for the objects.
			variabile = OGGETTO
			' (the comparison colouring walks the groups under this name)
			classe = GRUPPO
			type_dir = 16
			type_filedat = 17
			type_array = 18
		End Enum

	End Module
End Namespace
