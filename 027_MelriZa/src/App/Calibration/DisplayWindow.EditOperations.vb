' Handles the editing side of a calibration display window. It asks whether to save before the
' window's content changes, and shows an inline text box and an optional slider for editing one
' control's value, then hides them again. It also reloads database values into controls with undo
' and redo snapshots, and starts the destination and selection-drag modes. Inline editors are kept
' in _editorsByKey under each control's MyKeyInCollection; they are built once and later only
' refreshed, repositioned, shown or hidden. Undo and redo snapshots share the window's
' OperationIndex, so PushUndoState runs before a change, PushRedoState after it, and PopUndoState
' reverts a failed change, while the destination and drag modes coordinate through the loader's
' Level, IsBusy and IsActive flags.
Imports VallaLin
Imports MelriZa
Imports GallaNor

Namespace App.Calibration
    Partial Friend Class DisplayWindow

        'Undo/Redo COLLECTION

        '----------------- gestione editing valore---------------------------------

        '--------------- fine gestione editing valori -----------------------------
        Public Sub ConfirmSaveBeforeChange(ByVal soloCalibrazione As Boolean, ByRef annulla As Boolean)
            ' Decides whether unsaved changes must be confirmed and reports through annulla
            ' whether the caller should abort. annulla becomes True only when the user picks
            ' Cancel, and Cancel is offered only when the loader is not dirty and OtherContent is
            ' Nothing.
            Dim sinistra, alto, larghezza, altezza As Integer
            annulla = False
            ' The bounds check runs only when nothing is marked modified yet and either all
            ' content is considered or the window is in calibration mode. And and Or do not
            ' short-circuit here, so every operand is evaluated.
            If Not DataModified And (Not soloCalibrazione Or
                 AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione =
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                Dim estensione As String
                ' The stored bounds are read from the database file whose extension depends on the
                ' mode: path P and name N give P\N.CDB in calibration mode and P\N.WDB otherwise.
                Select Case (AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione)
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        estensione = ".CDB"
                    Case Else
                        estensione = ".WDB"
                End Select

                Dim bb = ControlConfiguration.CalibrationWindowLoader.TryReadWindowBounds(
                Trim(AppState.DisplayState.FormStates(WindowIndex).Databasepath) & "\" &
                Trim(AppState.DisplayState.FormStates(WindowIndex).DatabaseName) &
                estensione, sinistra, alto, larghezza, altezza)

                ' If the bounds cannot be read from the file, a moved or resized window is not
                ' detected and nothing is marked.
                If bb Then
                    ' Any difference between the saved and current child geometry counts as a
                    ' change. In calibration mode RelocateDatabase is called at once without
                    ' asking; otherwise DataModified is set so the prompt below appears.
                    If Not (alto = AppState.DisplayState.DisplayForms(WindowIndex).ChildTop()) Or
                    Not (sinistra = AppState.DisplayState.DisplayForms(WindowIndex).ChildLeft()) Or
                    Not (altezza = AppState.DisplayState.DisplayForms(WindowIndex).ChildHeight()) Or
                    Not (larghezza = AppState.DisplayState.DisplayForms(WindowIndex).ChildWidth()) Then
                        If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione =
                             DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            ControlConfiguration.CalibrationWindowLoader.RelocateDatabase(WindowIndex, False, False)
                        Else
                            DataModified = True
                        End If
                    End If
                End If

            End If

            ' A frozen window never prompts, even with modified data.
            If DataModified And Not AppState.DisplayState.FormStates(WindowIndex).Frozen Then
                Dim bottone As MsgBoxResult

                Dim bottoni As MsgBoxStyle
                ' With a dirty loader or OtherContent present, the user can only answer Yes or No,
                ' so annulla cannot become True on this path.
                If ControlConfiguration.CalibrationWindowLoader.IsDirty Or Not OtherContent Is Nothing Then
                    bottoni = MsgBoxStyle.YesNo
                Else
                    bottoni = MsgBoxStyle.YesNoCancel
                End If


                ' The caption in parentheses is passed as extra text for the message; with neither
                ' ChildForm nor OtherContent the array stays empty.
                Dim valoreiniziale As String()
                valoreiniziale = {}
                If Not ChildForm Is Nothing Then
                    If Not CalibrationOptions.ActiveTabTracker.IsEnabled Then
                        valoreiniziale = {" (" & _captionText & ")"}
                    Else
                        valoreiniziale = {" (" & _captionText & ")"}
                    End If
                Else
                    If Not OtherContent Is Nothing Then
                        valoreiniziale = {" (" & _captionText & ")"}
                    End If
                End If

                bottone =
                    Global.Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm,
                                                                App.Devices.MdiController.LanguageDataSet,
                                                                App.Devices.MdiController.MenuDataSet,
                                                                AppState.DisplayState.TitleText, bottoni, 9, valoreiniziale)

                ' Only Yes triggers RelocateDatabase; No leaves the data as it is and lets the
                ' caller continue.
                If bottone = MsgBoxResult.Yes Then
                    ControlConfiguration.CalibrationWindowLoader.RelocateDatabase(WindowIndex, False, False)
                End If

                If bottone = MsgBoxResult.Cancel Then
                    annulla = True
                End If
            End If
        End Sub

        Public Sub ShowEditorForControl(ByRef ctrl As CtrlWinClass)
            ' Opens the inline editor for one control: a text box over the control's value area
            ' and, when type and settings allow, a slider just above or below the control. The
            ' first call for a key builds and wires both editors; later calls only refresh,
            ' reposition and show them.
            Dim dispo1 As New Rectangle,
                dispo2 As New Rectangle
            Dim trovatoMisura As Boolean
            'Flag che indica se è stata reimpostata la casella del valore di un controllo già esistente
            Dim flag_modifica_valore_attivata As Boolean = False

            ctrl.SmoothingLevel = 0
            ' Edit mode is toggled off only when it is enabled, since ToggleEditMode flips the
            ' state; StartSelectionDrag uses the reverse check to turn it back on.
            DisplayControl.DisplayWindowManager.HideDisplay(True)
            If AppState.DisplayState.FormStates(WindowIndex).Modifica_Abilitata Then
                ToggleEditMode()
            End If
            ClearSelection()
            Call RefreshSelection(3, False)
            Dim linea_var As Controllo_tipo_misura = GetMeasureControl(ctrl.MyKeyInCollection, trovatoMisura)

            ' dispo1 holds the measure control's bounds. dispo2 takes its X from MyValue.Right,
            ' not MyValue.Left, and that X is what shifts the text box horizontally below.
            dispo1.X = linea_var.Left
            dispo1.Y = linea_var.Top
            dispo1.Width = linea_var.Width
            dispo1.Height = linea_var.Height

            dispo2.X = linea_var.MyValue.Right
            dispo2.Y = linea_var.MyValue.Top
            dispo2.Width = linea_var.MyValue.Width
            dispo2.Height = linea_var.MyValue.Height

            ' The font is scaled by the window's control ratio; for example, a 10 pt control font
            ' with a ratio of 1.5 gives a 15 pt editor font.
            Dim myfont As New Font(family:=ctrl.ControlFont.FontFamily,
                                   emSize:=ctrl.ControlFont.Size * AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio)

            ' mytrovatoInDictionary becomes True only when the key was missing and a new
            ' ValueWriterClass was just created and added; it selects the one-time setup below.
            Dim mytrovatoInDictionary As Boolean = False
            Dim mytrovatoValueWriter As ValueWriterClass = Nothing
            If Not _editorsByKey.TryGetValue(ctrl.MyKeyInCollection, mytrovatoValueWriter) Then
                mytrovatoValueWriter = New ValueWriterClass(ctrl.MyKeyInCollection)
                _editorsByKey.Add(ctrl.MyKeyInCollection, mytrovatoValueWriter)
                mytrovatoInDictionary = True
            End If

            mytrovatoValueWriter.Enabled = True

            Dim editBox As TextBox = _editorsByKey.Item(ctrl.MyKeyInCollection).EditFreedomTextBox

            Dim mySliderX As Controllo_SliderDouble2 = _editorsByKey.Item(ctrl.MyKeyInCollection).EditFreedomSlider

            ' For a reused editor, a hidden text box gets the new font (the old one is disposed)
            ' and fresh text, which also makes the slider value refresh later. A text box that is
            ' already visible keeps its font and text, so the unused new font is disposed here.
            If mytrovatoInDictionary = False Then
                If Not (editBox.Visible) Then
                    Dim oldFont As Font = editBox.Font
                    editBox.Font = myfont
                    If oldFont IsNot Nothing Then oldFont.Dispose()
                    editBox.Text = linea_var.MyValueText
                    flag_modifica_valore_attivata = True
                Else
                    myfont.Dispose()
                End If
            Else
                ' One-time setup of a new text box. Handlers are attached only on this path, so
                ' reusing the editor never attaches them twice, and the whole text is selected so
                ' that typing replaces the value.
                editBox.Name = "EditFreedom" & ctrl.MyKeyInCollection
                editBox.TabStop = False
                editBox.Visible = False
                editBox.ForeColor = Drawing.Color.White
                editBox.BackColor = Drawing.Color.Blue
                editBox.Font = myfont
                editBox.Text = linea_var.MyValueText

                AddHandler editBox.DoubleClick, AddressOf OnTagTextBoxValidating
                AddHandler editBox.KeyPress, AddressOf OnTextBoxKeyPress
                AddHandler editBox.KeyDown, AddressOf HandleCursorKeys
                AddHandler editBox.KeyUp, AddressOf OnEditorKeyDown
                AddHandler editBox.TextChanged, AddressOf OnEditorLeave

                AddHandler editBox.MouseWheel, AddressOf OnMouseWheel

                AddHandler editBox.MouseDown, AddressOf OnEditorMouseDown

                editBox.SelectionStart = 0
                editBox.SelectionLength = editBox.TextLength

                editBox.Tag = ctrl.MyKeyInCollection ' la chiave per identificare i dati
            End If

            ' The box is placed at the control's origin plus dispo2's offset and sized to the
            ' value area. For example, control Left 100 and MyValue.Right 40 give Left 140. Each
            ' property is assigned only when it differs.
            If Not (editBox.Left = dispo1.Left + dispo2.Left) Then editBox.Left = dispo1.Left + dispo2.Left
            If Not (editBox.Top = dispo1.Top + dispo2.Top) Then editBox.Top = dispo1.Top + dispo2.Top
            If Not (editBox.Width = dispo2.Width) Then editBox.Width = dispo2.Width
            If Not (editBox.Height = dispo2.Height) Then editBox.Height = dispo2.Height

            ' The box reference is written back, but it is added to ContentPanel only for a new
            ' editor; a reused one was added on creation and leaves the panel only through
            ' RemoveEditorsForKey.
            _editorsByKey.Item(ctrl.MyKeyInCollection).EditFreedomTextBox = editBox

            If mytrovatoInDictionary Then ContentPanel.Controls.Add(editBox)

            editBox.BringToFront()

            editBox.Visible = True

            editBox.BringToFront()

            editBox.Select()

            ' The refresh timer runs while an editor is open; DisableFreedomEditors stops it and
            ' clears _pendingWrites.
            _refreshTimer.Enabled = True

            ' CONTROLLO SE ABILITARE LO SLIDER
            Dim abilitaSlider As Boolean
            ' Slider eligibility depends on RepresentationAndControlType. Types 512, 768 and 1280
            ' need a non-empty DbMisBasePuro_get and a filtered byte count of 1, 2, 4 or 8 from
            ' the first server node. Types 0 and 256 need a DtbELFVarType other than 3. Type 1024
            ' and every other value get no slider.
            abilitaSlider = False
            Dim riposizionamentoY As Integer
            Select Case ctrl.RepresentationAndControlType
                Case 512, 768, 1280
                    If ctrl.DbMisBasePuro_get <> "" Then
                        Dim bite = App.Devices.MdiController.ServerNodes(0).
                                    ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrl, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).ElfOriented)
                        Select Case bite
                            Case 1, 2, 4, 8
                                abilitaSlider = True
                            Case Else
                                abilitaSlider = False
                        End Select
                    End If
                Case 1024
                    abilitaSlider = False

                Case 0, 256
                    If ctrl.DtbELFVarType <> 3 Then
                        abilitaSlider = True
                    End If

                Case Else
                    abilitaSlider = False

            End Select

            ' gestione flag slider
            If abilitaSlider Then
                ' An eligible control then needs its own SliderEnabled when CustomSliderManagement
                ' is set, or a global BaseDelay of 1 otherwise. For example, with custom
                ' management off and BaseDelay 2, the slider stays hidden.
                If Not ctrl.CustomSliderManagement Then
                    abilitaSlider = (AppState.DisplayState.BaseDelay = 1)
                Else
                    abilitaSlider = ctrl.SliderEnabled
                End If
            End If

            ' A reused slider only has its value refreshed, and only when the text box was
            ' reinitialised above. A new slider is named, bound to this window, hidden and wired
            ' once.
            If Not mytrovatoInDictionary Then
                If flag_modifica_valore_attivata Then
                    mySliderX.SetSlidingFreedomValueDouble(ctrl.Dato_ING_Scaled)
                End If
            Else
                'Slider-----------
                mySliderX.Name = "Slif" & ctrl.MyKeyInCollection
                mySliderX.SetWindowIndexAndControlKey(WindowIndex)
                mySliderX.TabStop = False
                mySliderX.Visible = False
                AddHandler mySliderX.SD_MySlider_KeyPress, AddressOf OnSliderKeyPress
                AddHandler mySliderX.SD_MySlider_ValueChanged, AddressOf OnSliderFreedomChanged
                AddHandler mySliderX.GotFocus, AddressOf OnSliderGotFocus
                AddHandler mySliderX.SD_MySlider_GotFocus, AddressOf OnSliderInnerGotFocus
                AddHandler mySliderX.LostFocus, AddressOf OnSliderLeave

                ' A new slider can be shown only if its range can be set; otherwise it stays
                ' hidden and gets no initial value.
                If Not mySliderX.SetSlidingFreedomMinMaxDouble() Then
                    abilitaSlider = False
                Else
                    mySliderX.SetSlidingFreedomValueDouble(ctrl.Dato_ING_Scaled)
                End If

            End If

            ' The slider is aligned with the control's left edge and placed one pixel above it, or
            ' one pixel below when that would give a negative Top. For example, control Top 10 and
            ' slider height 20 give 10 - 20 - 1 = -11, so Top becomes 10 + control height + 1.
            mySliderX.Left = dispo1.Left
            riposizionamentoY = mySliderX.Top
            If Not (riposizionamentoY = dispo1.Top - mySliderX.Height - 1) Then riposizionamentoY = dispo1.Top - mySliderX.Height - 1
            If riposizionamentoY < 0 Then riposizionamentoY = dispo1.Top + dispo1.Height + 1
            If Not (mySliderX.Top = riposizionamentoY) Then mySliderX.Top = riposizionamentoY
            ' The width follows the control but has a minimum of 100; for example, a 60-wide
            ' control gets a 100-wide slider.
            If Not (mySliderX.Width = dispo1.Width) Then mySliderX.Width = dispo1.Width
            If mySliderX.Width < 100 Then mySliderX.Width = 100
            _editorsByKey.Item(ctrl.MyKeyInCollection).EditFreedomSlider = mySliderX

            If mytrovatoInDictionary Then ContentPanel.Controls.Add(mySliderX)

            mySliderX.BringToFront()

            ' Visibility comes from the final eligibility, so a slider left visible by an earlier
            ' call is hidden when the control no longer qualifies.
            If Not (mySliderX.Visible = abilitaSlider) Then mySliderX.Visible = abilitaSlider

            mySliderX.BringToFront()
        End Sub

        Public Sub DisableFreedomEditors(Optional ByVal mykeyungEditFreedomDisable As CtrlWinClass = Nothing,
                                         Optional ByVal mykeyungEditFreedomDisable2 As CtrlWinClass = Nothing,
                                         Optional ByVal forzaPulizia As Boolean = False)

            ' Hides inline editors. The first argument's editors are always disabled, the second's
            ' are left untouched, and the rest are disabled unless the control keeps its slider
            ' itself. With forzaPulizia, every found editor is disabled and removed from the panel
            ' and the dictionary. The timer is stopped and pending writes dropped even when no
            ' editor is enabled.
            _refreshTimer.Enabled = False
            _pendingWrites.Clear()
            Dim chiavecontrollo As String
            chiavecontrollo = ""
            If Not mykeyungEditFreedomDisable Is Nothing Then
                chiavecontrollo = mykeyungEditFreedomDisable.MyKeyInCollection
            End If

            Dim chiavecontrollo2 As String
            chiavecontrollo2 = ""
            If Not mykeyungEditFreedomDisable2 Is Nothing Then
                chiavecontrollo2 = mykeyungEditFreedomDisable2.MyKeyInCollection
            End If

            If Not HasEnabledValueWriter() Then
                Exit Sub
            End If

            ' The keys are copied to a list because RemoveEditorsForKey deletes entries during the
            ' loop, and changing a Dictionary while enumerating its Keys throws.
            Dim Keys As List(Of String) = _editorsByKey.Keys.ToList()

            For Each chiave As String In Keys
                Dim trovato As Boolean = False

                ' Keys whose control FindCtrlByKey cannot find are skipped, and their editors are
                ' left as they are.
                Dim nuovochiave = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(chiave, trovato)

                If trovato Then

                    If forzaPulizia Then ' forza la pulitura di tutto e si riazzera la collezione
                        _editorsByKey.Item(chiave).disabilitaOggettiFreedomAssociatiAlControllo()
                        RemoveEditorsForKey(chiave)
                    ElseIf chiave = chiavecontrollo Then
                        _editorsByKey.Item(chiave).disabilitaOggettiFreedomAssociatiAlControllo()

                    ElseIf chiave <> chiavecontrollo2 Then
                        ' Full disabling applies unless the control has both
                        ' CustomSliderManagement and SliderNonAutomaticDisabling. For such a
                        ' control, a visible slider stays on screen and only the text box is
                        ' hidden; a hidden slider means both editors are disabled as usual.
                        If Not nuovochiave.CustomSliderManagement Or Not nuovochiave.SliderNonAutomaticDisabling Then

                            _editorsByKey.Item(chiave).disabilitaOggettiFreedomAssociatiAlControllo()
                        Else
                            ' se lo slider è visibile si nasconde solo la casella di testo
                            Dim disablenormal As Boolean = True

                            Dim sliderControllo = _editorsByKey.Item(chiave).EditFreedomSlider
                            If sliderControllo.Visible Then
                                disablenormal = False
                                _editorsByKey.Item(chiave).EditFreedomTextBox.Visible = False
                            End If

                            If disablenormal Then
                                _editorsByKey.Item(chiave).disabilitaOggettiFreedomAssociatiAlControllo()
                            End If
                        End If

                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Detaches both editors from ContentPanel before dropping the dictionary entry, so a later
        ''' ShowEditorForControl builds and adds them afresh.
        ''' </summary>
        Private Sub RemoveEditorsForKey(ByVal chiave As String)
            ContentPanel.Controls.Remove(_editorsByKey.Item(chiave).EditFreedomTextBox)
            ContentPanel.Controls.Remove(_editorsByKey.Item(chiave).EditFreedomSlider)
            _editorsByKey.Remove(chiave)
        End Sub

        ''' <summary>
        ''' Reloads database values into selected controls when selezionati is True and into
        ''' controls flagged AlignToDB when allineaDb is True. With no selection and selezionati
        ''' True it returns at once; with only allineaDb it still proceeds.
        ''' </summary>
        Public Sub ApplySelectionChanges(ByVal selezionati As Boolean, ByVal allineaDb As Boolean)
            If Not HasSelection() Then
                If selezionati Then
                    Exit Sub
                End If
            End If
            Dim f7wrwer As Boolean = False
            Dim direDBhassuccess As Boolean = False
            For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                ' And binds tighter than Or, so this reads (Selected And selezionati) Or
                ' (AlignToDB And allineaDb).
                If ctrl.Selected And selezionati Or ctrl.AlignToDB And allineaDb Then
                    ' The undo snapshot is pushed before the change and popped again if
                    ' ApplyControlDatabaseValues reports failure, so undo entries exist only for
                    ' controls that were actually updated.
                    PushUndoState(ctrl)
                    Dim ecolist As Boolean = False
                    ControlConfiguration.CalibrationWindowLoader.ApplyControlDatabaseValues(ctrl, False, ecolist)
                    If ecolist Then
                        direDBhassuccess = True
                    End If


                    If ecolist Then
                        ' qui resetta le larghezze dei testi
                        ctrl.LarghezzaTesto1 = 0
                        ctrl.LarghezzaTesto2 = 0
                        ctrl.LarghezzaTestoV = 0

                        Select Case ctrl.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                DeviceLink.DeviceLinkModule.ConfigurePotRange(WindowIndex, ctrl)
                            Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                                BitSequenceConversion.BitSequenceHelper.ComputeGaugeTicks(WindowIndex, ctrl)
                        End Select

                        Dim esitoPosiziona As Boolean = False
                        PlaceControl(True, ctrl, -1, esitoPosiziona, True, True, False)

                        Select Case ctrl.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                UpdateAddressTitle(ctrl, False, f7wrwer)
                        End Select
                        ' The redo snapshot is taken after placement, under the same
                        ' OperationIndex as the matching undo snapshot.
                        PushRedoState(ctrl)
                    Else
                        PopUndoState()
                    End If
                End If
            Next

            ' The window-wide refresh, reconnect, DataModified flag and refit run once after the
            ' loop, and only if at least one control was updated.
            If direDBhassuccess Then

                AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()

                ControlConfiguration.CalibrationWindowLoader.RefreshCommunicationSlots(WindowIndex)
                Call DeviceLink.DeviceLinkModule.ReconnectIfNeeded()

                UpdateStatusItems()

                DataModified = True

                If selezionati Then
                    AlignmentGroups.Clear()

                    Call RefreshSelection(3, False)
                End If

                Dim zoomfactor As Single = 1
                Call ComputeFitRatio(True, False, zoomfactor)

                Call SelectStackedControls(True)

            End If

        End Sub

        ''' <summary>
        ''' Advances OperationIndex by one and stores a clone of the control in SelectedControls,
        ''' keyed by that index as text. Entries from the new index to the end are removed first, so
        ''' history past the current point is dropped. For example, with 5 entries and index 2, the
        ''' index becomes 3, positions 5, 4 and 3 are removed, and the snapshot is added with key
        ''' "3", because Trim strips the leading space Str gives positive numbers.
        ''' </summary>
        Public Sub PushUndoState(ByVal ctrl As CtrlWinClass) ' aggiunge l'elemento appena modificato alla logica di undo

            AppState.DisplayState.FormStates(WindowIndex).OperationCounter = CType(AppState.DisplayState.FormStates(WindowIndex).OperationIndex + 1, Short)
            AppState.DisplayState.FormStates(WindowIndex).OperationIndex = AppState.DisplayState.FormStates(WindowIndex).OperationCounter
            Dim dispo As UndoRedoClass
            dispo = New UndoRedoClass()
            dispo.CtrlWinCfg = CType(ctrl.Clone(), CtrlWinClass)
            Dim i As Integer
            For i = SelectedControls.Count To AppState.DisplayState.FormStates(WindowIndex).OperationIndex Step -1
                SelectedControls.Remove(i)
            Next i
            SelectedControls.Add(dispo, Trim(Str(AppState.DisplayState.FormStates(WindowIndex).OperationIndex)))
        End Sub

        ''' <summary>
        ''' Reverses PushUndoState by removing the last snapshot and decrementing OperationIndex;
        ''' the last entry is expected to be the one just pushed.
        ''' </summary>
        Public Sub PopUndoState()
            SelectedControls.Remove(SelectedControls.Count)
            AppState.DisplayState.FormStates(WindowIndex).OperationCounter = CType(AppState.DisplayState.FormStates(WindowIndex).OperationIndex - 1, Short)
            AppState.DisplayState.FormStates(WindowIndex).OperationIndex = AppState.DisplayState.FormStates(WindowIndex).OperationCounter
        End Sub

        ''' <summary>
        ''' Stores a clone under the current OperationIndex in PendingKeys without advancing it, so
        ''' it pairs with the undo snapshot pushed before the change. Entries from that index to the
        ''' end are removed first. If Add still fails, for example on a key already present, the
        ''' error is only printed and the redo entry is lost.
        ''' </summary>
        Public Sub PushRedoState(ByVal ctrl As CtrlWinClass) ' aggiunge l'elemento appena modificato alla logica redo
            Dim dispo As UndoRedoClass = New UndoRedoClass()
            dispo.CtrlWinCfg = CType(ctrl.Clone(), CtrlWinClass)

            Dim i As Integer
            For i = PendingKeys.Count To AppState.DisplayState.FormStates(WindowIndex).OperationIndex Step -1
                PendingKeys.Remove(i)
            Next i
            Try
                PendingKeys.Add(dispo, Trim(Str(AppState.DisplayState.FormStates(WindowIndex).OperationIndex)))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' When something is selected, enters destination level 3. The loader is marked busy, which
        ''' makes StartSelectionDrag exit, the move button is hidden, and the status bar asks for a
        ''' destination control. The Four and Five variants differ only in the level.
        ''' </summary>
        Public Sub SetDestinationModeThree()
            If Not HasSelection() Then
                Exit Sub
            End If

            ControlConfiguration.CalibrationWindowLoader.Level = 3
            ControlConfiguration.CalibrationWindowLoader.IsBusy = True
            SetMoveButtonVisible(False)
            App.Devices.MdiController.ShowStatusMessage(MenuUtilities.MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
        End Sub

        Public Sub SetDestinationModeFour()
            If Not HasSelection() Then
                Exit Sub
            End If
            ControlConfiguration.CalibrationWindowLoader.Level = 4
            ControlConfiguration.CalibrationWindowLoader.IsBusy = True
            SetMoveButtonVisible(False)
            App.Devices.MdiController.ShowStatusMessage(MenuUtilities.MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
        End Sub

        Public Sub SetDestinationModeFive()
            If Not HasSelection() Then
                Exit Sub
            End If
            ControlConfiguration.CalibrationWindowLoader.Level = 5
            ControlConfiguration.CalibrationWindowLoader.IsBusy = True
            SetMoveButtonVisible(False)
            App.Devices.MdiController.ShowStatusMessage(MenuUtilities.MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
        End Sub

        ''' <summary>
        ''' Resets the Level and IsBusy values set by the SetDestinationMode methods, shows the move
        ''' button and hides the status message, then calls AlignSelectedLeft with ctrl.
        ''' BeginControlResize and BeginControlCopy do the same before calling AlignSelectedTop or
        ''' MatchSelectedSizes.
        ''' </summary>
        Public Sub BeginAlignLeft(ByVal ctrl As CtrlWinClass)
            ControlConfiguration.CalibrationWindowLoader.Level = 0
            ControlConfiguration.CalibrationWindowLoader.IsBusy = False
            SetMoveButtonVisible(True)
            App.Devices.MdiController.HideStatusMessage()
            AlignSelectedLeft(ctrl)
        End Sub

        Public Sub BeginControlResize(ByVal ctrl As CtrlWinClass)
            ControlConfiguration.CalibrationWindowLoader.Level = 0
            ControlConfiguration.CalibrationWindowLoader.IsBusy = False
            SetMoveButtonVisible(True)
            App.Devices.MdiController.HideStatusMessage()
            AlignSelectedTop(ctrl)
        End Sub

        Public Sub BeginControlCopy(ByVal ctrl As CtrlWinClass)
            ControlConfiguration.CalibrationWindowLoader.Level = 0
            ControlConfiguration.CalibrationWindowLoader.IsBusy = False
            SetMoveButtonVisible(True)
            App.Devices.MdiController.HideStatusMessage()
            MatchSelectedSizes(ctrl)
        End Sub

        ''' <summary>
        ''' Starts dragging the current selection, but returns without effect in calibration mode,
        ''' during an area selection, or while the loader is active or busy. Selected controls are
        ''' hidden, the selection rectangle is shown in their place and its edges are stored in the
        ''' loader's Mode. Level 1 and IsActive are then set, so later calls exit until those flags
        ''' are cleared.
        ''' </summary>
        Public Sub StartSelectionDrag()

            If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione =
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Exit Sub
            End If
            If _isAreaSelecting Then
                Exit Sub
            End If
            If ControlConfiguration.CalibrationWindowLoader.IsActive Then
                Exit Sub
            End If
            If ControlConfiguration.CalibrationWindowLoader.IsBusy Then
                Exit Sub
            End If ' Se è in corso il ridimensionamento allora esci
            ' ResetSelection runs before the selection test, so the test sees its result.
            ResetSelection()
            If Not HasSelection() Then
                Exit Sub
            End If

            Dim xx, yy, w, h As Integer

            Dim x_ini, y_ini As Single
            For Each temp As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                If temp.Selected Then
                    Dim control_once = New Control
                    Dim esito_f1 As Boolean
                    TryGetControl(temp.MyKeyInCollection, esito_f1, control_once)
                    If esito_f1 Then
                        control_once.Visible = False
                    End If
                End If
            Next

            AlignmentGroups.Clear()
            ClearEditState()
            GetSelectionBounds(xx, yy, w, h)

            For Each temp As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                If temp.Selected Then
                    ' Each selected control stores its unzoomed offset from the selection's
                    ' top-left corner. The corner is unzoomed, then scaled by DefaultPageRows
                    ' horizontally and DefaultColumnCount vertically before subtraction. For
                    ' example, if the corner unzooms to 10 and DefaultPageRows is 2, a control at
                    ' unzoomed X 50 gets an offset of 30.
                    x_ini = ToUnzoomedCoordinate(xx)
                    y_ini = ToUnzoomedCoordinate(yy)
                    temp.unzoomed_dx_vertice_selezione = temp.ControlUnzoomedXPosition - CInt(x_ini * App.Devices.MdiController.DefaultPageRows)
                    temp.unzoomed_dy_vertice_selezione = temp.ControlUnzoomedYPosition - CInt(y_ini * App.Devices.MdiController.DefaultColumnCount)
                End If
            Next

            _selectionBox.Left = xx
            _selectionBox.Top = yy
            _selectionBox.Width = w
            _selectionBox.Height = h

            ' The loader receives the current scale ratio, the selection rectangle and this
            ' window's index for the drag.
            ControlConfiguration.CalibrationWindowLoader.ScaleFactor = AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
            ControlConfiguration.CalibrationWindowLoader.Mode.Left = xx
            ControlConfiguration.CalibrationWindowLoader.Mode.Top = yy
            ControlConfiguration.CalibrationWindowLoader.Mode.Bottom = yy + h
            ControlConfiguration.CalibrationWindowLoader.Mode.Right = xx + w

            ControlConfiguration.CalibrationWindowLoader.PendingWindowIndex = WindowIndex

            ' SendToBack followed by Show leaves the rectangle visible but behind the other
            ' controls in its container.
            _selectionBox.SendToBack()
            Call _selectionBox.Show()

            ControlConfiguration.CalibrationWindowLoader.Level = 1
            ControlConfiguration.CalibrationWindowLoader.IsActive = True

            'Cambio stato indicatore della barra di stato----------------
            App.Devices.MdiController.ShowStatusMessage(MenuUtilities.MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT"))

            ' Edit mode is turned on if it was off, the reverse of the check in
            ' ShowEditorForControl.
            If Not AppState.DisplayState.FormStates(WindowIndex).Modifica_Abilitata Then
                ToggleEditMode()
            End If
        End Sub

    End Class
End Namespace
