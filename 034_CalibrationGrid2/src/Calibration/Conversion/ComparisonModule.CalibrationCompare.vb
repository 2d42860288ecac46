' Decides, for the calibration windows held in ApplicationState.Calibrations, whether objects,
' groups and whole calibrations match those of the window each is paired with through
' finestra_confronto, and drives the member comparison mode that governs that matching.
' CompareObject is the per-object entry point: it dispatches on the object's tipo to matching
' helpers and caches the outcome on the object descriptor, and CompareGroups builds on it for the
' objects of one group. CycleCompareMode moves memberCompareMode in step on a window and its
' partner, refreshes both displays and calls RecalculateWithReference. That routine temporarily
' swaps the comparison settings to the reference calibration and restores them afterwards. All
' routines address calibrations by integer buffer index and read or write the shared state
' directly.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports DevComponents.DotNetBar.Controls

Imports GallaNor
Imports TalvaLor
Imports VallaLin
Imports TorriRix
Imports ECTDbClassLibrary
Imports IxneLor
Imports System.Data.SqlClient
Imports ECTTabOrder
Imports DevComponents.DotNetBar
Imports System.Runtime.InteropServices
Imports App.State

Namespace Calibration.Conversion
Partial Module ComparisonModule

#Region "OTTIMIZZAZIONE DELLA PROGRAMMAZIONE"
    ''' <summary>
    ''' Verifica se la finestra in funzione è in modalità "membro a membro"
    ''' </summary>
    ''' <param name="kBUF"></param>
    ''' <returns></returns>
    Public Function IsCompareModeNotOne(ByVal kBUF As Integer) As Boolean

        ' True for every memberCompareMode other than 1, so CompareObject picks FindMatchingField
        ' only when the mode is exactly 1; modes 0, 3 or 6, for example, all return True.
        Return Not ApplicationState.Calibrations(kBUF).memberCompareMode = 1

    End Function
    ''' <summary>
    ''' restituisce la possibilità di confrontare l'oggetto puntatore da esaminare
    ''' </summary>
    ''' <param name="kBUF"></param>
    ''' <param name="memberPointerForzed"></param>
    ''' <param name="indiceExam_memberpointer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareObject(ByVal kBUF As Integer, ByVal memberPointerForzed As Boolean, ByVal indiceExam_memberpointer As Integer, ByRef indiceOggComp As Integer) As Boolean

        ' Defaults to a match: every early exit below, and any tipo the Select does not list,
        ' reports True.
        CompareObject = True

        ' -1 means no counterpart was found; CompareGroups ignores this value, but it also decides
        ' below whether the result gets cached.
        indiceOggComp = -1
        ' Without a paired comparison window, or with member comparison switched off (mode 0),
        ' there is nothing to compare against, so the object counts as matching.
        If ApplicationState.Calibrations(kBUF).finestra_confronto <= -1 Then Exit Function

        If ApplicationState.Calibrations(kBUF).memberCompareMode = 0 Then
            Exit Function
        End If

        ' Negative indices and missing descriptors fall through with True and -1, and nothing is
        ' cached for them.
        If indiceExam_memberpointer >= 0 Then
            If Not ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY Is Nothing Then
                If Not ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer) Is Nothing Then
                    ' Reuses a previously cached outcome unless the caller forces a fresh
                    ' evaluation with memberPointerForzed; the cached counterpart index is handed
                    ' back through indiceOggComp as well.
                    If CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_Stabile And Not memberPointerForzed Then
                        indiceOggComp = CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_indice_oggetto_finestra_confronto
                        CompareObject = CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_Uguale
                        Exit Function
                    End If

                    ' indiceOggComp is passed along to the helpers, and only a value above -1
                    ' afterwards makes the outcome cacheable.
                    Select Case CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).tipo
                        ' Types 50, 51 and 52 report a match without looking for a counterpart, so
                        ' indiceOggComp stays -1 and they are evaluated again on every call.
                        Case 50
                            CompareObject = True
                        Case 51, 52
                            CompareObject = True
                        ' For these types the search depends on the mode: memberCompareMode 1 uses
                        ' FindMatchingField, any other non-zero mode uses CompareObjectValues.
                        Case 1 To 9, 60 To 65, 67, 68, 72 To 75
                            If Not IsCompareModeNotOne(kBUF) Then
                                CompareObject = FindMatchingField(kBUF, indiceExam_memberpointer, indiceOggComp)
                            Else
                                CompareObject = CompareObjectValues(kBUF, indiceExam_memberpointer, indiceOggComp)
                            End If
                        ' Types 12 to 20 and 22 to 30 go through FindMatchingObjectIndex whatever
                        ' the mode.
                        Case 12 To 20, 22 To 30
                            CompareObject = FindMatchingObjectIndex(kBUF, indiceExam_memberpointer, indiceOggComp)
                        ' Any other tipo, such as 10, 21 or 66, keeps the default True.
                        Case Else

                    End Select

                    ' Caches the outcome only when a counterpart was found; Compare_Stabile then
                    ' makes later non-forced calls return Compare_Uguale and the stored
                    ' counterpart index straight away.
                    If indiceOggComp > -1 Then
                        CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_Stabile = True
                        CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_Uguale = CompareObject
                        CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(indiceExam_memberpointer), OggettoDescrittoreClass).Compare_indice_oggetto_finestra_confronto = indiceOggComp
                    Else
                        ''C'è un ramo in cui compare_uguale non viene impostato
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Controlla che la similitudine del gruppo memberPointer sia possibile
    ''' </summary>
    ''' <param name="kBUF"></param>
    ''' <param name="kGr"></param>
    ''' <returns></returns>
    Public Function CompareGroups(ByVal kBUF As Integer, ByVal kGr As Integer) As Boolean

        ' Receives the counterpart index from CompareObject, which this routine does not need.
        Dim int_Dummy As Integer

        ' As in CompareObject, a group counts as matching when there is no comparison window or
        ' member comparison is off.
        CompareGroups = True

        If ApplicationState.Calibrations(kBUF).finestra_confronto <= -1 Then Exit Function
        If ApplicationState.Calibrations(kBUF).memberCompareMode = 0 Then Exit Function
        Dim kIndexFIN As Integer = ApplicationState.Calibrations(kBUF).finestra_confronto

        ' Looks up the group in the comparison window that corresponds to kGr; with no such group
        ' the groups cannot match.
        Dim kGrOrCk As Integer = FindGroupIndex(kGr, kBUF, kIndexFIN)
        If kGrOrCk = -1 Then
            CompareGroups = False
            Exit Function
        End If

        ' A group with more objects than its counterpart cannot be matched; fewer or equal go on
        ' to the per-object check, so 5 against 7 continues while 8 against 7 fails.
        If ApplicationState.Calibrations(kBUF).GRUPPI_ARRAY(kGr).numero_oggetti > ApplicationState.Calibrations(kIndexFIN).GRUPPI_ARRAY(kGrOrCk).numero_oggetti Then
            CompareGroups = False
            Exit Function

        Else
            ' Scans the objects from index 1 and checks only those whose groupNList places them in
            ' group kGr; the first one that fails makes the group fail, and each checked object
            ' may get its outcome cached by CompareObject.
            For ii As Integer = 1 To ApplicationState.Calibrations(kBUF).num_oggetti
                If ApplicationState.Calibrations(kBUF).GroupArrayINTContiene(CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(ii), OggettoDescrittoreClass).groupNList, kBUF, kGr) Then
                    If Not CompareObject(kBUF, False, ii, int_Dummy) Then
                        CompareGroups = False
                        Exit Function
                    End If
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' True when both calibrations carry the same ElfOriented flag, whether both set or both clear.
    ''' </summary>
    Public Function HaveSameElfOrientation(ByVal kBUF As Integer, ByVal kBUF_CONFRONTO As Integer) As Boolean
        Return ApplicationState.Calibrations(kBUF).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(kBUF_CONFRONTO).BasicCalibrationInfo.ElfOriented
    End Function

    ''' <summary>
    ''' Reports ElfOriented only for calibrations whose descriptorType is 1; any other descriptor
    ''' type gives False even when the flag is set.
    ''' </summary>
    Public Function IsElfOriented(ByVal kBUF As Integer) As Boolean
        If ApplicationState.Calibrations(kBUF).descriptorType = 1 Then
            If ApplicationState.Calibrations(kBUF).BasicCalibrationInfo.ElfOriented Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks whether two loaded calibrations share the same object layout position by position,
    ''' returning False at the first difference. It also grows the object array of kBUF_confronto to
    ''' at least the count of kBUF, which changes that calibration's num_oggetti.
    ''' </summary>
    Public Function CompareCalibrations(ByVal kBUF As Integer, ByVal kBUF_confronto As Integer) As Boolean
        Dim i As Integer
        Dim ii As Integer

        CompareCalibrations = False

        ' Either calibration not yet loaded means they cannot be compared.
        If Not CBool(ApplicationState.Calibrations(kBUF).CalibrazioneCaricata) Or Not CBool(ApplicationState.Calibrations(kBUF_confronto).CalibrazioneCaricata) Then Exit Function

        ' The count of kBUF drives the comparison; objects that kBUF_confronto has beyond that
        ' count are not examined.
        Dim num_oggetti_confronto As Integer = ApplicationState.Calibrations(kBUF).num_oggetti

        If ApplicationState.Calibrations(kBUF_confronto).num_oggetti < num_oggetti_confronto Then
            ' Pads kBUF_confronto with fresh descriptors so the loop below can index every
            ' position of kBUF; 10 objects against 8 adds entries 9 and 10 and sets num_oggetti to
            ' 10.
            For i = ApplicationState.Calibrations(kBUF_confronto).num_oggetti + 1 To num_oggetti_confronto
                ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i) = New OggettoDescrittoreClassFromDatabase
            Next
            ApplicationState.Calibrations(kBUF_confronto).num_oggetti = num_oggetti_confronto

        End If

        For i = 1 To num_oggetti_confronto

            ' A tipo of 0 in either calibration ends the scan with success, so positions after it
            ' are ignored.
            If CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipo = 0 Or CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipo = 0 Then Exit For

            ' Type and start byte must agree for every examined object, type 51 included.
            If CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipo <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipo Or
               CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).byte_inizio.QByte <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).byte_inizio.QByte Then Exit Function

            ' Type 51 objects are matched on type and start byte alone; all others must also agree
            ' on length, shape and sign attributes and on the description in the current language,
            ' compared trimmed and case-insensitively.
            If CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipo <> 51 Then
                If CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).lunghezza_in_bytes.QByte <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).lunghezza_in_bytes.QByte Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipondim <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipondim Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipoBP <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).tipoBP Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).Equispaziato <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).Equispaziato Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).Signed <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).Signed Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).ThreeD_type <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).ThreeD_type Or
                   CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).BytesSingolaVar <> CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).BytesSingolaVar Or
                   UCase(Trim(CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1))) <> UCase(Trim(CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i), OggettoDescrittoreClass).DescrizioneOggetto(ApplicationState.LanguageIndex + 1))) Then Exit Function

                ' The four row variable names must match as well, again trimmed and
                ' case-insensitive.
                For ii = 1 To 4
                    If UCase(Trim(CType(ApplicationState.Calibrations(kBUF).OGGETTI_ARRAY(i).riga(ii), RigaClass).VarName)) <> UCase(Trim(CType(ApplicationState.Calibrations(kBUF_confronto).OGGETTI_ARRAY(i).riga(ii), RigaClass).VarName)) Then Exit Function
                Next
            End If
        Next

        ' Reached when every examined position agreed or a tipo 0 stopped the scan.
        Return True

    End Function

    ''' <summary>
    ''' Da chiamare in seguito alla modifica della Reference Calibration
    ''' </summary>
    ''' <param name="idBUF"></param>
    ''' <remarks></remarks>
    Public Sub CycleCompareMode(Optional ByVal idBUF As Integer = -1)

        ' Index of the window whose mode gets changed; stays -1 when no window qualifies.
        Dim kUSE As Integer = -1

        ' Picks the first of the four calibration slots that is not a reference calibration, is
        ' loaded, has TabelType 0 or 1 and is paired with a comparison window.
        For i As Integer = 0 To 3
            If Not ApplicationState.Calibrations(i).ReferenceCalibrationType Then
                If ApplicationState.Calibrations(i).CalibrazioneCaricata Then
                    If ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                        If Not ApplicationState.Calibrations(i).finestra_confronto < 0 Then
                            kUSE = i
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        ' With no such window there is no pair to switch, so neither modes nor displays change.
        If kUSE = -1 Then Exit Sub

        Dim kIndexFinestraConfronto As Integer = ApplicationState.Calibrations(kUSE).finestra_confronto

        ' Without an explicit value the mode steps through a cycle, written to the window and its
        ' partner together so they stay in step. With CompareMode_Class 2 the order is 0, 4, 3, 6,
        ' 5, 0; otherwise it is 0, 2, 1, 0 when CompareMode_ING_Possibile holds and 0, 1, 0 when
        ' not. Modes outside 0 to 6 are left as they are.
        If idBUF = -1 Then
            If ApplicationState.Calibrations(kUSE).memberCompareMode = 4 Then
                ApplicationState.Calibrations(kUSE).memberCompareMode = 3
                ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 3

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 3 Then
                ' Mode 6 is entered only when both calibrations have unique object identifiers;
                ' otherwise the cycle drops from 3 straight back to 0.
                If AreObjectIdentifiersUnique(kUSE) And AreObjectIdentifiersUnique(kIndexFinestraConfronto) Then
                    ApplicationState.Calibrations(kUSE).memberCompareMode = 6
                    ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 6
                Else
                    ApplicationState.Calibrations(kUSE).memberCompareMode = 0
                    ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 0
                End If

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 6 Then
                ApplicationState.Calibrations(kUSE).memberCompareMode = 5
                ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 5

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 5 Then
                ApplicationState.Calibrations(kUSE).memberCompareMode = 0
                ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 0

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 2 Then 'in possibile da not possibile a non abilitata
                ApplicationState.Calibrations(kUSE).memberCompareMode = 1
                ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 1

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 1 Then 'da non abilitata a priorita oggetto da inviare
                ApplicationState.Calibrations(kUSE).memberCompareMode = 0                  '/ripristino ExpGrid()
                ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 0

            ElseIf ApplicationState.Calibrations(kUSE).memberCompareMode = 0 Then 'da priorita oggetto da inviare/ripristino Expgrid()
                If ApplicationState.Calibrations(kUSE).CompareMode_Class = 2 Then
                    ApplicationState.Calibrations(kUSE).memberCompareMode = 4
                    ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 4
                Else
                    If ApplicationState.Calibrations(kUSE).CompareMode_ING_Possibile Then
                        ApplicationState.Calibrations(kUSE).memberCompareMode = 2
                        ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 2
                    Else
                        ApplicationState.Calibrations(kUSE).memberCompareMode = 1
                        ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = 1
                    End If
                End If
            End If

        Else
            ' An explicit argument is taken as the new mode of both windows as given.
            ApplicationState.Calibrations(kUSE).memberCompareMode = idBUF
            ApplicationState.Calibrations(kIndexFinestraConfronto).memberCompareMode = idBUF

        End If

        ' Both displays are redrawn after the mode change, then the reference recalculation runs
        ' for the selected window and the compare toolbar is refreshed last.
        RefreshComparisonDisplay(kUSE, True, False)
        RefreshComparisonDisplay(kIndexFinestraConfronto, True, False)

        RecalculateWithReference(kUSE, True)

        RefreshCompareToolbar()

    End Sub

    ''' <summary>
    ''' Redraws kBUF as compared against its reference calibration, then puts back its own
    ''' comparison settings.
    ''' </summary>
    Public Sub RecalculateWithReference(ByVal kBUF As Integer, ByVal Abilita As Boolean)

        If ApplicationState.Calibrations(kBUF).ReferenceCalibrationLoaded Then

            '' salva
            Dim kIndexFINSAVE As Integer = ApplicationState.Calibrations(kBUF).finestra_confronto
            ' Saves the five comparison settings about to be overwritten, so they can be restored
            ' exactly afterwards.
            Dim kCompClassSAVE As Integer = ApplicationState.Calibrations(kBUF).CompareMode_Class
            Dim kcheckINGCompSAVE As Boolean = ApplicationState.Calibrations(kBUF).CompareMode_ING_Possibile
            Dim kcheckNAMECompSAVE As Boolean = ApplicationState.Calibrations(kBUF).CompareMode_NAME_Possibile
            Dim kcheckMEMBCompSAVE As Integer = ApplicationState.Calibrations(kBUF).memberCompareMode

            '' setta confronto forzato
            ApplicationState.Calibrations(kBUF).finestra_confronto = ApplicationState.Calibrations(kBUF).ReferenceCalibrationIndex
            ' Points the comparison at the reference calibration with class 1 and both ING and
            ' NAME matching disabled.
            ApplicationState.Calibrations(kBUF).CompareMode_Class = 1    '' il confronto lo devo fare con la testa base
            ApplicationState.Calibrations(kBUF).CompareMode_ING_Possibile = False
            ApplicationState.Calibrations(kBUF).CompareMode_NAME_Possibile = False
            ' Mode 1 makes CompareObject use FindMatchingField for the field-like types during
            ' this forced pass.
            ApplicationState.Calibrations(kBUF).memberCompareMode = 1

            ' Merging and redrawing must happen while the forced settings are in place, so the
            ' display reflects the comparison with the reference.
            Call MergeCalibrationArrays(kBUF)

            RefreshComparisonDisplay(kBUF, Abilita, False)

            '' rispristina confronto
            ApplicationState.Calibrations(kBUF).finestra_confronto = kIndexFINSAVE
            ApplicationState.Calibrations(kBUF).CompareMode_Class = kCompClassSAVE
            ApplicationState.Calibrations(kBUF).CompareMode_ING_Possibile = kcheckINGCompSAVE
            ApplicationState.Calibrations(kBUF).CompareMode_NAME_Possibile = kcheckNAMECompSAVE
            ApplicationState.Calibrations(kBUF).memberCompareMode = kcheckMEMBCompSAVE

            ' Runs the merge again with the restored settings, so later work on kBUF uses a merge
            ' made for its own comparison window rather than the forced one.
            Call MergeCalibrationArrays(kBUF)

        End If

    End Sub

#End Region

End Module
End Namespace
