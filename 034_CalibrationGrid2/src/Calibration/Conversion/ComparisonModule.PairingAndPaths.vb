' Pairs an element of one calibration with its counterpart in a comparison calibration and locates
' matching nodes across editor trees. ApplyCalibrationPair compares the element on both sides and
' then expands and refreshes both views. RecalculateCalibrationPair wraps it, temporarily pointing
' the comparison at the loaded reference calibration with fixed compare modes, and uses a busy
' flag to block re-entry. MergeCalibrationArrays grows both sides' arrays to a common length
' before and after each such comparison.
Imports DevComponents.AdvTree
Imports App.State
Imports App.MenuLocalization
Imports BpGridLayout
Imports CalibrationGrid2

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>
    ''' Maps a node to the node with the same text path in another editor's tree. The path is split
    ''' on ";" and the search begins at segment 1, so segment 0 stands for the shared root under
    ''' Nodes(0). The path needs at least two segments, or index 1 is out of range.
    ''' </summary>
    Public Function FindGroupNode(ByVal objToFind As Node, ByVal indice_strumento As Integer) As Node
        Dim Ris_Fullpath As String
        Ris_Fullpath = objToFind.FullPath
        Dim impronta_array() As String
        impronta_array = Ris_Fullpath.Split(CChar(";"))

        Dim nodoPadre As Node
        nodoPadre = FindNodeByPath(ApplicationState.CalibrationEditors(indice_strumento).ElencoGruppiEOggettiTreeDEV.Nodes(0), impronta_array, 1)
        Return nodoPadre
    End Function

    ''' <summary>
    ''' Walks one level per segment and takes the first child whose text matches. Later siblings
    ''' with the same text are never tried, because the recursion's result, even Nothing, is
    ''' returned at once. Example: segments {root, A, B} with indice 1 match A, then B under A, and
    ''' return B.
    ''' </summary>
    Public Function FindNodeByPath(ByVal objToFind As Node, ByVal impronta_array() As String, ByVal indice As Integer) As Node
        For Each subNode As Node In objToFind.Nodes
            If subNode.Text = impronta_array(indice) Then
                If indice = UBound(impronta_array) Then
                    Return subNode
                Else
                    Return FindNodeByPath(subNode, impronta_array, indice + 1)
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Sub RecalculateCalibrationPair(ByVal indice_strumento As Integer, ByVal indice_strumento_di_riferimento As Integer)

        ' A negative reference index means there is nothing to pair.
        If indice_strumento_di_riferimento < 0 Then Exit Sub

        ' The busy flag stops a nested call from starting while a recalculation is running.
        If _calibrationBusy = True Then Exit Sub
        _calibrationBusy = True

        ' Without a loaded reference, the current comparison settings are used as they are.
        If ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationLoaded = False Then
            ' Nel caso non sia caricato, carico l'equivalente della lettura della maschera e quindi provvedo a paragonarlo ai fini di compilare la lista anche qui.
            ApplyCalibrationPair(indice_strumento, indice_strumento_di_riferimento)
        Else
            ' The five comparison settings are saved so that the temporary reference comparison
            ' can be undone once it finishes.
            Dim Reference_temp As Integer
            Dim CompareMode_Class_temp As Integer, CompareMode_ING_Possibile_temp As Boolean, CompareMode_NAME_Possibile_temp As Boolean, memberCompareMode_temp As Integer
            Reference_temp = ApplicationState.Calibrations(indice_strumento).finestra_confronto
            CompareMode_Class_temp = ApplicationState.Calibrations(indice_strumento).CompareMode_Class
            CompareMode_ING_Possibile_temp = ApplicationState.Calibrations(indice_strumento).CompareMode_ING_Possibile
            CompareMode_NAME_Possibile_temp = ApplicationState.Calibrations(indice_strumento).CompareMode_NAME_Possibile
            memberCompareMode_temp = ApplicationState.Calibrations(indice_strumento).memberCompareMode

            ' The comparison window is pointed at the reference calibration, and class and member
            ' mode are set to 1 with ING and NAME matching turned off.
            ApplicationState.Calibrations(indice_strumento).finestra_confronto = ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationIndex
            ApplicationState.Calibrations(indice_strumento).CompareMode_Class = 1
            ApplicationState.Calibrations(indice_strumento).CompareMode_ING_Possibile = False
            ApplicationState.Calibrations(indice_strumento).CompareMode_NAME_Possibile = False
            ApplicationState.Calibrations(indice_strumento).memberCompareMode = 1
            ' The arrays are merged before comparing, so an element index that is valid on one
            ' side is also valid on the other.
            MergeCalibrationArrays(indice_strumento)
            ApplyCalibrationPair(indice_strumento, indice_strumento_di_riferimento)

            ApplicationState.Calibrations(indice_strumento).finestra_confronto = Reference_temp
            ApplicationState.Calibrations(indice_strumento).CompareMode_Class = CompareMode_Class_temp
            ApplicationState.Calibrations(indice_strumento).CompareMode_ING_Possibile = CompareMode_ING_Possibile_temp
            ApplicationState.Calibrations(indice_strumento).CompareMode_NAME_Possibile = CompareMode_NAME_Possibile_temp
            ApplicationState.Calibrations(indice_strumento).memberCompareMode = memberCompareMode_temp

            ' Merges again against the restored comparison window, so these arrays are sized to
            ' match it as well.
            MergeCalibrationArrays(indice_strumento)
        End If
        _calibrationBusy = False
    End Sub

    Public Sub ApplyCalibrationPair(ByVal indice_strumento As Integer, ByVal indice_elemento As Integer)
        Dim finestraConfronto As Integer = ApplicationState.Calibrations(indice_strumento).finestra_confronto
        Dim indice_elemento_confronto As Integer
        Dim esitoConfronto As Boolean
        Dim indice_elemento_ritorno As Integer
        ' Does nothing when no comparison window is set (-1).
        If finestraConfronto > -1 Then
            ' The counterpart's index comes back through indice_elemento_confronto. A value of -1
            ' means no match, so the other side is then left unexpanded.
            esitoConfronto = CompareObject(indice_strumento, True, indice_elemento, indice_elemento_confronto)
            If indice_elemento_confronto > -1 Then
                CompareObject(finestraConfronto, True, indice_elemento_confronto, indice_elemento_ritorno)
                CalibrationGridModule.ExpandPlacesTree(finestraConfronto, indice_elemento_confronto)
            End If
            ' The own tree is expanded only when a comparison is active, but both displays are
            ' refreshed either way.
            If HasComparison(indice_strumento) Then CalibrationGridModule.ExpandPlacesTree(indice_strumento, indice_elemento)
            RefreshComparisonDisplay(finestraConfronto, False, True)
            RefreshComparisonDisplay(indice_strumento, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Releases the loaded reference: it is marked not ready, the index is reset to -1, and the
    ''' tree, menus and label are refreshed. Nothing happens when no reference is loaded.
    ''' </summary>
    Public Sub ClearReferenceCalibration(ByVal indice_strumento As Integer)
        Dim UniqueLinkWithNightDb As Boolean
        If ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationLoaded = True Then
            CalibrationCommands.SetSpin_Pronta(ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationIndex, UniqueLinkWithNightDb, False)
            ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationIndex = -1
            ApplicationState.Calibrations(indice_strumento).ReferenceCalibrationLoaded = False
            RefreshDeviceTree(indice_strumento)
            RefreshCalibrationMenus(False)
            MenuLocalizer.UpdateReferenceCalibrationLabel(indice_strumento)
        End If
    End Sub

    Public Sub MergeCalibrationArrays(ByVal indice_strumentoConr As Integer)
        ' The partner calibration is whichever one the comparison window points to.
        Dim indice_strumentoref As Integer = ApplicationState.Calibrations(indice_strumentoConr).finestra_confronto
        If indice_strumentoConr = -1 Or indice_strumentoref = -1 Then
            Exit Sub
        Else
            If ApplicationState.Calibrations(indice_strumentoConr) Is Nothing = True Or ApplicationState.Calibrations(indice_strumentoref) Is Nothing = True Then
                Exit Sub
            End If
        End If

        ' Both sides grow to the longer length, and Preserve keeps their existing elements.
        ' Example: lengths 5 and 8 both become 8 (upper bound 7). After the first ReDim the
        ' maximum is unchanged, so the second ReDim gets the same size.
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoConr).Calibration_0based_Array(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).Calibration_0based_Array.Length, ApplicationState.Calibrations(indice_strumentoref).Calibration_0based_Array.Length) - 1)
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoref).Calibration_0based_Array(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).Calibration_0based_Array.Length, ApplicationState.Calibrations(indice_strumentoref).Calibration_0based_Array.Length) - 1)
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoConr).GRUPPI_ARRAY(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).GRUPPI_ARRAY.Length, ApplicationState.Calibrations(indice_strumentoref).GRUPPI_ARRAY.Length) - 1)
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoref).GRUPPI_ARRAY(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).GRUPPI_ARRAY.Length, ApplicationState.Calibrations(indice_strumentoref).GRUPPI_ARRAY.Length) - 1)
        ' Initialization runs after both group arrays are resized, so it sees their new lengths.
        ApplicationState.Calibrations(indice_strumentoConr).InizializzaNomiGruppiSeNonInizializzati()
        ApplicationState.Calibrations(indice_strumentoref).InizializzaNomiGruppiSeNonInizializzati()

        ' The object arrays are resized the same way and then initialized on both sides.
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoConr).OGGETTI_ARRAY(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).OGGETTI_ARRAY.Length, ApplicationState.Calibrations(indice_strumentoref).OGGETTI_ARRAY.Length) - 1)
        ReDim Preserve ApplicationState.Calibrations(indice_strumentoref).OGGETTI_ARRAY(Math.Max(ApplicationState.Calibrations(indice_strumentoConr).OGGETTI_ARRAY.Length, ApplicationState.Calibrations(indice_strumentoref).OGGETTI_ARRAY.Length) - 1)
        ApplicationState.Calibrations(indice_strumentoConr).InizializzaOggettiSeNonInizializzati()
        ApplicationState.Calibrations(indice_strumentoref).InizializzaOggettiSeNonInizializzati()

    End Sub

End Module
End Namespace
