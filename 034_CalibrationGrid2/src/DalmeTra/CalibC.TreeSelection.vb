' Drives the calibration editor's group/object tree, its context menu, sort order and surrounding
' layout. A right-click fills the CalibrationGridModule's GroupIds and SelectedKeys from the
' clicked node, then builds a menu whose clone and export items depend on that selection and on
' whether a comparison window or reference calibration is present. Selection changes commit any
' pending array edit for the previously stored indice_oggetto before loading notes, relations and
' history for the new object, and finally store the new index for the next change. Sorting is
' persisted per window index and applied recursively to this tree and, when set, to the comparison
' window's tree.
Imports System.Data.OleDb
Imports DevComponents.AdvTree
Imports System.ComponentModel
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports System.Math
Imports Nevron.Presentation
Imports LandaVik
Imports ECTTabOrder

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Only the latest tree context menu is kept; each right-click disposes it before building a
    ''' fresh one.
    ''' </summary>
    Private _treeContextMenu As ContextMenuStrip

    ''' <summary>
    ''' Acts on right mouse button presses only; left clicks pass through to normal selection
    ''' handling.
    ''' </summary>
    Private Sub ShowTreeContextMenu(ByVal sender As Object, ByVal e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles ElencoGruppiEOggettiTreeDEV.NodeMouseDown
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub
        Dim myIndex As Integer = myWindowIndex
        ' The module-level selection collections are shared, so they are emptied here before the
        ' collect call refills them for this click; the menu items below appear only when GroupIds
        ' ends up non-empty.
        CalibrationGrid2.CalibrationGridModule.GroupIds.Clear()
        CalibrationGrid2.CalibrationGridModule.SelectedKeys.Clear()
        _selectedNode = e.Node

        ' A group node collects all values under the clicked node; any other kind collects the
        ' selected values starting from the tree's root node instead of the clicked one.
        If (CType(_selectedNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
            CollectAllCalibrationValues(myIndex, _selectedNode)
        Else
            If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                CollectSelectedCalibrationValues(myIndex, ElencoGruppiEOggettiTreeDEV.Nodes(0))
            End If
        End If

        Dim mContextStribMenucell As ContextMenuStrip
        ' Disposing the previous menu releases it together with the Click handlers attached to its
        ' items.
        If _treeContextMenu IsNot Nothing Then _treeContextMenu.Dispose()
        mContextStribMenucell = New ContextMenuStrip
        _treeContextMenu = mContextStribMenucell
        mContextStribMenucell.Items.Clear()
        ' A value above -1 is the index of a comparison window, used by the clone command; -1
        ' means none is open.
        Dim QUALE_WANTED As Integer = App.State.ApplicationState.Calibrations(myIndex).finestra_confronto
        If QUALE_WANTED > -1 Then


            If CalibrationGrid2.CalibrationGridModule.GroupIds.Count > 0 Then
                If (CType(e.Node.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
                    mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUCLONETREEEL", Nothing))
                Else
                    mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUCLONESELEL", Nothing))
                End If
                ' The handler is attached to the item just added, which is always the last one in
                ' the collection.
                AddHandler mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1).Click, AddressOf CloneSelectedOrGroupElementsDEV
            End If

        Else
            ' Without a comparison window, cloning is offered only when a reference calibration
            ' has been loaded; otherwise no clone item is added.
            If App.State.ApplicationState.Calibrations(myIndex).ReferenceCalibrationLoaded Then
                If CalibrationGrid2.CalibrationGridModule.GroupIds.Count > 0 Then
                    If (CType(e.Node.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
                        mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUCLONETREEELFROMREFERENCECALIBRATION", Nothing))
                    Else
                        mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUCLONESELELFROMREFERENCECALIBRATION", Nothing))
                    End If
                    AddHandler (mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1)).Click, AddressOf CloneSelectedElementsDEVFROMREFERENCECALIBRATION
                End If
            End If
        End If

        ' Export items are offered whether or not a comparison or reference exists, as long as the
        ' collect step found at least one group.
        If CalibrationGrid2.CalibrationGridModule.GroupIds.Count > 0 Then
            If (CType(e.Node.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
                mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUEXPORTTREEELTOECSX", Nothing))
            Else
                mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUEXPORTSELELTOECSX", Nothing))
            End If
            ' Both export items share ExportSelectedElementsDEV, so this Tag is what tells the
            ' ECSX item apart from the CDFX one.
            mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1).Tag = "|ECSX|"
            AddHandler mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1).Click, AddressOf ExportSelectedElementsDEV

            If (CType(e.Node.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
                mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUEXPORTTREEELTOCDFX", Nothing))
            Else
                mContextStribMenucell.Items.Add(App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "CMENUEXPORTSELELTOCDFX", Nothing))
            End If
            mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1).Tag = "|CDFX|"
            AddHandler mContextStribMenucell.Items(mContextStribMenucell.Items.Count - 1).Click, AddressOf ExportSelectedElementsDEV
        End If


        ' The menu is shown only if at least one item was added, so an empty selection produces no
        ' popup.
        If mContextStribMenucell.Items.Count > 0 Then
            mContextStribMenucell.Show(CType(sender, Control), e.X, e.Y)
        End If

    End Sub

    Private Sub OnTreeSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElencoGruppiEOggettiTreeDEV.SelectionChanged
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
    End Sub

    Sub ClearHistory()
        HistoryGrid.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Fills the history grid from the history slot at myIndexHistory, which the selection code
    ''' passes as the object index.
    ''' </summary>
    Private Sub LoadHistory(ByVal index As Integer, ByVal myIndexHistory As Integer)
        ClearHistory()

        ' Out-of-range slots leave the grid empty: with 5 history slots, index 5 gives 5 < 6 and
        ' exits here.
        If App.State.ApplicationState.Calibrations(index).historys.Length < myIndexHistory + 1 Then Exit Sub
        If App.State.ApplicationState.Calibrations(index).historys(myIndexHistory) Is Nothing Then Exit Sub

        For i As Integer = 0 To App.State.ApplicationState.Calibrations(index).historys(myIndexHistory).HistoryEntries.Count - 1
            Dim the_CalibrationHistoryEntryClass As GallaNor.CalibrationHistoryEntryClass
            the_CalibrationHistoryEntryClass = App.State.ApplicationState.Calibrations(index).historys(myIndexHistory).HistoryEntries(i)
            Dim RowIndex As Integer = HistoryGrid.Rows.Add(1)

            ' The row header colour is picked from the entry's colour table at the index its
            ' current state maps to.
            HistoryGrid.Rows(RowIndex).HeaderCell.Style.BackColor = the_CalibrationHistoryEntryClass.CalibrationStatecolors(the_CalibrationHistoryEntryClass.GetStateIndex())

            HistoryGrid.Rows(RowIndex).Cells("Entry_STATE").Value = the_CalibrationHistoryEntryClass.R_STATE
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSWP").Value = the_CalibrationHistoryEntryClass.R_CSWP
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSPR").Value = the_CalibrationHistoryEntryClass.R_CSPR
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSTV").Value = the_CalibrationHistoryEntryClass.R_CSTV
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSTO").Value = the_CalibrationHistoryEntryClass.R_CSTO
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSPI").Value = the_CalibrationHistoryEntryClass.R_CSPI
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSDI").Value = the_CalibrationHistoryEntryClass.R_CSDI
            HistoryGrid.Rows(RowIndex).Cells("Entry_CSUS").Value = the_CalibrationHistoryEntryClass.R_CSUS
            HistoryGrid.Rows(RowIndex).Cells("Entry_REMARK").Value = the_CalibrationHistoryEntryClass.R_REMARK

            ' The "s" format gives the sortable yyyy-MM-ddTHH:mm:ss form, so the date column
            ' orders correctly as text.
            HistoryGrid.Rows(RowIndex).Cells("Entry_DATE").Value = the_CalibrationHistoryEntryClass.R_ENTRYDATE.ToString("s")


        Next
    End Sub


    ''' <summary>
    ''' Reacts to a new tree selection by updating the path title, the array view, the editor's
    ''' notes and history, and the stored current object index.
    ''' </summary>
    Sub ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
        Dim myIndex As Integer = myWindowIndex

        ' The title is refreshed before the highlighting check, so it still follows the selection
        ' while differences are being highlighted.
        AggiornaTitoloGroupBoxGrandezze()

        If Sto_Evidenziando_Differenze Then Exit Sub

        ' With no selected node or no tag, the array view is switched off and nothing else
        ' changes.
        If ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
            CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(myIndex, False)
            Exit Sub
        End If

        If ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey Is Nothing Then
            CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(myIndex, False)
            Exit Sub
        End If

        ' Group and grouping nodes reset the editor's map tree to a bare root labelled with the
        ' node text; only group nodes carry notes, and the history grid is emptied.
        If (CType(ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind <> CalibrationTreeView.CalibrationTreeBuilder.NodeKind.OGGETTO) Then
            CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(myIndex, False)

            App.State.ApplicationState.CalibrationEditors(myIndex).RootNode.Nodes.Clear()
            App.State.ApplicationState.CalibrationEditors(myIndex).RootNode.Text = ElencoGruppiEOggettiTreeDEV.SelectedNode.Text
            App.State.ApplicationState.CalibrationEditors(myIndex).AlberoMappa.Refresh()

            If (CType(ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO) Then
                App.State.ApplicationState.CalibrationEditors(myIndex).Notes.Text = App.State.ApplicationState.Calibrations(myIndex).GRUPPI_ARRAY((CType(ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).GroupIndex)).Notes
            Else
                App.State.ApplicationState.CalibrationEditors(myIndex).Notes.Text = ""
            End If
            ClearHistory()
            Exit Sub
        End If

        Dim ExistingObject As Integer = App.State.ApplicationState.Calibrations(myIndex).indice_oggetto
        ' Before switching, the array edit for the object stored last time is confirmed; an index
        ' of 0 is treated as no previous object.
        If ExistingObject > 0 Then CalibrationGrid2.CalibrationGridModule.ConfirmArrayEdit(My.Forms.MainForm, myIndex, ExistingObject)
        Dim newObject As Integer = (CType(ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).ObjectIndex)
        ' An object tag with index 0 stops here, leaving relations, notes, history and the stored
        ' index untouched.
        If newObject = 0 Then Exit Sub

        CalibrationGrid2.CalibrationGridModule.PopulateRelationsTree(myIndex, newObject)
        App.State.ApplicationState.CalibrationEditors(myIndex).Notes.Text = (CType(App.State.ApplicationState.Calibrations(myIndex).OGGETTI_ARRAY(newObject), GallaNor.OggettoDescrittoreClass)).Notes

        LoadHistory(myIndex, newObject)

        ' For every tipo value the effect is the same: if the vector flag is set, the array view
        ' is switched off and export targets are refreshed.
        Select Case (CType(App.State.ApplicationState.Calibrations(myIndex).OGGETTI_ARRAY(newObject), GallaNor.OggettoDescrittoreClass)).tipo
            Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30
                If CalibrationGrid2.CalibrationGridModule.IsVectorFlagSet(myIndex) Then
                    CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(myIndex, False)
                    CalibrationGrid2.CalibrationGridModule.RefreshExportTargets()
                End If

            Case Else
                If CalibrationGrid2.CalibrationGridModule.IsVectorFlagSet(myIndex) Then
                    CalibrationGrid2.CalibrationGridModule.SetArrayCalibrationView(myIndex, False)
                    CalibrationGrid2.CalibrationGridModule.RefreshExportTargets()
                End If
        End Select

        ' The grid module is notified only while the second panel is visible; if a value edit or
        ' array load is pending, the method exits here and the stored object index below is not
        ' updated.
        If Not App.State.ApplicationState.CalibrationEditors(myIndex).MainSplitContainer1.Panel2Collapsed Then
            If Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso Then Exit Sub
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(myIndex, False, True)

            FocusHelpers.FocusUtilities.TryFocusAdvTree(ElencoGruppiEOggettiTreeDEV)
        End If

        Dim myNode As DevComponents.AdvTree.Node
        myNode = ElencoGruppiEOggettiTreeDEV.SelectedNode

        ' Storing newObject as indice_oggetto makes the next selection change confirm this
        ' object's array edit first.
        If (CType(myNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.OGGETTO) Then
            Dim mIndice As Integer = CType(myNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag).ObjectIndex
            App.State.ApplicationState.Calibrations(myIndex).indice_oggetto = newObject
        End If

    End Sub

    ''' <summary>
    ''' Shows the selected node's path without its root as bracketed segments, trimmed to fit the
    ''' label.
    ''' </summary>
    Sub AggiornaTitoloGroupBoxGrandezze()
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            If Not ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
                ' The path is split on ";"; a single segment means the root itself is selected,
                ' which shows no title.
                Dim Gg() As String = Split(ElencoGruppiEOggettiTreeDEV.SelectedNode.FullPath, ";")
                If Gg.Length = 1 Then
                    GRANDEZZE.Text = ""
                Else
                    ' Copies every segment but the first: "Root;Engine;Idle" becomes
                    ' "[Engine][Idle]".
                    Dim ReDimmedGgwithoutRoot(UBound(Gg) - 1) As String
                    System.Array.ConstrainedCopy(Gg, 1, ReDimmedGgwithoutRoot, 0, Gg.Length - 1)
                    Dim GgAsString As String = "[" & Join(ReDimmedGgwithoutRoot, "][") & "]"
                    Using G As Graphics = Me.CreateGraphics
                    ' Drops one trailing character at a time until the measured text fits the
                    ' label width minus 10 pixels, stopping at one character so the loop always
                    ' ends.
                    While CShort(LandaVik.StringModule.DimensionestringaGenerico(G, GgAsString, GRANDEZZE.Font).Width) > (GRANDEZZE.Width - 10)
                        If GgAsString.Length = 1 Then Exit While
                        GgAsString = GgAsString.Substring(0, GgAsString.Length - 1)
                    End While
                    End Using
                    GRANDEZZE.Text = GgAsString
                End If
            Else
                GRANDEZZE.Text = ""
            End If
        Else
            GRANDEZZE.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Handles a column sort: saves the sort direction and column for this window, then reapplies
    ''' column ordering through the tree.
    ''' </summary>
    Public Sub Treenodecellsorted(ByVal sender As Object, ByVal e As DevComponents.AdvTree.SortEventArgs)
        If Not App.State.ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        ' _isLoaded blocks re-entry while this sort is running, so sort events raised by the
        ' recursive ordering below return at once.
        If _isLoaded Then Exit Sub
        _isLoaded = True

        Dim columnHeader As DevComponents.AdvTree.ColumnHeader = e.ColumnHeader
        Dim myIndex As Integer = myWindowIndex

        Try
            CalibrationGrid2.CalibrationGridModule.SortMode = columnHeader.SortDirection
            ' Settings are stored under keys suffixed with the window index, so each editor window
            ' keeps its own sort; a failure to save is only logged and sorting still proceeds.
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CurrentDeviceId, "Editor", "SortMode" & CStr(myIndex).Trim, CStr(CType(CalibrationGrid2.CalibrationGridModule.SortMode, Integer)))

            CalibrationGrid2.CalibrationGridModule.SortedColumn = columnHeader.DisplayIndex
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CurrentDeviceId, "Editor", "SortedColumn" & CStr(myIndex).Trim, CStr(CalibrationGrid2.CalibrationGridModule.SortedColumn))
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        ' Ordering starts at the first top-level node, which the rest of this code treats as the
        ' root.
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            Ordinamentoricorsivo(ElencoGruppiEOggettiTreeDEV.Nodes(0))
        End If


        ' The comparison window's tree is reordered with the same settings so both trees stay
        ' aligned.
        If App.State.ApplicationState.Calibrations(myWindowIndex).finestra_confronto > -1 Then
            If App.State.ApplicationState.CalibrationEditors(App.State.ApplicationState.Calibrations(myWindowIndex).finestra_confronto).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                Ordinamentoricorsivo(App.State.ApplicationState.CalibrationEditors(App.State.ApplicationState.Calibrations(myWindowIndex).finestra_confronto).ElencoGruppiEOggettiTreeDEV.Nodes(0))
            End If
        End If

        _isLoaded = False
    End Sub

    ''' <summary>
    ''' Walks the tree from parentnode, sorting the columns of expanded nodes and descending into
    ''' container nodes.
    ''' </summary>
    Public Sub Ordinamentoricorsivo(ByVal parentnode As DevComponents.AdvTree.Node)
        ' Collapsed nodes are not sorted themselves, but their container children are still
        ' visited.
        If parentnode.Expanded Then
            OrdinaColonne(parentnode)
        End If
        Dim nextNode As DevComponents.AdvTree.Node
        For Each nextNode In parentnode.Nodes
            Dim nodeTag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = CType(nextNode.DataKey, CalibrationTreeView.CalibrationTreeBuilder.NodeTag)
            ' VB's And binds tighter than Or: group nodes are always descended into, grouping
            ' nodes only while NodesVisible is true, and object nodes never.
            If nodeTag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GRUPPO Or nodeTag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.RAGGRUPPAMENTO And CalibrationGrid2.CalibrationGridModule.NodesVisible Then
                Ordinamentoricorsivo(nextNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Expanding the navigation pane re-sizes the tree to fit it.
    ''' </summary>
    Private Sub OnNavigationPaneExpandedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs) Handles MainNavigationPane.ExpandedChanged
        If MainNavigationPane.Expanded Then
            Dim myIndex As Integer = myWindowIndex
            App.State.ApplicationState.CalibrationEditors(myIndex).AutoResizeTree(False)
        End If
        ' The splitter follows the pane width plus a 5-pixel gap whether the pane was expanded or
        ' collapsed.
        MainSplitContainer1.SplitterDistance = MainNavigationPane.Width + 5
    End Sub

    ''' <summary>
    ''' Re-sizes the navigation pane, then, while it is expanded and the main form is not minimized,
    ''' saves the splitter position as a percentage of the container width.
    ''' </summary>
    Friend Sub OnMainSplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs)

        App.Security.CalibrationWindowManager.ResizeNavigationPane(myWindowIndex)
        If MainNavigationPane.Expanded Then
            If My.Forms.MainForm.WindowState <> FormWindowState.Minimized Then
                Dim f As System.Windows.Forms.SplitContainer = CType(sender, System.Windows.Forms.SplitContainer)

                ' For example distance 300 in width 1200 gives 25; CInt rounds halves to even, so
                ' 37.5 becomes 38.
                Dim myresult As Integer = CInt(f.SplitterDistance / f.Width * 100)
                ' A result over 100 is replaced by 50 before it is saved.
                If myresult > 100 Then
                    myresult = 50
                End If
                App.Data.StartupModule.GpSettings.SetGeneralSetting("MainSplitContainer_SplitterPercentage", New LandaVik.AppLevelECTSetting(myresult))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Searches child controls depth-first and returns the first focused one as
    ''' "Name|width,height", or "" if none in the subtree has focus.
    ''' </summary>
    Function ShowFocusedControl(ByVal BaseControl As Control) As String
        Dim localcontrol As Control
        For Each localcontrol In BaseControl.Controls
            If localcontrol.Focused Then
                Return localcontrol.Name & "|" & CStr(localcontrol.Width) & "," & CStr(localcontrol.Height)
            Else
                Dim mText As String = ShowFocusedControl(localcontrol)
                If mText <> "" Then Return mText
            End If
        Next
        Return ""
    End Function

End Class
End Namespace
