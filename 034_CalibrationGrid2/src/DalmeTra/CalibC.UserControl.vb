' Partial user control that drives a calibration tree: it gathers calibration values from the tree
' into the shared lists of CalibrationGridModule, re-reads a calibration from the device, and
' controls how tree nodes expand and collapse. The clone method fills GroupIds and SelectedKeys
' through the recursive collectors and then calls ComparisonModule.TransferCalibrationTable.
' Before that call it temporarily rewrites the comparison settings of this window and of its
' reference window in ApplicationState.Calibrations, and it puts them back afterwards. ReadItAgain
' checks the calibration's identity, opens the port, downloads the whole table and then loads the
' chart window, and it stops at the first step that fails. Three tree handlers share the beforeTV,
' clickTV and manualTV flags, so expand and collapse happen only through the click handler.
Imports DevComponents.AdvTree
Imports TalvaLor
Imports ECTBaseClassLibrary.Calibration
Imports GallaNor
Imports LandaVik.LorneNex
Imports App.Security
Imports App.State
Imports AppOptions
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationGrid2
Imports CalibrationMessaging
Imports CalibrationTreeView
Imports DeviceChecks

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

#Region "Property"

#End Region

#Region "Declarations"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Event-handler signature, so it can be wired to a menu or button. It fills the shared
    ''' GroupIds/SelectedKeys lists from the tree, then runs a table transfer between the reference
    ''' calibration and this window (myWindowIndex).
    ''' </summary>
    Public Sub CloneSelectedElementsDEVFROMREFERENCECALIBRATION(ByVal sender As System.Object, _
ByVal e As System.EventArgs)
        Dim scindex As Integer = myWindowIndex
        Dim refindex As Integer = ApplicationState.Calibrations(scindex).ReferenceCalibrationIndex
        ' A negative reference index means there is no reference window. The exit comes before the
        ' shared lists are cleared, so they keep whatever an earlier call left in them.
        If refindex < 0 Then Exit Sub

        ' The lists are cleared before the selection check, so a call with no selected node leaves
        ' them empty and transfers nothing.
        CalibrationGridModule.GroupIds.Clear()
        CalibrationGridModule.SelectedKeys.Clear()
        If (_selectedNode Is Nothing) Then Exit Sub
        Dim infobaseTMP As CalibrationTreeBuilder.NodeTag = _selectedNode.DataKey
        ' A selected directory node takes every valid leaf beneath it, whether selected or not.
        ' Any other selection walks the whole tree from its first root and takes only the selected
        ' leaves.
        If infobaseTMP.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_dir Then
            CollectAllCalibrationValues(scindex, _selectedNode)
        Else
            If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                CollectSelectedCalibrationValues(scindex, ElencoGruppiEOggettiTreeDEV.Nodes(0))
            End If
        End If
        ' The transfer runs only if at least one object id with a positive progr_id_obj was
        ' collected.
        If CalibrationGridModule.GroupIds.Count > 0 Then

            ' The current comparison settings of both windows are saved here, so the forced values
            ' below can be undone after the transfer.
            Dim finestra_confronto As Integer
            Dim compare_class As Integer
            Dim compare_ING As Boolean
            Dim compare_NAME As Boolean
            Dim compareMode As Integer
            finestra_confronto = ApplicationState.Calibrations(scindex).finestra_confronto
            compare_class = ApplicationState.Calibrations(scindex).CompareMode_Class
            compare_ING = ApplicationState.Calibrations(scindex).CompareMode_ING_Possibile
            compare_NAME = ApplicationState.Calibrations(scindex).CompareMode_NAME_Possibile
            compareMode = ApplicationState.Calibrations(scindex).memberCompareMode
            Dim ref_finestra_confronto As Integer = ApplicationState.Calibrations(refindex).finestra_confronto
            Dim ref_compare_class As Integer = ApplicationState.Calibrations(refindex).CompareMode_Class
            Dim ref_compare_ING As Boolean = ApplicationState.Calibrations(refindex).CompareMode_ING_Possibile
            Dim ref_compare_NAME As Boolean = ApplicationState.Calibrations(refindex).CompareMode_NAME_Possibile
            Dim ref_compareMode As Integer = ApplicationState.Calibrations(refindex).memberCompareMode

            ' The two windows are paired in both directions: this window's finestra_confronto gets
            ' the reference index (the same value as refindex), and the reference's
            ' finestra_confronto gets scindex.
            ApplicationState.Calibrations(scindex).finestra_confronto = ApplicationState.Calibrations(scindex).ReferenceCalibrationIndex
            ApplicationState.Calibrations(scindex).CompareMode_Class = 1
            ApplicationState.Calibrations(scindex).CompareMode_ING_Possibile = False
            ApplicationState.Calibrations(scindex).CompareMode_NAME_Possibile = False
            ApplicationState.Calibrations(scindex).memberCompareMode = 1
            'Reference calibration
            ApplicationState.Calibrations(refindex).finestra_confronto = scindex
            ApplicationState.Calibrations(refindex).CompareMode_Class = 1
            ApplicationState.Calibrations(refindex).CompareMode_ING_Possibile = False
            ApplicationState.Calibrations(refindex).CompareMode_NAME_Possibile = False
            ApplicationState.Calibrations(refindex).memberCompareMode = 1

            ComparisonModule.TransferCalibrationTable(ApplicationState.Calibrations(scindex).finestra_confronto, scindex)

            ' The settings of both this window and the reference window are restored.
            ApplicationState.Calibrations(scindex).finestra_confronto = finestra_confronto
            ApplicationState.Calibrations(scindex).CompareMode_Class = compare_class
            ApplicationState.Calibrations(scindex).CompareMode_ING_Possibile = compare_ING
            ApplicationState.Calibrations(scindex).CompareMode_NAME_Possibile = compare_NAME
            ApplicationState.Calibrations(scindex).memberCompareMode = compareMode
            ApplicationState.Calibrations(refindex).finestra_confronto = ref_finestra_confronto
            ApplicationState.Calibrations(refindex).CompareMode_Class = ref_compare_class
            ApplicationState.Calibrations(refindex).CompareMode_ING_Possibile = ref_compare_ING
            ApplicationState.Calibrations(refindex).CompareMode_NAME_Possibile = ref_compare_NAME
            ApplicationState.Calibrations(refindex).memberCompareMode = ref_compareMode


        End If

    End Sub
    ''' <summary>
    ''' Recursive walk that adds every type_filedat leaf with progr_id_obj &gt; 0, whether selected
    ''' or not. The id goes to GroupIds and the node's "cvalue" cell text goes to SelectedKeys, so
    ''' both lists stay parallel by position. Directories are descended into and all other node
    ''' kinds are skipped. An exception is only printed, so the lists keep the entries added before
    ''' it.
    ''' </summary>
    Private Sub CollectAllCalibrationValues(ByVal currwindex As Integer, ByVal parentnode As Node)
        Try
            For Each node As Node In parentnode.Nodes

                Dim infocurr As CalibrationTreeBuilder.NodeTag = node.DataKey
                If infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_filedat Then
                    Dim myid As Integer = infocurr.progr_id_obj
                    If myid > 0 Then
                        CalibrationGridModule.GroupIds.Add(myid)
                        CalibrationGridModule.SelectedKeys.Add(node.Cells("cvalue").Text)
                    End If
                ElseIf infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_dir Then
                    CollectAllCalibrationValues(currwindex, node)
                End If

            Next
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same walk as CollectAllCalibrationValues, but a leaf counts only if it is itself selected.
    ''' The selection state of its directory does not matter. Array nodes are also descended into,
    ''' but only while CalibrationGridModule.NodesVisible is true.
    ''' </summary>
    Private Sub CollectSelectedCalibrationValues(ByVal currwindex As Integer, ByVal parentnode As Node)
        Try
            For Each node As Node In parentnode.Nodes

                Dim infocurr As CalibrationTreeBuilder.NodeTag = node.DataKey
                If infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_filedat Then
                    If node.IsSelected Then
                        Dim myid As Integer = infocurr.progr_id_obj
                        If myid > 0 Then
                            CalibrationGridModule.GroupIds.Add(myid)
                            CalibrationGridModule.SelectedKeys.Add(node.Cells("cvalue").Text)
                        End If
                    End If
                ElseIf infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_dir Then
                    CollectSelectedCalibrationValues(currwindex, node)
                ElseIf infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_array And CalibrationGridModule.NodesVisible Then
                    CollectSelectedCalibrationValues(currwindex, node)
                End If

            Next
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the "cvalue" text of selected leaves with a positive id to the caller's list; it
    ''' never clears the list. Unlike the other collectors, it recurses into every child of every
    ''' kind. A selected leaf under an unselected or non-directory parent is therefore still found.
    ''' </summary>
    Private Sub CollectSelectedValueNames(ByVal currwindex As Integer, ByVal parentnode As Node, ByRef elencovariabiliselezionate As List(Of String))
        Try
            For Each node As Node In parentnode.Nodes
                If node.IsSelected Then
                    Dim infocurr As CalibrationTreeBuilder.NodeTag = node.DataKey

                    If infocurr.TypeOfCDE = CalibrationTreeBuilder.NodeKind.type_filedat Then
                        Dim myid As Integer = infocurr.progr_id_obj
                        If myid > 0 Then
                            elencovariabiliselezionate.Add(node.Cells("cvalue").Text)

                        End If
                    End If
                End If
                CollectSelectedValueNames(currwindex, node, elencovariabiliselezionate)
            Next
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the calibration identity matches, the port opens, the full table
    ''' downloads and LoadChartWindow succeeds. Any earlier failure returns False.
    ''' </summary>
    Public Function ReadItAgain() As Boolean
        ReadItAgain = False
        Dim indcz As Integer = myWindowIndex
        ' Guards the index against the bounds of ApplicationState.Calibrations before any array
        ' access.
        If indcz < 0 Or indcz > ApplicationState.Calibrations.Length - 1 Then Exit Function
        Dim completed_ris As Boolean = False

        ' The four category branches differ only in which loader fills calibinforeturn. A category
        ' that is none of these four leaves completed_ris False and takes the reset path below.
        If ApplicationState.Calibrations(indcz).default_Calibration_Category = SoftwareCategory.Classic Then
            Dim calibinforeturn As New List(Of CalibrationInfo)
            If CalibrationGridModule.LoadCategoryOneCalibrations( _
                                                                                      indcz, True, calibinforeturn) Then

                Dim nome_da_calib_identifier_env As String = ""
                Dim num_calib_identifier_tabella As String = ""
                Dim nome_da_calib_identifier_eng As String = ""
                Dim calibinfo As New CalibrationInfo

                ' The entry is looked up by ProgressiveMemoryMapCalibration1BasedIndex. For
                ' example, with a list holding indexes 1, 2 and 3 and a stored index of 2, the
                ' second entry is used. If the index is absent, data_ris is False.
                Dim data_ris As Boolean = FindCalibrationByIndex(calibinforeturn, ApplicationState.Calibrations(indcz).ProgressiveMemoryMapCalibration1BasedIndex, calibinfo)
                If data_ris Then
                    ' The name read from the ECU is split into three parts. Only the first part
                    ' has to equal NomeInCalibrazione for the identity check to pass.
                    IsolaPartiNomeTabella(calibinfo.ECURetrievedName, _
                        nome_da_calib_identifier_env, _
                        num_calib_identifier_tabella, nome_da_calib_identifier_eng)
                    If nome_da_calib_identifier_env = ApplicationState.Calibrations(indcz).NomeInCalibrazione Then
                        completed_ris = True
                    End If

                Else
                    completed_ris = False
                End If
            Else
                completed_ris = False
            End If
        ElseIf ApplicationState.Calibrations(indcz).default_Calibration_Category = SoftwareCategory.EasyFlash_EMP Then
            Dim calibinforeturn As New List(Of CalibrationInfo)
            If CalibrationGridModule.ReadCalibrationList( _
                                                                                      indcz, True, calibinforeturn) Then

                Dim nome_da_calib_identifier_env As String = ""
                Dim num_calib_identifier_tabella As String = ""
                Dim nome_da_calib_identifier_eng As String = ""
                Dim calibinfo As New CalibrationInfo

                Dim data_ris As Boolean = FindCalibrationByIndex(calibinforeturn, ApplicationState.Calibrations(indcz).ProgressiveMemoryMapCalibration1BasedIndex, calibinfo)
                If data_ris Then
                    IsolaPartiNomeTabella(calibinfo.ECURetrievedName, _
                        nome_da_calib_identifier_env, _
                        num_calib_identifier_tabella, nome_da_calib_identifier_eng)
                    If nome_da_calib_identifier_env = ApplicationState.Calibrations(indcz).NomeInCalibrazione Then
                        completed_ris = True
                    End If

                Else
                    completed_ris = False
                End If
            Else
                completed_ris = False
            End If
        ElseIf ApplicationState.Calibrations(indcz).default_Calibration_Category = SoftwareCategory.UDS Then
            Dim calibinforeturn As New List(Of CalibrationInfo)
            If CalibrationGridModule.LoadCategoryTwoCalibrations( _
                                                                                      indcz, True, calibinforeturn) Then

                Dim nome_da_calib_identifier_env As String = ""
                Dim num_calib_identifier_tabella As String = ""
                Dim nome_da_calib_identifier_eng As String = ""
                Dim calibinfo As New CalibrationInfo

                Dim data_ris As Boolean = FindCalibrationByIndex(calibinforeturn, ApplicationState.Calibrations(indcz).ProgressiveMemoryMapCalibration1BasedIndex, calibinfo)
                If data_ris Then
                    IsolaPartiNomeTabella(calibinfo.ECURetrievedName, _
                        nome_da_calib_identifier_env, _
                        num_calib_identifier_tabella, nome_da_calib_identifier_eng)
                    If nome_da_calib_identifier_env = ApplicationState.Calibrations(indcz).NomeInCalibrazione Then
                        completed_ris = True
                    End If

                Else
                    completed_ris = False
                End If
            Else
                completed_ris = False
            End If

        ElseIf ApplicationState.Calibrations(indcz).default_Calibration_Category = SoftwareCategory.SingleRead Then
            Dim calibinforeturn As New List(Of CalibrationInfo)
            If CalibrationGridModule.LoadCategoryFourCalibrations( _
                                                                                      indcz, True, calibinforeturn) Then

                Dim nome_da_calib_identifier_env As String = ""
                Dim num_calib_identifier_tabella As String = ""
                Dim nome_da_calib_identifier_eng As String = ""
                Dim calibinfo As New CalibrationInfo

                Dim data_ris As Boolean = FindCalibrationByIndex(calibinforeturn, ApplicationState.Calibrations(indcz).ProgressiveMemoryMapCalibration1BasedIndex, calibinfo)
                If data_ris Then
                    IsolaPartiNomeTabella(calibinfo.ECURetrievedName, _
                        nome_da_calib_identifier_env, _
                        num_calib_identifier_tabella, nome_da_calib_identifier_eng)
                    If nome_da_calib_identifier_env = ApplicationState.Calibrations(indcz).NomeInCalibrazione Then
                        completed_ris = True
                    End If

                Else
                    completed_ris = False
                End If
            Else
                completed_ris = False
            End If
        End If

        ' On any identity failure, an update is sent with code 1150, the view is reset, the array
        ' view is turned off, and the export targets and menus are refreshed.
        If completed_ris = False Then
            CalibrationBridge.SendCalibrationUpdate(indcz, False, 1150, 0, 0)
            CalibrationManager.ResetCalibrationView(indcz)
            CalibrationGridModule.SetArrayCalibrationView(indcz, False)
            CalibrationGridModule.RefreshExportTargets()
            ComparisonModule.RefreshCalibrationMenus(False)
            Return False
        End If

        Dim infoappalt As Boolean = False

        Dim portoOpen As Boolean = False
        ' The port is opened with the stored device name, index, opener field and absolute
        ' address. infoappalt is returned by reference and decides only whether the view reset
        ' runs.
        If Not AddressRangeChecker.ProvaAperturaPorto( _
            indcz, _
            ApplicationState.Calibrations(indcz).BasicCalibrationInfo.Devicename, _
            ApplicationState.Calibrations(indcz).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex, _
            ApplicationState.Calibrations(indcz).BasicCalibrationInfo.CalibrationOpenerFieldContent, _
            ApplicationState.Calibrations(indcz).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, infoappalt, False, portoOpen) Then
            ' When infoappalt comes back True, the UI reset is skipped. The method still returns
            ' False.
            If infoappalt Then
            Else
                CalibrationBridge.SendCalibrationUpdate(indcz, False, 1150, 0, 0)
                CalibrationManager.ResetCalibrationView(indcz)
                CalibrationGridModule.SetArrayCalibrationView(indcz, False)
                CalibrationGridModule.RefreshExportTargets()
                ComparisonModule.RefreshCalibrationMenus(False)
            End If
            Return False

        End If

        ' The flag is cleared before the download, so a failed or partial download leaves it
        ' False.
        ApplicationState.Calibrations(indcz).GiaLettaTutta = False
        ' Reads the inclusive byte range from 0 to num_bytes_tabella - 1, passing
        ' MaxDownloadBuffer. For example, a 4096-byte table reads bytes 0 to 4095.
        If CalibrationGridModule.DownloadCalibrationRange( _
                    indcz, _
                             0, _
                             ApplicationState.Calibrations(indcz).BasicCalibrationInfo.num_bytes_tabella - 1, _
                             ApplicationState.Calibrations(indcz).BasicCalibrationInfo.MaxDownloadBuffer) Then
            ApplicationState.Calibrations(indcz).GiaLettaTutta = True

            ' Objects are marked as read only after the whole range has downloaded.
            CalibrationGridModule.MarkAllObjectsRead(indcz)

            Return CalibrationCommands.LoadChartWindow(indcz)
        Else
            Return False
        End If



    End Function
    ''' <summary>
    ''' Linear search in which the first entry with a matching index wins. On a miss, OutELemFound
    ''' keeps whatever the caller passed in.
    ''' </summary>
    Private Function FindCalibrationByIndex(ByVal ArrCalibInfo As List(Of CalibrationInfo), ByVal progrid As Integer _
                                                  , ByRef OutELemFound As CalibrationInfo) As Boolean
        For Each Calinforeturn As CalibrationInfo In ArrCalibInfo
            If Calinforeturn.ProgressiveMemoryMapCalibration1BasedIndex = progrid Then
                OutELemFound = Calinforeturn
                Return True
            End If
        Next
        Dim emptyInfo As New CalibrationInfo
        emptyInfo.Initialize()
        Return False
    End Function
#End Region

#Region "Methods - Events"
    ''' <summary>
    ''' Whenever a before-expand or before-collapse event has fired without a preceding click, the
    ''' event was cancelled, so this handler toggles the node itself. It sets manualTV during the
    ''' toggle so the before-handlers let it through. Afterwards it re-arms the flags for the next
    ''' click.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
        If beforeTV AndAlso Not clickTV Then
            manualTV = True
            If e.Node.IsExpanded Then
                e.Node.Collapse()
            Else
                e.Node.Expand()
            End If
            manualTV = False
        ElseIf Not beforeTV AndAlso clickTV Then
        End If
        ' The flags are reset here, so the next before-event without manualTV is cancelled again.
        beforeTV = False
        clickTV = True
    End Sub
    ''' <summary>
    ''' Records that an expand attempt happened, then cancels it unless OnTreeNodeMouseClick is
    ''' performing the toggle.
    ''' </summary>
    Private Sub OnTreeBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        beforeTV = True
        clickTV = False

        If Not manualTV Then
            ' prevent expanding by mouse click
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnTreeBeforeExpand for collapse. Both handlers set the same flags that
    ''' OnTreeNodeMouseClick reads.
    ''' </summary>
    Private Sub clicTVBeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        beforeTV = True
        clickTV = False

        If Not manualTV Then

            ' prevent collapsing by mouse click
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' With a valid window index and a non-empty tree, it auto-resizes the columns when
    ''' ColumnsResizeMode is 1, redefines the columns of the expanded nodes and updates the group
    ''' box title. The navigation pane is resized even when the tree is empty.
    ''' </summary>
    Private Sub EsterniNameEngIng2(ByVal sender As Object, ByVal e As System.EventArgs)
        If myWindowIndex < 0 Then Exit Sub
        'Init Tree DEV
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            If CalibrationGridModule.ColumnsResizeMode = 1 Then
                AutoResizeTree(False)
            End If
            VerificaColonneNodi(ElencoGruppiEOggettiTreeDEV.Nodes(0))
            AggiornaTitoloGroupBoxGrandezze()
        End If

        CalibrationWindowManager.ResizeNavigationPane(myWindowIndex)

    End Sub
    ''' <summary>
    ''' Descends only through expanded nodes. A collapsed node's subtree is skipped entirely,
    ''' including any descendants that are themselves expanded.
    ''' </summary>
    Public Sub VerificaColonneNodi(ByVal parentnode As Node)
        For Each node As Node In parentnode.Nodes
            If node.Expanded Then
                RidefinisciParametriColonneDEV(node)
                VerificaColonneNodi(node)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Wired to NOME_LABEL.TextChanged, so the calibration tabs refresh every time the label text
    ''' changes.
    ''' </summary>
    Private Sub OnEditorShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles NOME_LABEL.TextChanged
        CalibrationGridModule.RefreshCalibrationTabs(myWindowIndex)
    End Sub
#End Region

End Class
End Namespace
