' Searches the calibration tree for variables, by index or by text, and handles several editor
' events of the calibration window. Both search entry points pick a starting group from the
' current selection. They then call a recursive scanner group by group, moving to the next
' sibling, climbing to ancestors or wrapping back to the first top-level group, until a match is
' selected or the visit counters show the tree was covered. The scanners select the hit and store
' the position after it in the group's NodeTag, which the next search reads, so repeated searches
' step through successive matches. The other handlers set search and menu visibility, zoom and the
' 3D chart split, and save layout choices through StartupModule.DeviceXmlStore, mostly keyed by
' myWindowIndex into ApplicationState.
Imports LandaVik.LorneNex
Imports TorriRix.AgentConst
Imports DevComponents.AdvTree
Imports BRISATIXDbClassLibrary.JalvaNo
Imports GallaNor
Imports App.State
Imports App.Data
Imports CalibrationTreeView.CalibrationTreeBuilder
Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Selects the next visible variable whose indicevariabile equals indice, searching forward
    ''' from the current selection and wrapping round; the selection is unchanged when no visible
    ''' variable matches. Top-level groups are the children of the root Nodes(0), so a root with no
    ''' children ends the search at once.
    ''' </summary>
    Public Sub RicercaVariabilePerIndice(ByVal indice As Integer)
        If indice < 0 Or ElencoGruppiEOggettiTreeDEV.Nodes.Count = 0 Then Exit Sub
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count = 0 Then Exit Sub
        If ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Count = 0 Then Exit Sub

#Region "ricerco il gruppo selezionato"
        Dim startnode As Node
        Dim startparentindex As Integer = 0
        Dim startindex As Integer = 0
        If Not ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
            With ElencoGruppiEOggettiTreeDEV.SelectedNode
                ' A selected variable makes the search resume in its parent group just after it:
                ' for a variable at child position 2 of a group that is its parent's third child,
                ' startparentindex becomes 2 and startindex 3, so the selected variable itself is
                ' not found again.
                If CType(.DataKey, NodeTag).tiponodo = NodeKind.variabile Then
                    startnode = .Parent

                    ' startparentindex is the group's position among its siblings, used later to
                    ' step on to the next sibling group.
                    Dim cc As Node = startnode.Parent
                    For i As Integer = 0 To cc.Nodes.Count - 1
                        If cc.Nodes.Item(i).Equals(startnode) Then
                            startparentindex = i
                            Exit For
                        End If
                    Next

                    For j As Integer = 0 To startnode.Nodes.Count - 1
                        If startnode.Nodes.Item(j).Equals(ElencoGruppiEOggettiTreeDEV.SelectedNode) Then
                            startindex = j + 1
                            Exit For
                        End If
                    Next
                Else
                    ' A selected group or channel below the root resumes from the index its tag
                    ' recorded after its last hit, which the scanners set to the hit's position
                    ' plus one. The root (level 0) has no parent to step through, so the scan
                    ' begins at the first top-level group instead.
                    If .Level > 0 Then

                        startnode = ElencoGruppiEOggettiTreeDEV.SelectedNode


                        Dim cc As Node = startnode.Parent
                        For i As Integer = 0 To cc.Nodes.Count - 1
                            If cc.Nodes.Item(i).Equals(startnode) Then
                                startparentindex = i
                                Exit For
                            End If
                        Next

                        startindex = CType(.DataKey, NodeTag).ultimavariabilericercata
                    Else
                        startnode = ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes(0)
                        startparentindex = 0
                        startindex = 0
                    End If
                End If
            End With
        Else
            ' With no selection the scan starts at the first top-level group.
            startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
            startparentindex = 0
            startindex = 0
        End If
#End Region
        Dim livello As Integer = startnode.Level
        Dim variabiliScansionate As Integer = 0
        ' Holds the visit count seen the last time the scan came back to the first group; starting
        ' at -1 means the first return never equals it.
        Dim scansionatiAlGiro As Integer = -1
        ' The scanner takes variabiliScansionate ByRef, so each failed pass leaves the running
        ' visit total there, and the code below picks the next group to scan.
        Do While Not RicercaRicorsivaPerIndice(indice, startnode, startindex, variabiliScansionate)
            ' This counter stops the scan when nothing matches. Once more visible variables have
            ' been visited than the tree holds, the whole tree has been covered and the selection
            ' is left unchanged.
            If variabiliScansionate > ApplicationState.Calibrations(myWindowIndex).numero_variabili_in_albero Then
                Exit Sub
            End If

            ' Move to the next sibling of the group just scanned, starting at its first child.
            If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                startparentindex = startparentindex + 1
                startnode = startnode.Parent.Nodes(startparentindex)
                startindex = 0
            Else
                ' Past the last top-level group (level 1) the scan wraps round to the first
                ' top-level group.
                If startnode.Level = 1 Then
                    startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
                    startparentindex = 0
                    startindex = 0
                Else
                    If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                        'start from first node of next group
                        startparentindex = startparentindex + 1
                        startnode = startnode.Parent.Nodes(startparentindex)
                        startindex = 0
                    Else
                        ' For a deeper group that is the last child, climb: the parent becomes
                        ' startnode, its position among its siblings is found, and if a later
                        ' sibling exists the scan moves there. The climb stops once the
                        ' grandparent is the root, so it never rises above the top-level groups.
                        Do While startparentindex = startnode.Parent.Nodes.Count - 1
                            startnode = startnode.Parent
                            Dim cc As Node = startnode.Parent
                            For i As Integer = 0 To cc.Nodes.Count - 1
                                If cc.Nodes.Item(i).Equals(startnode) Then
                                    startparentindex = i
                                    Exit For
                                End If
                            Next
                            If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                                startparentindex = startparentindex + 1
                                startnode = startnode.Parent.Nodes(startparentindex)
                                startindex = 0
                            End If
                            If cc.Level = 0 Then Exit Do
                        Loop
                    End If

                    ' If the position is still the last one under its parent after climbing, there
                    ' is nowhere further to go and the scan wraps to the first top-level group.
                    If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                        startindex = 0
                    Else
                        startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
                        startparentindex = 0
                        startindex = 0
                    End If
                End If
            End If
            ' A full pass from the first group that visits no visible variable also ends the scan.
            If startnode.Equals(ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)) AndAlso startindex = 0 Then
                ' Example: the first return to the first group records 5 visits; if the next
                ' return still shows 5, that lap visited no visible variable and the search stops.
                If variabiliScansionate = scansionatiAlGiro Then Exit Sub
                scansionatiAlGiro = variabiliScansionate
            End If
            If variabiliScansionate > ApplicationState.Calibrations(myWindowIndex).numero_variabili_in_albero Then
                Exit Sub
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Selects the next visible variable with a name, description, value or unit cell that matches
    ''' basericerca, using the same start point, group stepping and stopping rules as
    ''' RicercaVariabilePerIndice. An empty search text does nothing.
    ''' </summary>
    Public Sub RicercaVariabilePerNome(ByVal basericerca As String)
        If basericerca = "" Or ElencoGruppiEOggettiTreeDEV.Nodes.Count = 0 Then Exit Sub
        If ElencoGruppiEOggettiTreeDEV.Nodes.Count = 0 Then Exit Sub
        If ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Count = 0 Then Exit Sub

        ' The text is trimmed and uppercased, and the scanner uppercases each cell, so matching
        ' ignores case. It goes through EscapeLikePattern because it becomes the right-hand side
        ' of the Like operator, where characters such as * ? # and [ have pattern meaning.
        Dim RicercaUpperCase As String = CalibrationGrid2.CalibrationGridModule.EscapeLikePattern(UCase(Trim(basericerca)))
#Region "ricerco il gruppo selezionato"
        Dim startnode As Node
        Dim startparentindex As Integer
        Dim startindex As Integer = 0

        ' Start point rules are the same as in RicercaVariabilePerIndice: first top-level group
        ' without a selection, just after a selected variable, or a group's recorded resume index.
        If ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
            startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
            startparentindex = 0
            startindex = 0
        Else
            With ElencoGruppiEOggettiTreeDEV.SelectedNode
                If CType(.DataKey, NodeTag).tiponodo = NodeKind.variabile Then
                    startnode = .Parent

                    Dim cc As Node = startnode.Parent
                    For i As Integer = 0 To cc.Nodes.Count - 1
                        If cc.Nodes.Item(i).Equals(startnode) Then
                            startparentindex = i
                            Exit For
                        End If
                    Next

                    For j As Integer = 0 To startnode.Nodes.Count - 1
                        If startnode.Nodes.Item(j).Equals(ElencoGruppiEOggettiTreeDEV.SelectedNode) Then
                            startindex = j + 1
                            Exit For
                        End If
                    Next
                Else
                    If .Level > 0 Then

                        startnode = ElencoGruppiEOggettiTreeDEV.SelectedNode


                        Dim cc As Node = startnode.Parent
                        For i As Integer = 0 To cc.Nodes.Count - 1
                            If cc.Nodes.Item(i).Equals(startnode) Then
                                startparentindex = i
                                Exit For
                            End If
                        Next

                        startindex = CType(.DataKey, NodeTag).ultimavariabilericercata
                    Else
                        startnode = ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes(0)
                        startparentindex = 0
                        startindex = 0
                    End If
                End If
            End With
        End If
#End Region
        Dim livello As Integer = startnode.Level
        Dim variabiliScansionate As Integer = 0
        Dim scansionatiAlGiro As Integer = -1
        ' The stepping logic in this loop is line for line that of RicercaVariabilePerIndice, so
        ' the two searches walk the tree alike only while both copies stay the same.
        Do While Not RicercaRicorsivaPerNome(RicercaUpperCase, startnode, startindex, variabiliScansionate)
            If variabiliScansionate > ApplicationState.Calibrations(myWindowIndex).numero_variabili_in_albero Then
                Exit Sub
            End If

            If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                startparentindex = startparentindex + 1
                startnode = startnode.Parent.Nodes(startparentindex)
                startindex = 0
            Else
                If startnode.Level = 1 Then
                    startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
                    startparentindex = 0
                    startindex = 0
                Else
                    If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                        'start from first node of next group
                        startparentindex = startparentindex + 1
                        startnode = startnode.Parent.Nodes(startparentindex)
                        startindex = 0
                    Else
                        Do While startparentindex = startnode.Parent.Nodes.Count - 1
                            startnode = startnode.Parent
                            Dim cc As Node = startnode.Parent
                            For i As Integer = 0 To cc.Nodes.Count - 1
                                If cc.Nodes.Item(i).Equals(startnode) Then
                                    startparentindex = i
                                    Exit For
                                End If
                            Next
                            If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                                startparentindex = startparentindex + 1
                                startnode = startnode.Parent.Nodes(startparentindex)
                                startindex = 0
                            End If
                            If cc.Level = 0 Then Exit Do
                        Loop
                    End If

                    If startparentindex < startnode.Parent.Nodes.Count - 1 Then
                        startindex = 0
                    Else
                        startnode = ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)
                        startparentindex = 0
                        startindex = 0
                    End If
                End If
            End If
            If startnode.Equals(ElencoGruppiEOggettiTreeDEV.Nodes.Item(0).Nodes.Item(0)) AndAlso startindex = 0 Then
                If variabiliScansionate = scansionatiAlGiro Then Exit Sub
                scansionatiAlGiro = variabiliScansionate
            End If
            If variabiliScansionate > ApplicationState.Calibrations(myWindowIndex).numero_variabili_in_albero Then
                Exit Sub
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Enter in the search box runs a name search; each search starts after the current selection,
    ''' so pressing Enter again moves on to the next match.
    ''' </summary>
    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Channel.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                RicercaVariabilePerNome(RICERCATO_Channel.Text)
        End Select
    End Sub


    ''' <summary>
    ''' Scans the children of groupnode from startindex on, depth first through nested groups and
    ''' channels, and returns True at the first visible variable whose indicevariabile equals
    ''' Indice; the Integer results 1 and 0 become True and False. Each visible variable visited,
    ''' nested ones included, adds one to variabiliScansionate. A startindex at or past the child
    ''' count returns False without counting anything.
    ''' </summary>
    Public Function RicercaRicorsivaPerIndice(ByVal Indice As Integer, groupnode As Node, startindex As Integer, ByRef variabiliScansionate As Integer) As Boolean
        If startindex < groupnode.Nodes.Count Then
            ' OrdinaColonne is run on a collapsed group before its children are read.
            If Not groupnode.Expanded Then
                OrdinaColonne(groupnode)
            End If
            For i As Integer = startindex To groupnode.Nodes.Count - 1
                ' Hidden children are skipped and not counted, so a hidden variable can never be
                ' found.
                If Not groupnode.Nodes.Item(i).Visible Then Continue For
                With CType(groupnode.Nodes.Item(i).DataKey, NodeTag)
                    Select Case .tiponodo
                        Case NodeKind.variabile
                            variabiliScansionate += 1
                            If .indicevariabile = Indice Then
                                ' Clearing the selection first leaves the hit as the only selected
                                ' node; eTreeAction.Code marks the selection as made by code
                                ' rather than by the user.
                                ElencoGruppiEOggettiTreeDEV.SelectedNodes.Clear()
                                groupnode.Nodes.Item(i).SetSelectedCell(groupnode.Nodes.Item(i).Cells(0), eTreeAction.Code)
                                ' The group's tag is read into a local, changed and assigned back
                                ' to DataKey so that the next search of this group resumes at i +
                                ' 1, just after the hit.
                                Dim infoGruppo As NodeTag = CType(groupnode.DataKey, NodeTag)
                                infoGruppo.ultimavariabilericercata = i + 1
                                groupnode.DataKey = infoGruppo
                                Return 1
                            End If
                        Case NodeKind.gruppo
                            ' Nested groups and channels are searched from their first child, and
                            ' a hit inside them ends this level at once.
                            If RicercaRicorsivaPerIndice(Indice, groupnode.Nodes.Item(i), 0, variabiliScansionate) Then
                                Return 1
                            End If
                        Case NodeKind.channel
                            If RicercaRicorsivaPerIndice(Indice, groupnode.Nodes.Item(i), 0, variabiliScansionate) Then
                                Return 1
                            End If
                    End Select
                End With
            Next
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Works like RicercaRicorsivaPerIndice, but a variable matches when the uppercased text of its
    ''' cname, cdesc, cvalue or cunit cell satisfies the Like pattern testo, which is expected
    ''' already uppercased. Counting, skipping of hidden nodes, recursion and the stored resume
    ''' index work the same way.
    ''' </summary>
    Public Function RicercaRicorsivaPerNome(testo As String, groupnode As Node, startindex As Integer, ByRef variabiliScansionate As Integer) As Boolean


        If startindex < groupnode.Nodes.Count Then
            If Not groupnode.Expanded Then
                OrdinaColonne(groupnode)
            End If
            For i As Integer = startindex To groupnode.Nodes.Count - 1
                If Not groupnode.Nodes.Item(i).Visible Then Continue For
                With CType(groupnode.Nodes.Item(i).DataKey, NodeTag)
                    Select Case .tiponodo
                        Case NodeKind.variabile
                            variabiliScansionate += 1

                            ' Columns are tried in the order of groupnode.NodesColumns; columns
                            ' with other names are ignored and the first matching one wins.
                            For Each cell As DevComponents.AdvTree.ColumnHeader In groupnode.NodesColumns

                                Select Case cell.Name
                                    Case "cname", "cdesc", "cvalue", "cunit"

                                        If UCase(groupnode.Nodes.Item(i).Cells(cell.Name).Text) Like testo Then

                                            ElencoGruppiEOggettiTreeDEV.SelectedNodes.Clear()
                                            ' The matched cell, not cell 0, is selected, so the
                                            ' column that held the text is the one highlighted.
                                            groupnode.Nodes.Item(i).SetSelectedCell(groupnode.Nodes.Item(i).Cells(cell.Name), eTreeAction.Code)
                                            Dim infoGruppo As NodeTag = CType(groupnode.DataKey, NodeTag)
                                            infoGruppo.ultimavariabilericercata = i + 1
                                            groupnode.DataKey = infoGruppo
                                            Return 1
                                        End If
                                End Select
                            Next

                        Case NodeKind.gruppo
                            If RicercaRicorsivaPerNome(testo, groupnode.Nodes.Item(i), 0, variabiliScansionate) Then
                                Return 1
                            End If
                        Case NodeKind.channel
                            If RicercaRicorsivaPerNome(testo, groupnode.Nodes.Item(i), 0, variabiliScansionate) Then
                                Return 1
                            End If
                    End Select
                End With
            Next
        End If
        Return 0
    End Function


    ''' <summary>
    ''' The search separator, icon and text box are shown only when the first split panel is open
    ''' and this window has a calibration loaded.
    ''' </summary>
    Sub VerificaVisiblityRicerca()
        Dim condz As Boolean = (Not MainSplitContainer1.Panel1Collapsed)
        Dim condx As Boolean = ApplicationState.Calibrations(myWindowIndex).CalibrazioneCaricata
        Dim condF As Boolean = condz And condx
        Ricercato_Separator.Visible = condF
        BinocoloPicture.Visible = condF
        RICERCATO_Channel.Visible = condF
    End Sub

    ''' <summary>
    ''' The edit menu item and its separator in this window's editor are shown exactly when the
    ''' calibration's Vettoreflag is True.
    ''' </summary>
    Sub VerificaVisiblityModificaMenu()
        Dim i As Integer = myWindowIndex

        ApplicationState.CalibrationEditors(i).modificamenu_separator.Visible = ApplicationState.Calibrations(i).Vettoreflag
        ApplicationState.CalibrationEditors(i).modificamenu.Visible = ApplicationState.Calibrations(i).Vettoreflag

    End Sub

    ''' <summary>
    ''' Settings are saved and the editor refreshed before the dialog opens, and CurrentSelection
    ''' holds this window's index before the modal StartHost dialog runs over MainForm.
    ''' </summary>
    Private Sub OnStartHostClick(sender As System.Object, e As System.EventArgs) Handles Reloadmenu.Click
        Dim ind As Integer = Me.myWindowIndex
        BpGridLayout.CalibrationCommands.SaveEditorSettingsAndRefresh(ind)
        StartupModule.CurrentSelection = myWindowIndex
        My.Forms.StartHost.ShowDialog(My.Forms.MainForm)
    End Sub


    ''' <summary>
    ''' Asks a Yes/No question whose text comes from the message database by number; only Yes runs
    ''' ReorderObjectsAndReport for this window's calibration.
    ''' </summary>
    Private Sub OnResetConfirmClick(sender As System.Object, e As System.EventArgs) Handles FixArrays.Click
        Dim ind As Integer = Me.myWindowIndex
        Dim ris As MsgBoxResult = App.Messages.GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 56, Nothing)
        If ris = MsgBoxResult.Yes Then CalibrationGrid.GridCalibration.ReorderObjectsAndReport(ind, False, True)
    End Sub

    ''' <summary>
    ''' The trackbar holds a percentage: a value of 150 gives a map zoom factor of 1.5 and the label
    ''' 150%.
    ''' </summary>
    Private Sub OnZoomTrackBarChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trackBarZoom.ValueChanged
        Me.AlberoMappa.Zoom = trackBarZoom.Value / 100
        QZoom.Text = trackBarZoom.Value.ToString & "%"
    End Sub

    ''' <summary>
    ''' Places the grid and 3D chart one above the other. The global flag is set before
    ''' RegolaSplitteDistance3d because that method reads it to choose height or width, and the
    ''' choice is saved as 0 under Editor_3DChart_Alignment, Vertical.
    ''' </summary>
    Private Sub OnHorizontalLayoutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonALH.Click
        Dim i As Integer = Me.myWindowIndex
        Me.SplitGridE3d.Orientation = Orientation.Horizontal
        Chart3dEditor.Surface3dEditor.RefreshChart(i)
        StartupModule.VerticalChart3DAligned = False
        RegolaSplitteDistance3d()
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CalibrGuidStr, "Editor_3DChart_Alignment", "Vertical", "0", False, False)
    End Sub

    ''' <summary>
    ''' Centres the splitter: a vertical orientation puts the panels side by side, so half the width
    ''' is used (800 pixels gives 400), otherwise half the height. The division yields a Double that
    ''' is converted to the Integer property. An exception from the setter, such as a distance the
    ''' panel minimum sizes do not allow, is written to debug output and the splitter stays where it
    ''' was.
    ''' </summary>
    Public Sub RegolaSplitteDistance3d()
        If StartupModule.VerticalChart3DAligned Then
            Try
                Me.SplitGridE3d.SplitterDistance = Me.SplitGridE3d.Width / 2
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        Else
            Try
                Me.SplitGridE3d.SplitterDistance = Me.SplitGridE3d.Height / 2
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the horizontal handler: panels side by side, flag set to True before the splitter
    ''' is centred on the width, and 1 saved as the setting.
    ''' </summary>
    Private Sub OnVerticalLayoutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonALV.Click
        Dim i As Integer = Me.myWindowIndex

        Me.SplitGridE3d.Orientation = Orientation.Vertical
        Chart3dEditor.Surface3dEditor.RefreshChart(i)
        StartupModule.VerticalChart3DAligned = True
        RegolaSplitteDistance3d()
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CalibrGuidStr, "Editor_3DChart_Alignment", "Vertical", "1", False, False)
    End Sub

    ''' <summary>
    ''' Applies the strip chart margins for this window; it has no Handles clause, so it runs only
    ''' when attached with AddHandler.
    ''' </summary>
    Private Sub OnWindowActionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer = Me.myWindowIndex

        CalibrationViewHelper.StripChartHelper.ApplyChartMargins(i)

    End Sub

    ''' <summary>
    ''' The refresh timer is disabled first, then this window calibration's CalibJalvaNoObj
    ''' reference is set to Nothing.
    ''' </summary>
    Public Sub ChiusuraComunicazioneFinestra()
        GetRefreshTimer().Enabled = False
        ApplicationState.Calibrations(myWindowIndex).CalibJalvaNoObj = Nothing
    End Sub

    Private Sub OnEditOptionsExpandedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs) Handles GridExpandableSplitter.ExpandedChanged
        'salvo lo stato del pannello di editing
        If Me.myWindowIndex < 0 Then Exit Sub
        ' Expansion changes raised while the editor window is not fully loaded, while its table
        ' list is being refreshed, or when the control has no window index, are not saved and so
        ' do not overwrite the stored setting.
        If Not ApplicationState.Calibrations(myWindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        If ApplicationState.Calibrations(myWindowIndex).aggiornamento_lista_tabelle_in_corso Then Exit Sub
        Me.EditOptions.Refresh()
        ' The expanded state is stored as 1 or 0 under Editor, EditOptionsVisible.
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.CalibrGuidStr, "Editor", "EditOptionsVisible", MathModule.BoolToInt01(Me.GridExpandableSplitter.Expanded), False, False)
    End Sub

    ''' <summary>
    ''' Repaints the editing options panel after the splitter is dragged, as the expand handler also
    ''' does.
    ''' </summary>
    Private Sub OnGridSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles GridExpandableSplitter.SplitterMoved
        Me.EditOptions.Refresh()
    End Sub

    ''' <summary>
    ''' Enter runs the same validation as leaving the field, so a value can be applied without
    ''' moving focus.
    ''' </summary>
    Private Sub OnAbsIncKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AbsIncDI.KeyDown
        If e.KeyCode = Keys.Enter Then
            ValidateAbsIncDI()
        End If
    End Sub

    ''' <summary>
    ''' e.Cancel is never set, so focus always leaves the field whatever ValidateAbsIncDI finds.
    ''' </summary>
    Private Sub OnAbsIncValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AbsIncDI.Validating
        ValidateAbsIncDI()
    End Sub
End Class
End Namespace
