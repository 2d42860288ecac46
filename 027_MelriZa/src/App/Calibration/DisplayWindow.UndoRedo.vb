' Manages the controls of one calibration display window. Every method scans the per-window
' dictionary AppState.DisplayState.ControlCache(WindowIndex), which is the state they share; the
' visible controls are kept in ControlsByKey and ContentPanel. Removing a selection runs
' RemoveSelectedControls, then RemoveControl for each selected control (which records undo and
' redo entries), then RemoveFromCollection, and ends with one RefreshLayout. Undo and Redo move
' OperationIndex within 0..OperationCounter, rebuild or remove one control from the matching
' history entry, and then call RefreshLayout. Three selected measurement controls tagged RED,
' GREEN and BLUE can be read as one colour and written back from one.
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports DevComponents.Editors.DateTimeAdv
Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary
Imports MelriZa.DisplayFormStateClass
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports Remotable32AgentInterface
Imports RemoteDeviceManagementInterface

Namespace App.Calibration
    Partial Friend Class DisplayWindow
        '------------------------------
        'UNDO REDO
        '------------------------------
        '---------------------------------------------
        'GESTIONE KEY MAP
        '---------------------------------------------
        '--------------------------------------------
        'GESTIONE LISTA SIGLE PER INSPECTION
        '--------------------------------------------

        '------------------------------------------------------
        'PLACE CONTROL ON SYNOPTIC
        '------------------------------------------------------
        ''' <summary>
        ''' funzione che posiziona i controlli selezionati nella schermata corrente
        ''' </summary>
        Public Sub PlaceControlsOnSynoptic()
            Dim wincfg As CtrlWinClass
            Dim w As Short
            Dim riga As Integer
            Dim colonna As Integer

            ' Controls whose tipo is 104 or 105 are marked as selected first, so the HasSelection
            ' test below is true whenever any such control exists.
            For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                w = wincfg.tipo
                Select Case w
                    Case 104, 105
                        wincfg.Selected = True
                End Select
            Next

            If Me.HasSelection() Then
                ' RemoveSelectedControls already ends with RefreshLayout. Several of the calls
                ' below (DeselectBackgroundGroup, ReconnectIfNeeded, UpdateStatusItems and the
                ' learn and engine updates) are also part of RefreshLayout, so on this path they
                ' run twice.
                Me.RemoveSelectedControls()
                '----------------------------------------
                'sbianca sfondi
                ControlConfiguration.CalibrationWindowLoader.DeselectBackgroundGroup(Me.WindowIndex)
                '----------------------------------------
                DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
                Me.UpdateStatusItems() 'gestisce lista sigle per INSPECTION
                ControlConfiguration.CalibrationWindowLoader.UpdateActiveLearnDatabase()
                ControlConfiguration.CalibrationWindowLoader.UpdateLearnCheckBox()
                ControlConfiguration.CalibrationWindowLoader.DetectEngineDatabase()
                ControlConfiguration.CalibrationWindowLoader.UpdateEngineButton()
                '----------------------------------------
                Me.DataModified = True
                '----------------------------------------
                If AppState.DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                    riga = 0
                    colonna = 0
                    Dim rigaIniziale As Integer = riga
                    Dim width As Integer = 0

                    For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                        ' colonna is never changed inside the loop, so every control gets an
                        ' unzoomed X of 0. Both coordinates are written before PlaceControl is
                        ' called.
                        If wincfg.ControlUnzoomedXPosition <> colonna * App.Devices.MdiController.DefaultColumnCount Then
                            wincfg.ControlUnzoomedXPosition = colonna * App.Devices.MdiController.DefaultColumnCount
                        End If
                        If wincfg.ControlUnzoomedYPosition <> riga * App.Devices.MdiController.DefaultColumnCount Then
                            wincfg.ControlUnzoomedYPosition = riga * App.Devices.MdiController.DefaultColumnCount
                        End If

                        Me.PlaceControl(True, wincfg, -1, False, True, True, False)

                        Dim w_e_h_needed As Boolean

                        Dim MyC As New Control
                        ' The control created for this entry is looked up by its collection key.
                        ' Its Height decides where the next control starts.
                        Me.TryGetControl(wincfg.MyKeyInCollection, w_e_h_needed, MyC)

                        If MyC.Width > width Then
                            width = MyC.Width
                        End If

                        'gestione vai a capo 
                        riga = riga + MyC.Height + 1
                        ' Each row starts one pixel below the previous control and is then snapped
                        ' to the unzoomed Y grid. For example, a first control 20 pixels high at
                        ' riga 0 moves riga to 21 before snapping. Because riga is multiplied by
                        ' DefaultColumnCount when the next Y is written, that snapped value is
                        ' scaled again.
                        riga = AppState.DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(riga)

                    Next wincfg

                End If

            End If

            ' The log refresh is requested only when logging is enabled for this window. It is
            ' told whether the window's form is the active one.
            If AppState.DisplayState.FormStates(Me.WindowIndex).LogEnable Then
                DisplayLogging.LogManager.RequestLogUpdate(AppState.DisplayState.DisplayForms(Me.WindowIndex).IsActive)
            End If
            ' The selection display is refreshed on every call, whether or not anything was
            ' removed.
            Me.RefreshSelection(3, False)

        End Sub

        ''' <summary>
        ''' Redo and Undo wrap RedoOperation and UndoOperation. Each requests a log refresh when
        ''' logging is enabled, then returns focus to ContentPanel.
        ''' </summary>
        Public Sub Redo()
            Me.RedoOperation()
            If AppState.DisplayState.FormStates(WindowIndex).LogEnable Then
                DisplayLogging.LogManager.RequestLogUpdate(AppState.DisplayState.DisplayForms(WindowIndex).IsActive)
            End If
            Me.ContentPanel.Focus()
        End Sub
        Public Sub Undo()
            Me.UndoOperation()

            If AppState.DisplayState.FormStates(WindowIndex).LogEnable Then
                DisplayLogging.LogManager.RequestLogUpdate(AppState.DisplayState.DisplayForms(WindowIndex).IsActive)
            End If
            Me.ContentPanel.Focus()
        End Sub
        ''' <summary>
        ''' funzione che determina se nella finestra corrente ci sono ctrl da posizionare
        ''' </summary>
        Public Function HasControls() As Boolean
            ' The window's entry is read without a ContainsKey check, unlike CountSelected. This
            ' returns False only for an existing, empty dictionary.
            Return AppState.DisplayState.ControlCache(Me.WindowIndex).Values.Count > 0
        End Function
        ''' <summary>
        ''' funzione che determina se nella finestra corrente ci sono ctrl gia posizionati
        ''' </summary>
        Public Function HasLabeledControls() As Boolean
            Dim Ctrlw As CtrlWinClass

            ' Text controls are skipped. The result is True as soon as any other control has a
            ' non-empty DbMisCompleto_get, and False for an empty dictionary.
            For Each Ctrlw In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                If Ctrlw.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                    If Ctrlw.DbMisCompleto_get <> "" Then
                        Return True
                    End If
                End If
            Next

            Return False

        End Function
        '-----------------------------------------------
        'OPERAZIONI CONTROLLI
        '-----------------------------------------------
        ''' <summary>
        ''' funzione che determina se un controllo di quella tipologia e selezionato nella finestra corrente
        ''' </summary>
        Public Function HasSelectedOfType(ByVal objectType As Integer) As Boolean
            Dim wincfg As CtrlWinClass

            ' The scan stops at the first control that is both selected and of the requested tipo.
            For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                If wincfg.Selected Then
                    If wincfg.tipo = objectType Then
                        Return True
                    End If
                End If
            Next

            Return False

        End Function
        ''' <summary>
        ''' funzione che ritorna il colore dell'oggetto selezionato
        ''' ritorna true se è impostato per il colore RGB
        ''' </summary>
        Public Function TryGetSelectionColor() As Boolean
            ' Nothing is passed to the ByRef colour, so the caller gets only the Boolean. The
            ' colour that is built is discarded.
            Return Me.GetSelectionColor(Nothing)
        End Function
        ''' <summary>
        ''' Builds a colour from the selected measurement controls whose CustomAuxiliaryText is RED,
        ''' GREEN or BLUE, each read as one Byte component. It returns True only for an exact
        ''' three-control RGB selection.
        ''' </summary>
        Public Function GetSelectionColor(ByRef selectionColor As Color) As Boolean
            Dim wincfg As CtrlWinClass
            Dim nControls As Integer = 0
            Dim RedComponent As Byte
            Dim GreenComponent As Byte
            Dim BlueComponent As Byte
            Dim RedAssigned As Boolean = False
            Dim GreenAssigned As Boolean = False
            Dim BlueAssigned As Boolean = False

            ' nControls counts every selected control, of any type. A fourth selected control of
            ' any kind therefore makes the result False.
            For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                If wincfg.Selected Then
                    nControls += 1
                    If wincfg.tipo = CtrlTypeEnum.CTRL_TIPO_MIS Then
                        ' The tag is compared after ToUpper, so "red", "Red" and "RED" all match.
                        ' If two selected controls carry the same tag, the later one's value
                        ' overwrites the earlier one.
                        If wincfg.CustomAuxiliaryText.ToUpper() = "RED" Then
                            RedAssigned = True
                            Try
                                RedComponent = wincfg.Dato_ING_Scaled
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                ' Any value that cannot be converted into a Byte ends the method
                                ' with False before selectionColor is assigned. The failure is
                                ' only printed for debugging.
                                Return False
                            End Try
                        End If
                        If wincfg.CustomAuxiliaryText.ToUpper() = "GREEN" Then
                            GreenAssigned = True
                            Try
                                GreenComponent = wincfg.Dato_ING_Scaled
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                Return False
                            End Try
                        End If
                        If wincfg.CustomAuxiliaryText.ToUpper() = "BLUE" Then
                            BlueAssigned = True
                            Try
                                BlueComponent = wincfg.Dato_ING_Scaled
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                Return False
                            End Try
                        End If
                    End If
                End If
            Next

            ' RGB packs the components as R + G*256 + B*65536, which is the OLE layout that
            ' FromOle decodes. For example R=255, G=128, B=0 gives 33023, and FromOle turns it
            ' back into R 255, G 128, B 0. A component that was never found stays 0.
            selectionColor = ColorTranslator.FromOle(RGB(CType(RedComponent, Integer), CType(GreenComponent, Integer), CType(BlueComponent, Integer)))

            ' The result is True only for exactly three selected controls that cover RED, GREEN
            ' and BLUE. For example, RED, RED and GREEN gives False because blue was never
            ' assigned.
            Return nControls = 3 And RedAssigned And GreenAssigned And BlueAssigned

        End Function

        ''' <summary>
        ''' Writes the colour back to the matching tagged measurement controls that are selected.
        ''' Unlike GetSelectionColor, it does not require all three tags to be present.
        ''' </summary>
        Public Sub ApplyColorToSelection(ByVal selectionColor As Color)

            Dim wincfg As CtrlWinClass
            For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                If wincfg.Selected Then
                    If wincfg.tipo = CtrlTypeEnum.CTRL_TIPO_MIS Then
                        If wincfg.CustomAuxiliaryText.ToUpper() = "RED" Then
                            ' Each component is queued as its decimal text, so a component of 128
                            ' is written as "128".
                            Me.QueueWrite(wincfg, selectionColor.R.ToString)
                        End If
                        If wincfg.CustomAuxiliaryText.ToUpper() = "GREEN" Then
                            Me.QueueWrite(wincfg, selectionColor.G.ToString)
                        End If
                        If wincfg.CustomAuxiliaryText.ToUpper() = "BLUE" Then
                            Me.QueueWrite(wincfg, selectionColor.B.ToString)
                        End If
                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' funzione che dice a vero se ci sono controlli selezionati da tagliare o copiare
        ''' </summary>
        Public Function HasSelection() As Boolean
            Dim wincfg As CtrlWinClass
            For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                If wincfg.Selected Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' funzione che restituisce il numero di controlli selezionati nella finestra corrente
        ''' </summary>
        Public Function CountSelected() As Short
            Dim nControlli As Short = 0
            Dim wincfg As CtrlWinClass
            ' Returns 0 when the window has no entry in ControlCache, instead of failing on the
            ' lookup.
            If AppState.DisplayState.ControlCache.ContainsKey(Me.WindowIndex) Then
                For Each wincfg In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                    If wincfg.Selected Then
                        nControlli += 1
                    End If
                Next
            End If
            Return nControlli
        End Function
        ''' <summary>
        ''' funzione che rimuove un controllo dal form
        ''' </summary>
        Public Sub RemoveControl(ByVal target As CtrlWinClass)

            Dim ctrl As Control

            ' The undo entry is pushed before anything changes. The redo entry is pushed only
            ' after CtrlAggiornabile has been cleared and the visible control removed.
            ' UndoOperation and RedoOperation take their Else (remove) branch for entries whose
            ' CtrlAggiornabile is False.
            Me.PushUndoState(target)
            '----------------------------------------------
            target.CtrlAggiornabile = False
            ctrl = ControlsByKey.Item(target.MyKeyInCollection)
            Me.ContentPanel.Controls.Remove(ctrl)

            Me.ControlsByKey.Remove(target.MyKeyInCollection)
            '----------------------------------------------
            Me.PushRedoState(target)
            ' The control is unregistered from the loader before it leaves the per-window list.
            ' RemoveFromCollection may then end the calibration pass if the list becomes empty.
            ControlConfiguration.CalibrationWindowLoader.UnregisterControl(target)
            Me.RemoveFromCollection(target)

        End Sub
        ''' <summary>
        ''' funzione che toglie tutti i controlli selezionati all'interno della finestra
        ''' </summary>
        Public Sub RemoveSelectedControls()

            Dim wincfg As CtrlWinClass = Nothing
            Dim Trovato As Boolean


            ' Each pass rescans the keys from the start and removes at most one control. Removing
            ' an entry while a For Each over the same Dictionary is still running would throw
            ' InvalidOperationException, so the removal happens after the scan ends.
            Do
                wincfg = Nothing
                Trovato = False

                For Each q As Integer In AppState.DisplayState.ControlCache(Me.WindowIndex).Keys
                    AppState.DisplayState.ControlCache(Me.WindowIndex).TryGetValue(q, wincfg)
                    If wincfg.Selected Then
                        Trovato = True
                        Exit For
                    End If
                Next

                ' Trovato is what ends the loop. When a scan finds no selected control, wincfg may
                ' still hold the last unselected entry, but Trovato is False. An empty dictionary
                ' leaves wincfg as Nothing.
                If Not wincfg Is Nothing And Trovato Then
                    Me.RemoveControl(wincfg)
                End If
            Loop While Not wincfg Is Nothing And Trovato

            ' The layout is refreshed once, after every selected control is gone, rather than once
            ' per removal.
            Me.RefreshLayout(False)

        End Sub
        ''' <summary>
        ''' funzione che aggiorna lo stato della finestra dopo una modifica dei controlli
        ''' </summary>
        Public Sub RefreshLayout(ByVal recreateChannels As Boolean)
            '-----------------------------------------------------------------
            Me.CountUpdatableControls(WindowIndex)
            '-----------------------------------------------------------------
            ControlConfiguration.CalibrationWindowLoader.DeselectBackgroundGroup(WindowIndex)
            ' The background group is deselected before it is refreshed.
            ControlConfiguration.CalibrationWindowLoader.RefreshBackgroundGroup(WindowIndex)
            '-----------------------------------------------------------------
            DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
            '-----------------------------------------------------------------
            Me.UpdateStatusItems() 'gestisce lista sigle per INSPECTION
            '-----------------------------------------------------------------
            ControlConfiguration.CalibrationWindowLoader.RefreshLearnState()
            ' RefreshStatus receives a local Boolean that starts as False and is not read again in
            ' this method.
            Dim currentTray As Boolean = False
            Me.RefreshStatus(currentTray)
            '------------
            ControlConfiguration.CalibrationWindowLoader.UpdateActiveLearnDatabase()
            ControlConfiguration.CalibrationWindowLoader.UpdateLearnCheckBox()
            ControlConfiguration.CalibrationWindowLoader.DetectEngineDatabase()
            ControlConfiguration.CalibrationWindowLoader.UpdateEngineButton()
            '-----------------------------------------------------------------
            If Me.GetChildKind() <> 0 Then
                Me.RefreshControls(False, False, False)
            End If
            '-----------------------------------------------------------------
            DisplayControl.DisplayWindowManager.CurrentWindow = Nothing
            ' The current window reference and the alignment groups are cleared after each layout
            ' change, before the selection is redrawn. ComputeFitRatio and SelectStackedControls
            ' below always run; what they return does not change anything here.
            AlignmentGroups.Clear()
            '-----------------------------------------------------------------
            Me.RefreshSelection(3, False)
            '-----------------------------------------------------------------
            If recreateChannels Then
                'ricrea canali set
                Me.RecreateChannelSets()
            End If
            '----------
            Dim zoomfactor As Single = 1
            '-----------
            If Me.ComputeFitRatio(True, False, zoomfactor) Then

            End If
            '-----------
            If Me.SelectStackedControls(True) Then

            End If
        End Sub

        ''' <summary>
        ''' funzione che ripristina lo stato precedente del controllo (annulla)
        ''' </summary>
        Public Sub UndoOperation()

            Dim dummy As Boolean
            Dim wincfg As CtrlWinClass
            Dim ctrl As Control

            ' At OperationIndex 0 there is nothing left to undo, and the call does nothing.
            If AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex > 0 Then

                ' The selection and editors are reset before any control is rebuilt.
                Me.BeginHistoryChange()
                ' The history key is the index as trimmed text: Str(3) gives " 3" and Trim gives
                ' "3". The method then works on the result of Clone, not on the stored entry.
                wincfg = CType(SelectedControls(Trim(Str(AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex))), MelriZa.UndoRedoClass).CtrlWinCfg.Clone

                ' The clone's calibration GUID is set to an empty Char array before the clone is
                ' used.
                wincfg.CalibrazionePassaggio.ECTObjectGUID = CType("", Char())

                ' An updatable entry means the control must exist after this step. A non-updatable
                ' entry means it must be gone.
                If wincfg.CtrlAggiornabile Then
                    ' Any control that already has this key is removed everywhere first.
                    ' Dictionary.Add below throws ArgumentException when the ID is already
                    ' present.
                    If Me.ContainsControlKey(wincfg.MyKeyInCollection) Then
                        ctrl = ControlsByKey.Item(wincfg.MyKeyInCollection)
                        Me.ContentPanel.Controls.Remove(ctrl)
                        Me.ControlsByKey.Remove(wincfg.MyKeyInCollection)
                        ControlConfiguration.CalibrationWindowLoader.UnregisterControl(wincfg)
                        Me.RemoveFromCollection(wincfg)
                    End If
                    AppState.DisplayState.ControlCache(Me.WindowIndex).Add(wincfg.ID, wincfg)
                    Me.CreateControl(wincfg)
                    Dim MyC As New Control
                    Me.TryGetControl(wincfg.MyKeyInCollection, dummy, MyC)
                    ' The control is shown and placed only if the lookup reports it was found.
                    If dummy Then
                        MyC.Visible = True
                        Me.PlaceControl(False, wincfg, -1, False, True, True, False)
                        AppState.DisplayState.FormStates(Me.WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
                        Select Case wincfg.tipo
                            ' Pot controls also get their scaling applied and their chart
                            ' reinitialised.
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                DeviceLink.DeviceLinkModule.ApplyPotScaling(Me.WindowIndex, wincfg)

                                Me.InitChartControl(wincfg, True)
                        End Select
                    End If
                Else
                    ' This branch assumes ControlsByKey holds the key. There is no ContainsKey
                    ' check here, unlike the branch above.
                    ctrl = ControlsByKey.Item(wincfg.MyKeyInCollection)
                    Me.ContentPanel.Controls.Remove(ctrl)
                    Me.ControlsByKey.Remove(wincfg.MyKeyInCollection)
                    ControlConfiguration.CalibrationWindowLoader.UnregisterControl(wincfg)
                    Me.RemoveFromCollection(wincfg)
                End If

                ' The index is lowered only after entry n has been applied. Undoing from 3 reads
                ' entry "3" and leaves the index at 2.
                AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex = CType(AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex - 1, Short)

                '----------------------------------------
                'aggiorna operationcounter dentro l'oggetto ClipBoardList
                Me.UpdateOperationCounter()
                '----------------------------------------
                Me.RefreshLayout(False)
            End If

        End Sub
        Public Sub RefreshView()
            Me.ResetControlSlots()
        End Sub
        ''' <summary>
        ''' funzione che prepara la finestra prima di un'operazione di annulla/ripristina
        ''' </summary>
        Public Sub BeginHistoryChange()
            ' Shared by UndoOperation and RedoOperation. It disables the freedom editors, clears
            ' and redraws the selection, and hides the display before the history entry is
            ' applied.
            Me.DisableFreedomEditors(Nothing, Nothing, True)

            Me.ClearSelection()
            Me.RefreshSelection(3, False)
            DisplayControl.DisplayWindowManager.HideDisplay(True)
        End Sub
        ''' <summary>
        ''' funzione che sostituisce il controllo cancellato
        ''' ripristinando le caratteristiche precedenti
        ''' e configurando i controlli e le variabili
        ''' </summary>
        Public Sub RedoOperation()
            Dim dummy As Boolean
            Dim wincfg As CtrlWinClass
            Dim ctrl As Control

            ' Redo is possible only while OperationIndex is below OperationCounter. With a counter
            ' of 4 and an index of 4, the call does nothing.
            If AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex < AppState.DisplayState.FormStates(Me.WindowIndex).OperationCounter Then
                Me.BeginHistoryChange()
                ' Redo raises the index before reading the entry, the mirror of Undo. From index 2
                ' it reads PendingKeys("3"), the entry Undo read from SelectedControls("3").
                AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex = CType(AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex + 1, Short)
                wincfg = CType(PendingKeys(Trim(Str(AppState.DisplayState.FormStates(Me.WindowIndex).OperationIndex))), MelriZa.UndoRedoClass).CtrlWinCfg.Clone

                wincfg.CalibrazionePassaggio.ECTObjectGUID = CType("", Char())

                If wincfg.CtrlAggiornabile Then
                    If Me.ContainsControlKey(wincfg.MyKeyInCollection) Then
                        ctrl = ControlsByKey.Item(wincfg.MyKeyInCollection)
                        Me.ContentPanel.Controls.Remove(ctrl)
                        Me.ControlsByKey.Remove(wincfg.MyKeyInCollection)
                        ControlConfiguration.CalibrationWindowLoader.UnregisterControl(wincfg)
                        Me.RemoveFromCollection(wincfg)
                    End If
                    AppState.DisplayState.ControlCache(Me.WindowIndex).Add(wincfg.ID, wincfg)
                    Me.CreateControl(wincfg)
                    Dim MyC As New Control
                    Me.TryGetControl(wincfg.MyKeyInCollection, dummy, MyC)
                    If dummy Then
                        MyC.Visible = True
                        ' The restored control is placed with the same arguments as in
                        ' UndoOperation except the first, which is True here and False there.
                        Me.PlaceControl(True, wincfg, -1, False, True, True, False)

                        AppState.DisplayState.FormStates(Me.WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()

                        Select Case wincfg.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                DeviceLink.DeviceLinkModule.ApplyPotScaling(Me.WindowIndex, wincfg)

                                Me.InitChartControl(wincfg, True)

                        End Select

                    End If
                Else
                    ctrl = ControlsByKey.Item(wincfg.MyKeyInCollection)
                    Me.ContentPanel.Controls.Remove(ctrl)
                    Me.ControlsByKey.Remove(wincfg.MyKeyInCollection)
                    ControlConfiguration.CalibrationWindowLoader.UnregisterControl(wincfg)
                    Me.RemoveFromCollection(wincfg)
                End If

                '----------------------------------------
                'aggiorna operationcounter dentro l'oggetto ClipBoardList
                Me.UpdateOperationCounter()
                '----------------------------------------
                Me.RefreshLayout(False)
            End If
        End Sub

        ''' <summary>
        ''' funzione che toglie il controllo dalla lista associata alla finestra
        ''' e, se la lista resta vuota in calibrazione, notifica la fine del passaggio
        ''' </summary>
        Public Sub RemoveFromCollection(ByVal target As CtrlWinClass)

            Dim ListaControlliToSend As Dictionary(Of Integer, CtrlWinClass) = New Dictionary(Of Integer, CtrlWinClass)
            ' The list is chosen by the target's own windowindex, not by Me.WindowIndex. It can
            ' therefore be another window's list.
            Dim ownerIndex As Integer = target.windowindex

            ' TryGetValue replaces the newly created dictionary with the one already stored. The
            ' updated list is then written back under the same key.
            AppState.DisplayState.ControlCache.TryGetValue(ownerIndex, ListaControlliToSend)
            ListaControlliToSend.Remove(target.ID)
            AppState.DisplayState.ControlCache(ownerIndex) = ListaControlliToSend

            ' The steps below run only when this removal empties the list.
            If ListaControlliToSend.Count = 0 Then

                If AppState.DisplayState.FormStates(ownerIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                    ' The end-of-pass message (code 1100) is sent only in calibration mode and
                    ' only while a non-blank pass GUID is set. The pass is then reinitialised, so
                    ' it is not sent twice.
                    If New String(AppState.DisplayState.FormStates(ownerIndex).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                        CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(AppState.DisplayState.FormStates(ownerIndex).CalibrazionePassaggio, 1100, Nothing)
                        AppState.DisplayState.FormStates(ownerIndex).CalibrazionePassaggio.Initialize()
                    End If
                End If
                ' Base is reset every time the list empties, whatever the communication mode.
                AppState.DisplayState.FormStates(ownerIndex).Base = New GallaNor.CalibrationInfoType
            End If

        End Sub

        ''' <summary>
        ''' funzione che aggiorna la visibilita delle sigle nella barra di stato
        ''' e assegna l'indice di lista ai controlli
        ''' </summary>
        Public Sub UpdateStatusItems()

            ' Slots are read from index 1 up to UBound, so slot 0 is never examined. StatusStrip
            ' item i is assumed to belong to slot i.
            Dim nSigle As Integer = UBound(ChannelSlots)
            Dim i As Integer
            Dim ii As Integer
            Dim trovato As Boolean
            Dim posizione As Short
            Dim j As Short

            For i = 1 To nSigle
                trovato = False
                For Each wincfg As CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                    If wincfg.CtrlAggiornabile Then
                        ' Only updatable controls count. A slot is enabled when any of them has a
                        ' DbMisBasePuro_get equal to the slot's Value.
                        If wincfg.DbMisBasePuro_get = ChannelSlots(i).Value Then
                            j = posizione
                            trovato = True
                            Exit For
                        End If
                    End If
                Next
                If Not trovato Then
                    ChannelSlots(i).IsEnabled = False
                    ' The status strip is found by the name "info" and is hidden item by item,
                    ' using the same index as the slot.
                    CType(Me.ContentPanel.Controls("info"), StatusStrip).Items(i).Visible = False
                Else
                    ChannelSlots(i).IsEnabled = True
                    CType(Me.ContentPanel.Controls("info"), StatusStrip).Items(i).Visible = True
                End If
            Next
            nSigle = UBound(ChannelSlots)

            ' Each matching control gets its slot number as CommIdListIndex. If two slots hold the
            ' same value, the higher index wins because it is assigned last. For example, with
            ' slots 1 = "A" and 2 = "B", a control matching "B" gets 2.
            For ii = 1 To nSigle
                For Each WC As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(Me.WindowIndex).Values
                    If WC.CtrlAggiornabile Then
                        If WC.DbMisBasePuro_get = ChannelSlots(ii).Value Then
                            WC.CommIdListIndex = ii
                        End If
                    End If
                Next
            Next

        End Sub

    End Class
End Namespace
