' Tracks which control on a calibration display window has focus, keeps the selection frame and
' move button in step with the selected controls, places controls when the window loader is armed,
' and drives the context menu. Every method works on the entries of
' DisplayState.ControlCache(WindowIndex) and on DisplayState.FormStates(WindowIndex).
' RefreshSelection compares the selected controls with AlignmentGroups, which holds one slot per
' selected control from the last rebuild, and redraws only when they differ. A mouse-down while
' CalibrationWindowLoader is active reaches PlaceControlsAt, which moves or pastes controls,
' selects the results and then calls RefreshSelection(3). The context menu is opened through
' TryShowContextMenu, which builds and updates it before showing it.
Imports VallaLin
Imports AppState
Imports DisplayControl
Imports ControlConfiguration
Imports App.Devices
Imports Dialogs

Namespace App.Calibration
Partial Friend Class DisplayWindow

    ''' <summary>
    ''' Sets Oggetto_focusato for this window. A control that is CTRL_TIPO_POT and updatable takes
    ''' focus directly. For any other control, focus stays where it is if it already sits on a valid
    ''' POT control; otherwise a substitute POT control is chosen, first among higher IDs and then
    ''' among lower ones.
    ''' </summary>
    Public Sub SetFocusedControl(ByVal CtrlObj As CtrlWinClass)
        Dim SelectedObj As CtrlWinClass
        Dim bFound As Boolean
        Dim bAtLeastOneFound As Boolean
        Dim Ctrl As System.Windows.Forms.Control
        If CtrlObj.tipo = CtrlTypeEnum.CTRL_TIPO_POT And CtrlObj.CtrlAggiornabile = True Then
            DisplayState.FormStates(WindowIndex).Oggetto_focusato = CtrlObj.ID
        Else
            'Se ho premuto il tasto destro su un'oggetto selezionato e ho selezionato più di un'oggetto
            'non faccio nulla.In pratica ignoro l'evento OnGotFocus
            bFound = False
            ' Checks whether the current Oggetto_focusato still names an updatable POT control in
            ' this window's cache. If it does, the existing focus is kept, for example when
            ' several objects are selected and one of them is right-clicked.
            For Each SelectedObj In DisplayState.ControlCache(WindowIndex).Values
                If SelectedObj.tipo = CtrlTypeEnum.CTRL_TIPO_POT And SelectedObj.CtrlAggiornabile = True Then
                    If DisplayState.FormStates(WindowIndex).Oggetto_focusato = SelectedObj.ID Then
                        bFound = True
                        Exit For
                    End If
                End If
            Next
            If bFound = True Then Return
            'Se arrivo qui potrei avere cliccato tab e in questo caso non si passa per il metodo on gotfocus
            'ma comunque l'evento è generato, oppure potrei avere cliccato su uno degli oggetti non aggiornabili
            'e abbiamo scelto prima quello aggiornabile costruendo un focus virutale
            SelectedObj = CtrlObj
            bAtLeastOneFound = False
            ' Takes the first qualifying control in the cache's enumeration order whose ID is
            ' above CtrlObj.ID. This is not necessarily the nearest ID. Example: CtrlObj ID 5 with
            ' POT controls 3 and 8 picks 8.
            For Each ChildCW In DisplayState.ControlCache(WindowIndex).Values
                If ChildCW.ID > CtrlObj.ID And ChildCW.tipo = CtrlTypeEnum.CTRL_TIPO_POT And ChildCW.CtrlAggiornabile = True Then
                    bAtLeastOneFound = True
                    SelectedObj = ChildCW
                    Exit For
                End If
            Next
            ' Falls back to lower IDs only when no higher one qualified. In the same example with
            ' only control 3 present, focus goes to 3.
            If bAtLeastOneFound = False Then
                For Each ChildCW In DisplayState.ControlCache(WindowIndex).Values
                    If ChildCW.ID < CtrlObj.ID And ChildCW.tipo = CtrlTypeEnum.CTRL_TIPO_POT And ChildCW.CtrlAggiornabile = True Then
                        bAtLeastOneFound = True
                        SelectedObj = ChildCW
                        Exit For
                    End If
                Next
            End If
            If bAtLeastOneFound = True Then
                Ctrl = New System.Windows.Forms.Control
                ' The substitute is looked up by its collection key, and focus moves to it only if
                ' its form control is visible. Otherwise Oggetto_focusato keeps its old value.
                Call TryGetControl(SelectedObj.MyKeyInCollection, bFound, Ctrl)
                If bAtLeastOneFound = True Then
                    'Se è visibile
                    If Ctrl.Visible = True Then DisplayState.FormStates(WindowIndex).Oggetto_focusato = SelectedObj.ID
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides both the bottom picture box and the move button. RefreshSelection calls this when
    ''' nothing selected is drawn.
    ''' </summary>
    Public Sub ResetSelection()
        Call SetBottomPictureBoxVisible(False)
        Call SetMoveButtonVisible(False)
    End Sub

    ''' <summary>
    ''' Unlike ResetSelection, leaves the move button as it is.
    ''' </summary>
    Public Sub ClearEditState()
        'Nascondo finestra modifica valore
        Call SetBottomPictureBoxVisible(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the selection frame, AlignmentGroups and the tooltip source only when the selected
    ''' set has changed. LeftButtonDown takes the values 1, 2 or 3 here. These choose whether
    ''' CurrentWindow is replaced and whether the properties form is refreshed. When DontSendVISUEDF
    ''' is True, slots are still recorded but no frame is drawn and ResetControlSlots is skipped.
    ''' </summary>
    Public Sub RefreshSelection(ByVal LeftButtonDown As Byte, Optional ByVal DontSendVISUEDF As Boolean = False)
        Dim ctrlFound As Boolean
        Dim ctrlGroupFound As Boolean
        Dim objFound As Boolean
        Dim SelectedObj As CtrlWinClass
        Dim i As Integer
        Dim ShowControl As Boolean
        Dim X As Integer
        Dim Y As Integer
        Dim H As Integer
        Dim W As Integer
        Dim dx As Integer
        Dim dy As Integer
        Dim Selected_Objects As System.Windows.Forms.Control
        Dim RenderNum As Integer
        Dim Index As Integer
        'Questa routine serve per verificare se devo modificare il numero di oggetti selezionati
        'e quindi aumentare o diminuire il numero di rettangoli di selezione
        ctrlFound = False
        ctrlGroupFound = False
        RenderNum = 0
        Index = -1
        ' Compares each selected updatable control, in cache order, with the slot at the same
        ' position. A change is reported when the key (Label) or the CustomSize value (Index)
        ' differs, or when there are more selected controls than slots. ctrlGroupFound records a
        ' size mismatch in particular.
        If DisplayState.ControlCache.ContainsKey(WindowIndex) = True Then
            For Each SelectedObj In DisplayState.ControlCache(WindowIndex).Values
                If SelectedObj.CtrlAggiornabile = True Then
                    If SelectedObj.Selected Then
                        Index = Index + 1
                        If AlignmentGroups.Count > Index Then

                            If AlignmentGroups(Index).Label <> SelectedObj.MyKeyInCollection Or AlignmentGroups(Index).Index <> SelectedObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) Then
                                ctrlFound = True
                                If AlignmentGroups(Index).Index <> SelectedObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) Then
                                    ctrlGroupFound = True
                                End If
                                Exit For
                            End If
                        Else
                            ctrlFound = True
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        ' Index stays -1 when nothing is selected. Any slots left over then count as a change, so
        ' the frame gets cleared.
        If Index = -1 And AlignmentGroups.Count > 0 Then ctrlFound = True
        If ctrlFound = False Then
            'Aggiornamento tooltip
            If DisplayWindowManager.CurrentWindow Is Nothing Then ctrlFound = True
        End If
        If ctrlFound = True Then
            i = 0
            ShowControl = True
            ' In calibration mode, lists 124/125 and 104/105 keep their selection logic but draw
            ' no frame. Lists 103/123 and all other lists draw it like normal controls.
            If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Select Case DisplayState.FormStates(WindowIndex).CalibrationListType
                    Case 103, 123
                        'Lasciare così si modificano come quelli normali
                    Case 124, 125
                        'Gestiti qui mi interessa la selezione post evento perchè devono poter essere modificati i colori
                        ShowControl = False
                    Case 104, 105
                        'Questi sono già gestiti coi puntini
                        ShowControl = False
                End Select
            End If
            If DontSendVISUEDF = False Then
                'Mouse click on a member or a group, etc, and update tooltip comes later
                Call ResetControlSlots()
            End If
            If DisplayState.ControlCache.ContainsKey(WindowIndex) = True Then
                ' Records one slot per selected updatable control. These slots are what the
                ' comparison above checks against on the next call.
                For Each SelectedObj In DisplayState.ControlCache(WindowIndex).Values
                    If SelectedObj.CtrlAggiornabile = True Then
                        If SelectedObj.Selected = True Then
                            Dim Slot As ControlSlot
                            Slot.Label = SelectedObj.MyKeyInCollection
                            Slot.Index = SelectedObj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                            AlignmentGroups.Add(Slot)
                            i = i + 1
                            ' Only the first selected control becomes the tooltip source. It is
                            ' stored as a clone, so later changes to the cached control do not
                            ' reach CurrentWindow. On a plain update (LeftButtonDown 1) the source
                            ' is replaced only when a size changed.
                            If i = 1 Then
                                'Aggiornamento tooltip
                                Select Case LeftButtonDown
                                    Case 2, 3
                                        DisplayWindowManager.CurrentWindow = New CtrlWinClass
                                        DisplayWindowManager.CurrentWindow = CType(SelectedObj.Clone(), CtrlWinClass)
                                    Case Else
                                        If ctrlGroupFound Then
                                            DisplayWindowManager.CurrentWindow = New CtrlWinClass
                                            DisplayWindowManager.CurrentWindow = CType(SelectedObj.Clone(), CtrlWinClass)
                                        End If
                                End Select
                            End If

                            If ShowControl = True And DontSendVISUEDF = False Then

                                Selected_Objects = New System.Windows.Forms.Control
                                Call TryGetControl(SelectedObj.MyKeyInCollection, objFound, Selected_Objects)
                                ' RenderNum only acts as a flag here: any value above 0 means at
                                ' least one selected control is drawn.
                                RenderNum = RenderNum + 1
                                RenderNum = RenderNum + 1
                            End If
                        End If
                    End If
                Next
            End If
            If DontSendVISUEDF = False Then
                'Aggiorno e mostro
                If RenderNum > 0 Then
                    ' Draws four 1-pixel lines around the selection bounds, with dx and dy keeping
                    ' their default of 0. Example: X=100, Y=50, W=40, H=20 gives a top line at
                    ' (100,48) 40×1, a bottom line at (100,70) 40×1, a left line at (98,50) 1×20
                    ' and a right line at (140,50) 1×20.
                    Call GetSelectionBounds(X, Y, W, H)
                    'Render
                    SelectionRect.Y = (Y - 2 + dy)
                    SelectionRect.X = (X + dx)
                    SelectionRect.Height = 1
                    SelectionRect.Width = W
                    HighlightStyle.Y = (Y + H + dy)
                    HighlightStyle.X = (X + dx)
                    HighlightStyle.Height = 1
                    HighlightStyle.Width = W
                    ConfirmRect.Y = (Y + dy)
                    ConfirmRect.X = (X - 2 + dx)
                    ConfirmRect.Height = H
                    ConfirmRect.Width = 1
                    ErrorStyle.Y = (Y + dy)
                    ErrorStyle.X = (X + W + dx)
                    ErrorStyle.Height = H
                    ErrorStyle.Width = 1
                    'Aggiorno pictureselobj in coda al nuovo rectangle
                    Call UpdateSelectionFrame()
                    ' Puts the move button just above and to the left of the frame, clamped to 0.
                    ' Example: a 16×16 button with X=10, Y=5 ends up at (0,0).
                    Dim BoxX = (X - MoveButton.Width)
                    If BoxX < 0 Then BoxX = 0
                    MoveButton.Left = BoxX
                    Dim BoxY = (Y - MoveButton.Height)
                    If BoxY < 0 Then BoxY = 0
                    MoveButton.Top = BoxY
                    ' The move button is shown only in display mode, and only when the window is
                    ' not Frozen and editing is enabled. In calibration mode it is hidden. Other
                    ' modes leave it unchanged.
                    If DisplayState.FormStates(WindowIndex).Frozen = False Then
                        If DisplayState.FormStates(WindowIndex).Modifica_Abilitata = True Then
                            If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY Then
                                Call SetMoveButtonVisible(True)
                            Else
                                If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                                    Call SetMoveButtonVisible(False)
                                End If
                            End If
                        End If
                    End If
                Else
                    Call ResetSelection()
                End If
            End If
        Else
            ' When nothing changed, the slot count stands in for the selected count so the tooltip
            ' step below can still run.
            i = AlignmentGroups.Count
        End If
        ' The properties form is never refreshed in calibration mode. LeftButtonDown 2 always
        ' refreshes it when the display is shown. LeftButtonDown 3 refreshes it only while the
        ' form is suspended and the selection actually changed.
        If i > 0 Then
            Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    'Nulla
                Case Else
                    Select Case LeftButtonDown
                        Case 1
                            ' move e tooltip già aggiornata
                        Case 2
                            'Aggiornamento tooltip
                            If DisplayWindowManager.ShowDisplay(WindowIndex) = True Then Call MdiController.PropertiesForm.Ridefinisci_properties_da_controdamodificare(WindowIndex, DontSendVISUEDF)
                        Case 3
                            'Aggiornamento tooltip
                            If DisplayState.IsFormSuspended = True Then
                                If ctrlFound = True Then
                                    'Aggiorno il tooltip solo se chiamato dopo click
                                    If DisplayWindowManager.ShowDisplay(WindowIndex) = True Then Call MdiController.PropertiesForm.Ridefinisci_properties_da_controdamodificare(WindowIndex, DontSendVISUEDF)
                                End If
                            End If
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only a left-button press while the loader is armed and outside calibration mode places
    ''' controls. The event coordinates are offset by the selection box position and then converted
    ''' to unzoomed units.
    ''' </summary>
    Private Sub OnCanvasMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If CalibrationWindowLoader.IsActive = True And DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                'Se sono in ins oggetti abilito il mouse down
                Call PlaceControlsAt(CInt(ToUnzoomedCoordinate(_selectionBox.Left + e.X)), CInt(ToUnzoomedCoordinate(_selectionBox.Top + e.Y)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mouse moves during an area selection are ignored. Unlike mouse-down, the offset coordinates
    ''' are passed on without unzooming.
    ''' </summary>
    Private Sub OnCanvasMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If _isAreaSelecting = False Then
            If CalibrationWindowLoader.IsActive = True And DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                'Se sono in ins oggetti abilito il mouse down
                Call HandleCanvasPointer(_selectionBox.Left + e.X, _selectionBox.Top + e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes a pending placement at an unzoomed point. Frozen windows are skipped. Otherwise
    ''' the loader is disarmed, the point is snapped to the grid, and the Level value decides the
    ''' action. Level 1 moves the selection, or transfers it when the target is another window.
    ''' Level 2 pastes copies. Other Level values do nothing beyond disarming the loader and
    ''' refreshing the loaded windows.
    ''' </summary>
    Public Sub PlaceControlsAt(ByVal xValue As Integer, ByVal yVal As Integer)
        Dim X As Integer
        Dim Y As Integer
        Dim msg As String()
        If DisplayState.FormStates(WindowIndex).Frozen = True Then Return
        ' Placement into a different window is refused with message 197 when
        ' AreAllSelectedCompatible returns False. In that case the loader stays armed, because the
        ' exit comes before IsActive is cleared.
        If WindowIndex <> CalibrationWindowLoader.PendingWindowIndex Then
            Select Case CalibrationWindowLoader.Level
                Case 1, 2
                    If AreAllSelectedCompatible() = False Then
                        ReDim msg(-1)
                        Call CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.Exclamation, 197, msg)
                        Exit Sub
                    End If
            End Select
        End If
        'Disattivo la freccia
        Call SetTopPictureBoxVisible(False)
        'Questo evento viene generato quando c'è un Mouse Down
        CalibrationWindowLoader.IsActive = False
        Call MdiController.HideStatusMessage()
        'Ho premuto il tasto del mouse su un schermo diverso da quello con il cursore di InsOggetti
        'devo quindi uscire da questo schermo e togliere il tick di selezione ins oggetto
        X = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(xValue + 0)
        Y = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(yVal + 0)
        Select Case CalibrationWindowLoader.Level
            Case 1
                'Abilito le frecce
                If DisplayState.FormStates(WindowIndex).Modifica_Abilitata = False Then Call ToggleEditMode()
                If WindowIndex = CalibrationWindowLoader.PendingWindowIndex Then
                    'Deseleziono tutto il resto
                    Call MoveSelectedControls(X, Y, False)
                Else
                    ' Ctrls starts empty, so if it stays empty UBound is -1 and the selection loop
                    ' below runs zero times.
                    Dim Ctrls As String()
                    ReDim Ctrls(-1)
                    Call PasteSelectedControls(X, Y, Ctrls)
                    ' Removing the selected controls from the source window right after pasting
                    ' makes this a transfer rather than a copy. The source is then flagged
                    ' DataModified.
                    DisplayState.DisplayForms(CalibrationWindowLoader.PendingWindowIndex).RemoveSelectedControls()
                    ' Selects each pasted control by matching its key with the names in Ctrls,
                    ' stopping at the first match for each name.
                    For i As Integer = 0 To UBound(Ctrls)
                        For Each WinVar As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                            If WinVar.MyKeyInCollection = Ctrls(i) Then
                                WinVar.Selected = True
                                Exit For
                            End If
                        Next
                    Next
                    Call RefreshSelection(3)
                    DisplayState.DisplayForms(CalibrationWindowLoader.PendingWindowIndex).DataModified = True
                    Call CalibrationWindowLoader.ActivateWindow(WindowIndex)
                End If
            Case 2
                If DisplayState.FormStates(WindowIndex).Modifica_Abilitata = False Then Call ToggleEditMode()
                Dim Ctrls As String()
                ReDim Ctrls(-1)
                Call PasteSelectedControls(X, Y, Ctrls)
                ' Level 2 leaves the originals in place and only clears their selection, so the
                ' result is a copy.
                DisplayState.DisplayForms(CalibrationWindowLoader.PendingWindowIndex).ClearSelection()
                For i As Integer = 0 To UBound(Ctrls)
                    For Each WinVar As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                        If WinVar.MyKeyInCollection = Ctrls(i) Then
                            WinVar.Selected = True
                            Exit For
                        End If
                    Next
                Next
                'Potrei avere premuto cntl per togliere l'ultimo della selezione
                DisplayWindowManager.CurrentWindow = Nothing
                AlignmentGroups.Clear()
                Call RefreshSelection(3)
                ' When copying from another window, that window's slots are also cleared and its
                ' selection refreshed, so its old frame disappears before this window is
                ' activated.
                If WindowIndex <> CalibrationWindowLoader.PendingWindowIndex Then
                    'Tolgo su tutti gli altri le selezioni
                    DisplayWindowManager.CurrentWindow = Nothing
                    DisplayState.DisplayForms(CalibrationWindowLoader.PendingWindowIndex).AlignmentGroups.Clear()
                    DisplayState.DisplayForms(CalibrationWindowLoader.PendingWindowIndex).RefreshSelection(3)
                    Call CalibrationWindowLoader.ActivateWindow(WindowIndex)
                End If
        End Select
        Call CalibrationWindowLoader.RefreshLoadedWindows()
    End Sub

    ''' <summary>
    ''' Opens the menu only when no area selection is in progress, the loader is neither armed nor
    ''' busy, and the window is in display or calibration mode. It rebuilds the menu each time
    ''' before showing it.
    ''' </summary>
    Public Sub TryShowContextMenu()
        'Event enter e resize
        If _isAreaSelecting = False And CalibrationWindowLoader.IsActive = False And CalibrationWindowLoader.IsBusy = False Then
            Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    Call PrepareContextMenu()
                    Call ShowContextMenu()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The sender's Tag holds the upper-case file name set by BuildRecentFilesMenu.
    ''' </summary>
    Public Sub OnRecentFileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SelectByFileName(CStr(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag))
    End Sub

    ''' <summary>
    ''' Lists each distinct file name taken from the non-text controls' DbMisCompleto_get, together
    ''' with the number of controls that use it. Names are compared without extension and in upper
    ''' case, and they appear in the order first seen. Example: Foo.dat, foo.txt and Bar.dat give
    ''' "FOO [2]" and "BAR [1]".
    ''' </summary>
    Public Sub BuildRecentFilesMenu(ByVal ParentMenu As System.Windows.Forms.ToolStripMenuItem)
        ParentMenu.DropDownItems.Clear()
        Dim arr_res() As FileUsage
        ReDim arr_res(-1)
        For Each CtrlObj As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            ' Text controls and controls with an empty DbMisCompleto_get add nothing to the
            ' counts.
            If CtrlObj.tipo = CtrlTypeEnum.CTRL_TIPO_TESTO Then Continue For
            If CtrlObj.DbMisCompleto_get <> "" Then
                Dim FileName As String
                FileName = UCase(System.IO.Path.GetFileNameWithoutExtension(CtrlObj.DbMisCompleto_get))
                If arr_res.Length > 0 Then
                    Dim NameFound As Integer = -1
                    For j As Integer = 0 To arr_res.Length - 1
                        If arr_res(j).Text = FileName Then
                            NameFound = j
                            Exit For
                        End If
                    Next
                    If NameFound = -1 Then
                        Dim tmp As FileUsage
                        tmp.Text = FileName
                        tmp.Id = 1
                        ' The array grows by one slot per new name. Id serves as the usage
                        ' counter.
                        ReDim Preserve arr_res(arr_res.Length)
                        arr_res(arr_res.Length - 1) = tmp
                    Else
                        arr_res(NameFound).Id += 1
                    End If
                Else
                    Dim tmp As FileUsage
                    tmp.Text = FileName
                    tmp.Id = 1
                    ReDim Preserve arr_res(arr_res.Length)
                    arr_res(arr_res.Length - 1) = tmp
                End If
            End If
        Next
        ' Each item's Tag keeps the bare name without the count, so OnRecentFileClick passes only
        ' the name to SelectByFileName.
        For Index_Name As Integer = 0 To arr_res.Length - 1
            ParentMenu.DropDownItems.Add(arr_res(Index_Name).Text & " [" & arr_res(Index_Name).Id & "]")
            ParentMenu.DropDownItems(ParentMenu.DropDownItems.Count - 1).Tag = arr_res(Index_Name).Text
            AddHandler ParentMenu.DropDownItems(ParentMenu.DropDownItems.Count - 1).Click, AddressOf OnRecentFileClick
        Next
    End Sub

    Public Sub ShowContextMenu()
        If _isAreaSelecting = True Then Return 'Se sono nel form principale o sto verificando enter
        ' No menu is shown while HasEnabledValueWriter is True. The menu opens at the cursor's
        ' screen position.
        If HasEnabledValueWriter() Then Return
        Call ContentPanel.ContextMS.Show(System.Windows.Forms.Cursor.Position)
    End Sub

    Public Sub UpdateUndoRedoItems()
        ' An empty menu has nothing to update, so the method returns before the name lookups.
        If ContentPanel.ContextMS.Items.Count = 0 Then Return
        Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CONFIG_DISPLAY_PIPE
                ' With editing on, Undo is enabled when OperationIndex is above 0, and Redo when
                ' it is below OperationCounter. Example: index 2 of 5 enables both, while index 5
                ' of 5 disables Redo. With editing off, both are disabled.
                If DisplayState.FormStates(WindowIndex).Modifica_Abilitata = True Then
                    If DisplayState.FormStates(WindowIndex).OperationIndex = 0 Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled = False
                    End If
                    If DisplayState.FormStates(WindowIndex).OperationIndex < DisplayState.FormStates(WindowIndex).OperationCounter Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled = True
                    End If
                    If DisplayState.FormStates(WindowIndex).OperationIndex = DisplayState.FormStates(WindowIndex).OperationCounter Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled = False
                    End If
                    If DisplayState.FormStates(WindowIndex).OperationIndex > 0 Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled = True
                    End If
                Else
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled = False
                End If
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
            ' Calibration mode hides undo and redo together with their separator. Other modes
            ' leave the items untouched.
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False

        End Select
    End Sub

    ''' <summary>
    ''' UpdateContextMenuState runs after BuildContextMenu, so it works on the menu as just built.
    ''' </summary>
    Public Sub PrepareContextMenu()
        Call BuildContextMenu()
        Call UpdateContextMenuState()
    End Sub
End Class
End Namespace
