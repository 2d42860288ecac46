' Serves the calibration editors, each one indexed by e into the shared Calibrations,
' CalibrationEditors and StartupModule.ContentArray arrays. A snapshot of the default values is
' taken by LoadMemoMatrix and written back into the displayed values by CommitObjectIndexChange.
' ResetMemoMatrix clears the validity flag, so nothing is restored until LoadMemoMatrix runs
' again. LoadCalibrationInfo fills BasicCalibrationInfo and the 1-based description array from the
' MemoryMap table of a device DataSet. The recursive helpers search or prune the AdvTree by the
' NodeTag kept in each node's DataKey, and the tab helpers build and show the editor's tab title.
Option Strict Off
Option Explicit On

Imports ECTDbClassLibrary
Imports System.IO
Imports LandaVik.StringModule
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports App.State
Imports App.Data
Imports App.Security
Imports BpGridLayout
Imports DeviceSettings
Imports CalibrationTreeView.CalibrationTreeBuilder


Namespace CalibrationGrid2
Partial Module CalibrationGridModule


    ''' <summary>
    ''' Shrinks the snapshot to a single cell and clears its validity flag, so
    ''' CommitObjectIndexChange will restore nothing for editor e.
    ''' </summary>
    Sub ResetMemoMatrix(ByVal e As Integer)

        ReDim CalibrationEditors(e).MemoDatiPrimaDellaConferma(0, 0)
        CalibrationEditors(e).MemoDatiPrimaDellaConfermaValidi = False

    End Sub
    Sub LoadMemoMatrix(ByVal e As Integer)

        ' The size comes from entries 2 and 3 of UBound_vettore_default, the same bounds the j and
        ' i loops below use.
        ReDim CalibrationEditors(e).MemoDatiPrimaDellaConferma(StartupModule.ContentArray.UBound_vettore_default(2), StartupModule.ContentArray.UBound_vettore_default(3))

        For j As Integer = 0 To StartupModule.ContentArray.UBound_vettore_default(2)
            For i As Integer = 0 To StartupModule.ContentArray.UBound_vettore_default(3)
                ' Cell (0,0) is never copied and keeps its default after the ReDim;
                ' CommitObjectIndexChange also skips it.
                If j > 0 Or i > 0 Then
                    CalibrationEditors(e).MemoDatiPrimaDellaConferma(j, i) = StartupModule.ContentArray.Vettore_default(e, j, i)
                End If
            Next i
        Next j

        ' The flag is set only after the whole copy, and it is the gate that
        ' CommitObjectIndexChange checks.
        CalibrationEditors(e).MemoDatiPrimaDellaConfermaValidi = True

    End Sub
    ''' <summary>
    ''' Runs only when the object index is nonzero and a valid snapshot exists. It saves the grid
    ''' selection, records the index and sets selchange_proibito, which stays set on return. It then
    ''' writes the snapshot back over the object's Bp2Count by Bp1Count range and finally calls
    ''' Apply_SettaggioBP for that index.
    ''' </summary>
    Sub CommitObjectIndexChange(ByVal e As Integer)

        Dim indice As Integer = Calibrations(e).indice_oggetto

        If indice = 0 Then Exit Sub

        If CalibrationEditors(e).MemoDatiPrimaDellaConfermaValidi Then

            CalibrationCommands.SaveGridSelection(e)

            Calibrations(e).MEMO_indice_oggetto_modificato = indice

            Calibrations(e).selchange_proibito = True

            ' The two branches differ only in which tipo values start both loops at 1. For
            ' example, tipo 60 with tipondim 1, Bp2Count 3 and Bp1Count 4 restores j 1..3 and i
            ' 1..4, which is 12 cells. Any other tipo restores j 0..3 and i 0..4 minus (0,0),
            ' which is 19 cells.
            If CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).tipondim = 1 Then

                Dim v_shift As Integer, h_shift As Integer

                Select Case CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).tipo
                    Case 60, 61, 72, 74
                        v_shift = 1 : h_shift = 1
                    Case Else
                        v_shift = 0 : h_shift = 0
                End Select

                ' Assumes Bp2Count and Bp1Count stay within the bounds the snapshot was sized with
                ' in LoadMemoMatrix.
                For j As Integer = h_shift To CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).Bp2Count
                    For i As Integer = v_shift To CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).Bp1Count
                        If j > 0 Or i > 0 Then
                            ' A displayed cell is assigned only when its value differs from the
                            ' snapshot.
                            If StartupModule.ContentArray.Vettore_visualizzato(e, j, i) <> CalibrationEditors(e).MemoDatiPrimaDellaConferma(j, i) Then StartupModule.ContentArray.Vettore_visualizzato(e, j, i) = CalibrationEditors(e).MemoDatiPrimaDellaConferma(j, i)
                        End If
                    Next i
                Next j

            Else

                Dim v_shift As Integer, h_shift As Integer

                Select Case CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).tipo
                    Case 73, 75
                        v_shift = 1 : h_shift = 1
                    Case Else
                        v_shift = 0 : h_shift = 0
                End Select

                For j As Integer = h_shift To CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).Bp2Count
                    For i As Integer = v_shift To CType(Calibrations(e).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).Bp1Count
                        If j > 0 Or i > 0 Then
                            If StartupModule.ContentArray.Vettore_visualizzato(e, j, i) <> CalibrationEditors(e).MemoDatiPrimaDellaConferma(j, i) Then StartupModule.ContentArray.Vettore_visualizzato(e, j, i) = CalibrationEditors(e).MemoDatiPrimaDellaConferma(j, i)
                        End If
                    Next i
                Next j

            End If

            CalibrationCommands.Apply_SettaggioBP(e, indice, True, False)

        End If

    End Sub
    ''' <summary>
    ''' Reads the device's encryption flags and loads its settings into dstp, then fills
    ''' BasicCalibrationInfo. The MemoryMap rows are filtered into dr_array, and page size and pause
    ''' flag come from the editable rows. The per-record fields come from the row at the selected
    ''' 1-based index, and the description array gets one entry per editable row.
    ''' </summary>
    Public Sub LoadCalibrationInfo(ByVal e As Integer, ByRef dstp As DataSet)

        Dim calibratorCodeword As Boolean = False
        Dim encryptedCodeword As Boolean = False

        'aggiorno le info prendendole direttamente dal record di MemoryMap relativo alla calibrazione aperta

        Calibrations(e).CalibJalvaNoObj.GetDevice_IsEncrypted(Calibrations(e).Device_selezionato_fullPathDeviceName, calibratorCodeword, encryptedCodeword)

        Dim MAIN_DBName As String = ""

        ' Whatever MAIN_DBName holds after this call becomes Devicename and the key for DevIDVAR
        ' below.
        DeviceSettingsLoader.LoadDeviceSettings(e, dstp, calibratorCodeword, MAIN_DBName, Calibrations(e).Device_selezionato_fullPathDeviceName)

        Calibrations(e).BasicCalibrationInfo.Devicename = MAIN_DBName
        Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = calibratorCodeword
        Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = encryptedCodeword


        Dim Page0_mapping_FieldContent As String = Calibrations(e).ECTCommObj.GetMapSwitchFieldContent(dstp)


        Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = Page0_mapping_FieldContent
        Calibrations(e).BasicCalibrationInfo.ElfOriented = Calibrations(e).ECTCommObj.DevIDVAR(MAIN_DBName).ElfOriented

        Dim MemMapTab As DataTable = dstp.Tables("MemoryMap")
        Dim dr_array As DataRow()
        ' An empty array, so dr_array.Length is 0 and every loop below is skipped if the call adds
        ' no rows.
        ReDim dr_array(-1)
        Dim CalibCount As New CalibrationTypeCount

        Calibrations(e).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(dstp.Tables("MemoryMap"), Calibrations(e).Requested_Calibration_Category, Calibrations(e).descriptorCustomCalibrationExtensionWithStartingDot, dr_array, CalibCount)

        If CalibCount.EditableCalibrationCount > 0 Then

            Dim flag_pausa_tt_trovata As Boolean
            ' Each editable row overwrites the page size and the pause flag, so the last editable
            ' row wins. With three rows where rows 1 and 3 are editable, row 3's values remain.
            For calibrationIndex As Integer = 1 To dr_array.Length

                If Convert.ToBoolean(dr_array(calibrationIndex - 1).Item("EditableCalibration")) = False Then
                    Continue For
                End If

                Calibrations(e).BasicCalibrationInfo.DD_PageSize = PageSizeFromOpenedDatabase(dr_array(calibrationIndex - 1), "", flag_pausa_tt_trovata)
                Calibrations(e).BasicCalibrationInfo.PausaFlag = flag_pausa_tt_trovata

            Next


        End If


        'ora però vado a leggere ProgressiveMemoryMapCalibration1BasedIndex, il parametro MaxDownloadBuffer ed il flag ReadOnly dal singolo record selezionato

        Dim dr As DataRow

        ' The index counts all rows in dr_array, editable or not, and must lie between 1 and
        ' dr_array.Length. Otherwise the byte delay, MaxDownloadBuffer and ReadOnlyFlag keep
        ' whatever values they already had.
        If dr_array.Length >= Calibrations(e).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex And Calibrations(e).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex > 0 Then
            dr = dr_array(Calibrations(e).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex - 1)

            Calibrations(e).BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(ByteUpdateDelayFromOpenedDatabase(dr, ""))
            Calibrations(e).BasicCalibrationInfo.MaxDownloadBuffer = CInt(dr.Item("MaxDownloadBuffer"))

            ' The ReadOnly column is optional, and when it is absent the calibration is treated as
            ' writable.
            If dr.Table.Columns.Contains("ReadOnly") Then
                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = CBool(dr.Item("ReadOnly"))
            Else
                Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag = False
            End If

        End If

        ' elIdx counts only the editable rows, giving them 1-based slots, and slot 0 is left
        ' unused.
        Dim elIdx As Integer = 0

        For edt_type_All_of_this_calibration As Integer = 1 To dr_array.Length

            If Convert.ToBoolean(dr_array(edt_type_All_of_this_calibration - 1).Item("EditableCalibration")) = False Then Continue For

            elIdx += 1

            ' Grows the array to elIdx+2 elements. For example, with length 1 and elIdx 1, ReDim
            ' (2) gives length 3, so elIdx 2 fits without another resize.
            If Calibrations(e).CategoryAndExtCalibration1BasedArray.Length <= elIdx Then
                ReDim Preserve Calibrations(e).CategoryAndExtCalibration1BasedArray(elIdx + 1)
            End If
            ' Str puts a leading space before positive numbers, which Trim removes, so
            ' LanguageIndex 2 gives the column name "DescL2". When that column is missing, the
            ' slot gets an empty string.
            If dstp.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(LanguageIndex))) Then
                Calibrations(e).CategoryAndExtCalibration1BasedArray(elIdx) = StringaNonNull(dr_array(edt_type_All_of_this_calibration - 1), "DescL" & Trim(Str(LanguageIndex)))
            Else
                Calibrations(e).CategoryAndExtCalibration1BasedArray(elIdx) = ""
            End If
        Next


        Calibrations(e).BasicCalibrationInfo.Devicename = MAIN_DBName
        Calibrations(e).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = calibratorCodeword
        Calibrations(e).BasicCalibrationInfo.CalibrationOpenerFieldContent = Page0_mapping_FieldContent
        Calibrations(e).BasicCalibrationInfo.ElfOriented = Calibrations(e).ECTCommObj.DevIDVAR(MAIN_DBName).ElfOriented

    End Sub

    ''' <summary>
    ''' Returns the unit in brackets with a leading space, so "ms" gives " [ms]". An empty unit
    ''' returns an empty string, so callers can append the result unconditionally.
    ''' </summary>
    Function FormatUnitSuffix(ByVal obj As OggettoDescrittoreClassFromDatabase) As String

        If CType(obj, OggettoDescrittoreClass).Unita = "" Then
            Return ""
        End If

        Return " [" & CType(obj, OggettoDescrittoreClass).Unita & "]"

    End Function

    ''' <summary>
    ''' If any direct child is CalibResultOk, the node is visible and none of its children are
    ''' pruned. Otherwise each child is pruned recursively and removed when it ends up invisible.
    ''' The node then counts as visible only if some children survive, so a node whose only
    ''' descendant groups are empty is itself removed by its parent.
    ''' </summary>
    Sub PruneNodes(ByVal e As Integer, ByVal m As DevComponents.AdvTree.Node, ByRef isVisible As Boolean)

        isVisible = False

        For Each elNode As DevComponents.AdvTree.Node In m.Nodes

            ' Every child must carry a NodeTag in DataKey, because the Kind read has no Nothing
            ' check.
            Dim p_ind As NodeTag = CType(elNode.DataKey, NodeTag)

            If p_ind.Kind = NodeKind.CalibResultOk Then
                isVisible = True
                Exit For
            End If

        Next

        Dim trovato As Boolean
        Dim childVisible As Boolean

        If Not isVisible Then

            Do

                trovato = False

                For Each elNode As DevComponents.AdvTree.Node In m.Nodes

                    PruneNodes(e, elNode, childVisible)

                    If Not childVisible Then

                        ' Removing a node changes the collection being enumerated, so the For Each
                        ' stops and the Do loop restarts the scan until a full pass removes
                        ' nothing.
                        elNode.Remove()
                        trovato = True
                        Exit For

                    End If

                Next

            Loop While trovato

            isVisible = m.Nodes.Count > 0

        End If

    End Sub

    ''' <summary>
    ''' Searches depth-first and checks each node before its children, so a matching ancestor is
    ''' returned ahead of any matching descendant. Returns Nothing when no node has that Code.
    ''' </summary>
    Public Function FindNodeByCode(ByVal SurrogateParentNode As DevComponents.AdvTree.Node, ByVal sel_elem As Integer) As DevComponents.AdvTree.Node


        For Each elnode As DevComponents.AdvTree.Node In SurrogateParentNode.Nodes 'find_the_object_for_all_subnodes

            If CType(elnode.DataKey, NodeTag).Code = sel_elem Then Return elnode

            If (elnode.Nodes.Count > 0) Then

                Dim rtv As DevComponents.AdvTree.Node = FindNodeByCode(elnode, sel_elem)

                If Not rtv Is Nothing Then Return rtv

            End If

        Next 'find_the_object_for_all_subnodes

        Return Nothing

    End Function

    ''' <summary>
    ''' Only nodes whose Code lies between 1 and 99999 are treated as groups and compared, ignoring
    ''' case, through GRUPPI_ARRAY(Code).ID_Db. The search descends only into non-matching group
    ''' nodes, so a subtree under a node with Code 0 or 100000 or more is never visited.
    ''' </summary>
    Public Function FindNodeByGroupId(ByVal e As Integer, ByVal SurrogateGrandFather As DevComponents.AdvTree.Node, ByVal ID_Db As String) As DevComponents.AdvTree.Node


        For Each elParent As DevComponents.AdvTree.Node In SurrogateGrandFather.Nodes 'find_the_object_for_all_subnodes

            If Not elParent.DataKey Is Nothing Then

                With CType(elParent.DataKey, NodeTag)

                    If .Code > 0 Then

                        If .Code < 100000 Then

                            If Calibrations(e).GRUPPI_ARRAY(.Code).ID_Db.ToUpper = ID_Db.ToUpper Then
                                Return elParent
                            Else
                                If elParent.Nodes.Count > 0 Then

                                    Dim rtv As DevComponents.AdvTree.Node = FindNodeByGroupId(e, elParent, ID_Db)
                                    If Not rtv Is Nothing Then Return rtv

                                End If
                            End If

                        End If

                    End If

                End With

            Else

                Continue For

            End If

        Next 'find_the_object_for_all_subnodes

        Return Nothing

    End Function

    ''' <summary>
    ''' Matches Code only on CalibResultOk nodes and never looks beneath them. Nodes of any other
    ''' kind are searched recursively, and nodes without a DataKey are skipped.
    ''' </summary>
    Public Function FindLeafNodeByCode(ByVal e As Integer, ByVal SurrogateParentNode As DevComponents.AdvTree.Node, ByVal Parziale As Integer) As DevComponents.AdvTree.Node

        For Each elnode As DevComponents.AdvTree.Node In SurrogateParentNode.Nodes 'find_the_object_for_all_subnodes


            If Not elnode.DataKey Is Nothing Then

                With CType(elnode.DataKey, NodeTag)

                    If .Kind = NodeKind.CalibResultOk Then

                        If .Code = Parziale Then Return elnode

                    Else

                        If (elnode.Nodes.Count > 0) Then

                            Dim rtv As DevComponents.AdvTree.Node = FindLeafNodeByCode(e, elnode, Parziale)
                            If Not rtv Is Nothing Then Return rtv

                        End If

                    End If

                End With

            Else

                Continue For

            End If

        Next 'find_the_object_for_all_subnodes

        Return Nothing

    End Function


    ''' <summary>
    ''' Appends the CalibResultPartial children in preorder and recurses only through partial nodes,
    ''' so a partial node below a non-partial one is not collected. The list must already exist.
    ''' </summary>
    Public Sub CercaNodiParzialiDiscendenti(ByVal FathersNode As DevComponents.AdvTree.Node, ByRef ActiveBranchList As List(Of DevComponents.AdvTree.Node))

        For Each el_node As DevComponents.AdvTree.Node In FathersNode.Nodes
            With CType(el_node.DataKey, NodeTag)

                If .Kind = NodeKind.CalibResultPartial Then

                    ActiveBranchList.Add(el_node)
                    If el_node.Nodes.Count > 0 Then CercaNodiParzialiDiscendenti(el_node, ActiveBranchList)

                End If

            End With
        Next

    End Sub

    ''' <summary>
    ''' Returns True as soon as one non-empty ID in groupList exactly matches a group in
    ''' GRUPPI_ARRAY(1..num_gruppi) that is visible. Unlike FindNodeByGroupId, this comparison is
    ''' case-sensitive.
    ''' </summary>
    Public Function HasVisibleGroup(ByVal e As Integer, ByVal popd_object As OggettoDescrittoreClassFromDatabase) As Boolean


        With CType(popd_object, OggettoDescrittoreClass)

            For i_gl As Integer = 0 To UBound(.groupList) 'test scorrimento di ogni ID_Db in .groupList

                Select Case .groupList(i_gl)

                    Case Nothing, ""

                    Case Else

                        For indice_array_gruppi As Integer = 1 To Calibrations(e).num_gruppi
                            If Calibrations(e).GRUPPI_ARRAY(indice_array_gruppi).ID_Db = .groupList(i_gl) Then
                                If Calibrations(e).GRUPPI_ARRAY(indice_array_gruppi).GroupISVisible Then Return True 'se VERO il gruppo è visibile e quindi anche l'oggetto...
                            End If
                        Next

                End Select

            Next
        End With
        Return False 'se FALSO TUTTI i gruppi non sono visibili quindi neanche l'oggetto

    End Function

    ''' <summary>
    ''' The emptiness checks use PULISCI_STRINGA, but the raw values go into the title. For example,
    ''' "C:\x\cal.hex" with name "Test" gives "cal.hex (Test)", while a name with no file gives "
    ''' (Test)".
    ''' </summary>
    Function BuildCalibrationTabTitle(ByVal e As Integer) As String

        Dim finename As String = ""

        If Not PULISCI_STRINGA(Calibrations(e).file_tabella, False, False).Trim = "" Then

            finename = Path.GetFileName(Calibrations(e).file_tabella)

        End If


        If Not PULISCI_STRINGA(Calibrations(e).NomeInCalibrazione, False, False).Trim = "" Then

            finename = finename & " ("

            finename = finename & Calibrations(e).NomeInCalibrazione

            finename = finename & ")"

        End If

        Return finename

    End Function

    ''' <summary>
    ''' Acts only in LayoutMode 1, updating tab 0 when the editor sits in tab page 0 and tab 1
    ''' otherwise. An illegal name or date shows image 0 with blank text. Any exception is passed to
    ''' SuperDebugPrint and the method still returns normally.
    ''' </summary>
    Public Sub RefreshCalibrationTabs(ByVal e As Integer)

        If CalibrationWindowManager.LayoutMode = 1 Then

            Try

                If CalibrationEditors(e).Parent.Equals(My.Forms.MainForm.CalibTab.TabPages(0)) Then

                    If Calibrations(e).IllegalNameAndDateField Then

                        My.Forms.MainForm.CalibTab.TabPages(0).ImageIndex = 0 'puntino rosso
                        My.Forms.MainForm.CalibTab.TabPages(0).Text = ""

                    Else

                        My.Forms.MainForm.CalibTab.TabPages(0).ImageIndex = -1
                        My.Forms.MainForm.CalibTab.TabPages(0).Text = BuildCalibrationTabTitle(e)

                    End If

                Else

                    If Calibrations(e).IllegalNameAndDateField Then

                        My.Forms.MainForm.CalibTab.TabPages(1).ImageIndex = 0 'puntino rosso
                        My.Forms.MainForm.CalibTab.TabPages(1).Text = ""

                    Else

                        My.Forms.MainForm.CalibTab.TabPages(1).ImageIndex = -1
                        My.Forms.MainForm.CalibTab.TabPages(1).Text = BuildCalibrationTabTitle(e)

                    End If

                End If

            Catch ex As Exception

                SuperDebugPrint(ex.Message)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Only each "[" is replaced by "[[]", so it matches literally in a LIKE pattern; for example,
    ''' "a[1]" becomes "a[[]1]".
    ''' </summary>
    Public Function EscapeLikePattern(InputText As String) As String

        EscapeLikePattern = InputText.Replace("[", "[[]")

    End Function

    ''' <summary>
    ''' Returns "..." for any non-empty string, including one made only of spaces.
    ''' </summary>
    Public Function EllipsisIfNotEmpty(ByVal objListString As String) As String
        If objListString = "" Then Return "" Else Return "..."
    End Function
End Module
End Namespace
