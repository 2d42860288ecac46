' Paints the cells of a calibration's object tree to show how each object compares with its
' counterpart in the comparison calibration, and keeps the flag recording that a comparison was
' applied. RefreshComparisonColumns walks the tree recursively, shows or hides the ccomparison
' column of class and group nodes, and passes each variable node to ApplyComparisonColors.
' ApplyComparisonColors reads finestra_confronto and memberCompareMode from ApplicationState,
' colours the SpareIndex4, identifier, description, notes and SpareIndex5 cells, fills the
' comparison-column tooltip, stores the match result in the node's Tag and caches colours in
' PixelColors. confronto_svalidato is set by RefreshComparisonColumns, read by HasComparison and
' cleared by ResetComparisonState once no comparison window is active. GetGroupName separately
' returns the trimmed, current-language name of the selected group.
Imports App.Menus
Imports BpGridLayout
Imports CalibrationGrid2
Imports App.State
Imports CalibrationTreeView
Imports CalibrationTreeView.CalibrationTreeBuilder
Imports GallaNor.CommonModuleAC
Imports ECTDbClassLibrary.ECTDbUtility
Imports LandaVik.LorneNex

Imports DevComponents.AdvTree
Imports GallaNor
Imports TalvaLor
Imports LandaVik

Namespace Calibration.Conversion
Partial Friend Module ComparisonModule

    '****************************************************************
    '*** Colora l'oggetto con la differenza rilevata
    '****************************************************************
    Public Sub ApplyComparisonColors(ByVal calIndex As Integer, ByVal objIndex As Integer, ByVal treeNode As Node)

        ' Raises the editor flag for the whole colouring pass; it is lowered at the end, and with
        ' no Try/Finally an exception thrown in between leaves it True.
        ApplicationState.CalibrationEditors(calIndex).Sto_Evidenziando_Differenze = True 'Attiva SE_stà_EVIDENZIANDO

        Dim objNode As Node = treeNode

        ' Cleared first; only the reference-lookup branch below sets it again, so text from an
        ' earlier repaint does not survive.
        objNode.Cells(SpareIndex4).Tooltip = ""

        ' matchIndex is read as CompareObject leaves it: a negative value leads to the
        ' NO_MATCHING_VARIABLE paths, otherwise it indexes OGGETTI_ARRAY of the calibration
        ' numbered finestra_confronto.
        Dim matchIndex As Integer
        Dim tipText As String = ""
        Dim compareWindow As Integer = 0

        ' A True result can end with Tag True, but only if all four descriptive fields also agree;
        ' a False result always leaves Tag False and, when a counterpart exists, reports
        ' DIFFERENT_VALUE.
        If CompareObject(calIndex, False, objIndex, matchIndex) Then

            ' Level 1 of PixelColors caches the colour given to the SpareIndex4 cell; on this path
            ' it always becomes COLORE_VALORI.
            If (ApplicationState.PixelColors(calIndex, 1, objIndex) <> COLORE_VALORI) Then
                ApplicationState.PixelColors(calIndex, 1, objIndex) = COLORE_VALORI
            End If

            SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI)

            ' No counterpart: the five cells get COLORE_VALORI when finestra_confronto is -1 or
            ' below or memberCompareMode is 0, otherwise COLORE_VALORI_SOLITARI; e.g.
            ' finestra_confronto 2 with memberCompareMode 1 gives COLORE_VALORI_SOLITARI.
            If matchIndex < 0 Then
                ' se non trovata rimetto a 0
                If ApplicationState.Calibrations(calIndex).finestra_confronto <= -1 _
                   Or ApplicationState.Calibrations(calIndex).memberCompareMode = 0 Then

                    SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI)
                Else
                    SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI_SOLITARI)
                End If
                objNode.Tag = False 'not matching

                ' finestra di confronto
                SetCellBackColor(objNode.Cells(ComparisonColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                ' Assigned rather than appended, because nothing has been collected yet on this
                ' path.
                tipText = MenuTextHelper.GetMenuItemText("frmWinEditor", "NO_MATCHING_VARIABLE", Nothing)
            Else

                'lasciare così, non toccare:
                Dim allMatching As Boolean = True

                ' refCal is the comparison calibration's index; matchIndex points into its
                ' OGGETTI_ARRAY, while objIndex points into this calibration's.
                Dim refCal As Integer = ApplicationState.Calibrations(calIndex).finestra_confronto

                ' Identifier and description are compared in the current language, at position
                ' LanguageIndex + 1 of each per-language array; unit and notes below are compared
                ' directly. Each mismatch paints only its own cell with the difference colour,
                ' appends one tooltip line and clears allMatching.
                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) = CType(ApplicationState.Calibrations(refCal).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) Then
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI)

                Else
                    SetCellBackColor(objNode.Cells(IdentifierColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_DISPLAYIDENTIFIER", Nothing) & Environment.NewLine
                    allMatching = False
                End If

                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1) = CType(ApplicationState.Calibrations(refCal).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1) Then
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI)

                Else
                    SetCellBackColor(objNode.Cells(DescriptionColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_DESCRIPTION", Nothing) & Environment.NewLine
                    allMatching = False
                End If

                ' questa serve per il 60890_01D
                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).Unita = CType(ApplicationState.Calibrations(refCal).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).Unita Then
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI)

                Else
                    SetCellBackColor(objNode.Cells(SpareIndex5), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_UNIT", Nothing) & Environment.NewLine
                    allMatching = False
                End If


                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).Notes = CType(ApplicationState.Calibrations(refCal).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).Notes Then
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI)

                Else
                    SetCellBackColor(objNode.Cells(NotesColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_NOTES", Nothing) & Environment.NewLine
                    allMatching = False
                End If

                ' All four fields agree, so the row counts as matching. When FindGroupNode returns
                ' Nothing for refCal, the five cells get COLORE_VALORI_ASSENTE_ALTRO_GRUPPO, yet
                ' Tag still becomes True.
                If allMatching Then
                    ' sono proprio matching
                    Dim groupNode As Node = Nothing
                    groupNode = FindGroupNode(treeNode, refCal)
                    If groupNode Is Nothing Then
                        SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                        SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI_ASSENTE_ALTRO_GRUPPO)
                    End If

                    objNode.Tag = True ' matching
                    SetCellBackColor(objNode.Cells(ComparisonColumn), COLORE_VALORI)

                Else
                    objNode.Tag = False 'not matching
                    SetCellBackColor(objNode.Cells(ComparisonColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                End If
            End If

            ' Holds one line per differing field, the no-match text, or an empty string when
            ' everything matched.
            objNode.Cells(ComparisonColumn).Tooltip = tipText

        Else

            ' non c'è nella finestra di confronto caricata oppure più di una

            ' se non trovata rimetto a 0
            objNode.Tag = False 'not matching
            ' A False comparison always marks the row not matching and paints the comparison cell
            ' with the colour GetDifferenceColor returns for finestra_confronto.
            SetCellBackColor(objNode.Cells(ComparisonColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))

            ' cellColor is the SpareIndex4 colour that ends up cached at level 1 of PixelColors,
            ' whichever branch sets it.
            Dim cellColor As Color

            ' Se non ha Riferimento rimetto come era, altrimenti se c' è un matching
            ' e se il gruppo ha variabili
            If ApplicationState.Calibrations(calIndex).ReferenceCalibrationLoaded Then
                ' Default used when no reference node is found, the reference tree is empty or the
                ' object type is editable.
                cellColor = GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto)
                ' Looks into the reference calibration's editor tree only when it has nodes;
                ' Nodes(0) is taken as the root for the search.
                If ApplicationState.CalibrationEditors(ApplicationState.Calibrations(calIndex).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then

                    Dim Rootnode As Node = ApplicationState.CalibrationEditors(ApplicationState.Calibrations(calIndex).ReferenceCalibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0)

                    ' The reference leaf is searched by objIndex, this calibration's object index,
                    ' not by matchIndex.
                    Dim refNode As Node = CalibrationGridModule.FindLeafNodeByCode(ApplicationState.Calibrations(calIndex).ReferenceCalibrationIndex, Rootnode, objIndex)

                    If Not refNode Is Nothing Then

                        ' Shows the reference cell's text in parentheses, e.g. (12.5), as the
                        ' tooltip of this row's SpareIndex4 cell.
                        objNode.Cells(SpareIndex4).Tooltip = "(" & refNode.Cells(SpareIndex4).Text & ")"

                        'Principale: red (-), green (+) in base al diverso valore
                        If CalibrationGridModule.IsEditableObjectType(calIndex, objIndex) = False Then
                            ' Applies only when IsEditableObjectType returns False. Val reads the
                            ' leading number of each text, so 12.5 against 10 gives
                            ' COLORE_MODIFICHE_PLUS, while equal values such as 10 and 10 fall to
                            ' COLORE_MODIFICHE_MINUS. On an exception the message goes to
                            ' SuperDebugPrint and cellColor keeps the difference colour.
                            Try
                                If Val(objNode.Cells(SpareIndex4).Text) > Val(refNode.Cells(SpareIndex4).Text) Then
                                    cellColor = COLORE_MODIFICHE_PLUS
                                Else
                                    cellColor = COLORE_MODIFICHE_MINUS
                                End If
                            Catch Ex As Exception
                                SuperDebugPrint(Ex.Message)
                            End Try
                        End If

                    End If
                End If
                ' Painted after the lookup whether or not a reference node was found.
                SetCellBackColor(objNode.Cells(SpareIndex4), cellColor)
                ' devo colorare il grigio anche il valore altimenti non carica bene il tooltip
            Else
                cellColor = GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto)
                SetCellBackColor(objNode.Cells(SpareIndex4), cellColor)
            End If
            ' The cache is written before the no-match branch below; when that branch repaints
            ' SpareIndex4, level 1 still keeps cellColor.
            If ApplicationState.PixelColors(calIndex, 1, objIndex) <> cellColor Then ApplicationState.PixelColors(calIndex, 1, objIndex) = cellColor

            ' Appended with a trailing newline here, unlike the plain assignment in the matching
            ' branch.
            If matchIndex < 0 Then
                tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "NO_MATCHING_VARIABLE", Nothing) & Environment.NewLine

                ' Same rule as in the matching branch; these calls override the SpareIndex4 colour
                ' set just above.
                If ApplicationState.Calibrations(calIndex).finestra_confronto <= -1 _
                   Or ApplicationState.Calibrations(calIndex).memberCompareMode = 0 Then

                    SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI)
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI)
                Else
                    SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI_SOLITARI)
                End If
            Else

                ' With a counterpart but a differing value, DIFFERENT_VALUE always heads the
                ' tooltip, followed by one line per other differing field.
                tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_VALUE", Nothing) & Environment.NewLine

                ' lasciare così, non toccare:
                Dim refCal2 As Integer = ApplicationState.Calibrations(calIndex).finestra_confronto

                ' Unlike the matching branch, agreeing fields get COLORE_VALORI_DIVERSI_CHIARO and
                ' differing fields the difference colour; allMatching is not tracked because this
                ' row is already not matching.
                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) = CType(ApplicationState.Calibrations(refCal2).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) Then

                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI_DIVERSI_CHIARO)

                Else
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_DISPLAYIDENTIFIER", Nothing) & Environment.NewLine
                    SetCellBackColor(objNode.Cells(IdentifierColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                End If


                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1) = CType(ApplicationState.Calibrations(refCal2).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1) Then

                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI_DIVERSI_CHIARO)

                Else
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_DESCRIPTION", Nothing) & Environment.NewLine
                    SetCellBackColor(objNode.Cells(DescriptionColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                End If

                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).Unita = CType(ApplicationState.Calibrations(refCal2).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).Unita Then

                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI_DIVERSI_CHIARO)

                Else
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_UNIT", Nothing) & Environment.NewLine
                    SetCellBackColor(objNode.Cells(SpareIndex5), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                End If


                If CType(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), OggettoDescrittoreClass).Notes = CType(ApplicationState.Calibrations(refCal2).OGGETTI_ARRAY(matchIndex), OggettoDescrittoreClass).Notes Then

                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI_DIVERSI_CHIARO)

                Else
                    tipText += MenuTextHelper.GetMenuItemText("frmWinEditor", "DIFFERENT_NOTES", Nothing) & Environment.NewLine
                    SetCellBackColor(objNode.Cells(NotesColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
                End If

            End If

            ' Replaces the comparison tooltip on this path too, so no earlier text is kept.
            objNode.Cells(ComparisonColumn).Tooltip = tipText
        End If

        ' Extra pass only for CompareMode_Class 2 with an active comparison window and nonzero
        ' memberCompareMode; And does not short-circuit, so all three values are read.
        compareWindow = ApplicationState.Calibrations(calIndex).finestra_confronto
        If compareWindow >= 0 And ApplicationState.Calibrations(calIndex).memberCompareMode <> 0 And ApplicationState.Calibrations(calIndex).CompareMode_Class = 2 Then

            If matchIndex < 0 Then
                ' Level 0 of PixelColors remembers the difference colour last applied here; the
                ' five cells are repainted COLORE_VALORI_SOLITARI only when that cached value
                ' differs, e.g. on the first call for this object or after finestra_confronto
                ' changes.
                If ApplicationState.PixelColors(calIndex, 0, objIndex) <> GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto) Then
                    SetCellBackColor(objNode.Cells(SpareIndex4), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(IdentifierColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(DescriptionColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(NotesColumn), COLORE_VALORI_SOLITARI)
                    SetCellBackColor(objNode.Cells(SpareIndex5), COLORE_VALORI_SOLITARI)
                    ApplicationState.PixelColors(calIndex, 0, objIndex) = GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto)
                End If

                objNode.Tag = False 'not matching
                SetCellBackColor(objNode.Cells(ComparisonColumn), GetDifferenceColor(ApplicationState.Calibrations(calIndex).finestra_confronto))
            End If

        End If

        ' Clears only the local reference; the tree node keeps the colours, Tag and tooltips set
        ' above.
        objNode = Nothing
        ApplicationState.CalibrationEditors(calIndex).Sto_Evidenziando_Differenze = False 'Disattiva SE_stà_EVIDENZIANDO

    End Sub

    '****************************************************************
    '*** Ricava il Nome-gruppo dell'oggetto selezionato
    '****************************************************************
    Public Function GetGroupName(ByVal calIndex As Integer) As String

        Dim groupIndex As Integer

        ' A negative calIndex or no selected node yields an empty string; otherwise the selected
        ' node index is used directly as the index into GRUPPI_ARRAY, and the name at
        ' LanguageIndex + 1 is returned without surrounding spaces.
        If calIndex >= 0 Then
            If CalibrationCommands.GetSelectedNodeIndex(ApplicationState.CalibrationEditors(calIndex)) > -1 Then
                groupIndex = CalibrationCommands.GetSelectedNodeIndex(ApplicationState.CalibrationEditors(calIndex))
                Return Trim(ApplicationState.Calibrations(calIndex).GRUPPI_ARRAY(groupIndex).nome(ApplicationState.LanguageIndex + 1))

            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

    '****************************************************************
    '*** Ritorna True se la calibrazione è assunta come riferimento per
    ' fare un confronto
    '****************************************************************
    Public Function HasComparison(ByVal calIndex As Integer) As Boolean

        ' True when confronto_svalidato is set, even after the comparison window has closed, or
        ' when finestra_confronto is 0 or more with nonzero memberCompareMode; e.g. flag False,
        ' window -1, mode 1 gives False. Or and And do not short-circuit, so calIndex must be a
        ' valid index.
        If ApplicationState.Calibrations(calIndex).confronto_svalidato = True Or (ApplicationState.Calibrations(calIndex).finestra_confronto > -1 And ApplicationState.Calibrations(calIndex).memberCompareMode <> 0) Then

            Return True
        Else
            Return False
        End If

    End Function

    '****************************************************************
    '*** Annulla la comparazione verificata se non c'è più una
    ' finestra di confronto attiva
    '****************************************************************
    Public Sub ResetComparisonState(ByVal calIndex As Integer)

        ' Clears the flag only when it is set and the comparison is inactive; the window test is
        ' exactly -1 here, whereas other checks use <= -1 or >= 0, so a value such as -2 keeps the
        ' flag. With an active window and nonzero mode nothing changes.
        If ApplicationState.Calibrations(calIndex).confronto_svalidato = True And (ApplicationState.Calibrations(calIndex).finestra_confronto = -1 Or ApplicationState.Calibrations(calIndex).memberCompareMode = 0) Then
            ApplicationState.Calibrations(calIndex).confronto_svalidato = False
        Else
            'Blocca
        End If

    End Sub

    '****************************************************************
    '*** Colora l'albero gruppi
    '****************************************************************
    Public Sub RefreshComparisonColumns(ByVal calIndex As Integer, ByVal parentNode As Node, ByVal forceAll As Boolean)

        ' Set before the walk, so HasComparison returns True from here on until
        ' ResetComparisonState clears it.
        ApplicationState.Calibrations(calIndex).confronto_svalidato = True 'Attribuisce valore logico a comparazione verificata


        ' Each child's DataKey must be a NodeTag, or CType throws; kinds other than the three
        ' handled are skipped without descending into them.
        For Each child As Node In parentNode.Nodes

            Select Case CType(child.DataKey, NodeTag).Kind

                Case NodeKind.classe
                    'chiama se stessa
                    If child.NodesColumns.Count > 0 Then

                        ' The class node's ccomparison column is shown only with an active
                        ' comparison window and nonzero memberCompareMode.
                        If ApplicationState.Calibrations(calIndex).finestra_confronto >= 0 And ApplicationState.Calibrations(calIndex).memberCompareMode <> 0 Then
                            child.NodesColumns("ccomparison").Visible = True
                        Else
                            child.NodesColumns("ccomparison").Visible = False
                        End If
                    End If
                    ' Class nodes are always descended into, even when they have no node columns.
                    RefreshComparisonColumns(calIndex, child, forceAll)

                Case NodeKind.modOGGGroup
                    ' Group nodes, with their column toggle and whole subtree, are processed only
                    ' while NodesVisible is True.
                    If CalibrationGridModule.NodesVisible = True Then

                        If child.NodesColumns.Count > 0 Then
                            If ApplicationState.Calibrations(calIndex).finestra_confronto >= 0 And ApplicationState.Calibrations(calIndex).memberCompareMode <> 0 Then
                                child.NodesColumns("ccomparison").Visible = True
                            Else
                                child.NodesColumns("ccomparison").Visible = False
                            End If
                        End If
                        RefreshComparisonColumns(calIndex, child, forceAll)

                    End If

                Case NodeKind.variabile
                    ' Variables under a collapsed parent stay uncoloured unless forceAll is True,
                    ' so expanding that parent later needs another call.
                    If child.Parent.Expanded Or forceAll Then
                        Dim objNum As Integer
                        ' ObjectIndex becomes objIndex, the object's position in this
                        ' calibration's OGGETTI_ARRAY.
                        objNum = CType(child.DataKey, NodeTag).ObjectIndex
                        ApplyComparisonColors(calIndex, objNum, child)
                    End If

            End Select
        Next child


    End Sub

End Module
End Namespace
