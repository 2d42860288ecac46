' Handles mouse, keyboard, activation and resize events for a calibration display window, and
' exposes the bounds of the child form it hosts. Per-window state is read from
' DisplayState.FormStates and DisplayState.ControlCache, both indexed by WindowIndex, and the
' calibration loader's IsActive and IsBusy flags gate several actions. Key presses are throttled
' first. They are then dispatched to editing shortcuts, Tab cycling among potentiometer controls,
' Escape, Delete, Return or digit hotkeys, and finally passed on to the gauge, selection and
' main-module handlers. Activation toggles _backgroundLoaded, which gates bounds logging, while
' size changes go through SyncChildBounds to HandleResize and a workspace redraw. The child-bounds
' members cast ChildForm to the native or Metro form type according to UseMetroStyle, and use
' stored fallback fields when there is no child.
Imports ValsaLix
Imports GallaNor
Imports VallaLin
Imports MelriZa
Imports AppState
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math


Namespace App.Calibration
Partial Friend Class DisplayWindow

    ''' <summary>
    ''' Minimum gap, in Environment.TickCount milliseconds, that HandleKeyDown requires between
    ''' accepted key events; being ReadOnly, it can only be set by a constructor or initializer.
    ''' </summary>
    Private ReadOnly _minKeyInterval As Long


    ''' <summary>
    ''' Handles a mouse press in one of two modes. During area selection the press becomes the
    ''' second corner of the rectangle. Otherwise, when the calibration loader is active and the
    ''' window is not in calibration communication mode, it marks the pointer and reports the
    ''' grid-snapped destination on the status bar.
    ''' </summary>
    Public Sub HandleMouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim pt1 As Point = New Point(e.X, e.Y)
        ' Unzoomed copy of the click, used for the stored selection corners and for grid snapping,
        ' while pt1 keeps the raw zoomed position for drawing.
        Dim pt1approx As Point = New Point(CInt(ToUnzoomedCoordinate(e.X)), CInt(ToUnzoomedCoordinate(e.Y)))

        If (Me._isAreaSelecting) Then
            ' Only the second corner is written here; the first corner is read from the form state
            ' and must already have been set.
            DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto2_areasel = pt1approx.X
            DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto2_areasel = pt1approx.Y

            ' The box is placed at the smaller corner and sized by the absolute differences, so
            ' dragging in any direction gives a positive size. For unzoomed corners (40,10) and
            ' (20,30) it gets left 20, top 10, width 20 and height 20, each then converted to
            ' zoomed pixels.
            Me._selectionBox.SendToBack()
            Me._selectionBox.Top = CInt(ToZoomedCoordinate(MinOfInt(DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto1_areasel, _
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto2_areasel)))

            Me._selectionBox.Left = CInt(ToZoomedCoordinate(MinOfInt(DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto1_areasel, _
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto2_areasel)))

            Me._selectionBox.Width = CInt(ToZoomedCoordinate(Abs(DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto2_areasel - _
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_X_Punto1_areasel)))

            Me._selectionBox.Height = CInt(ToZoomedCoordinate(Abs(DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto2_areasel - _
                DisplayState.FormStates(Me.WindowIndex).Unzoomed_Y_Punto1_areasel)))

        Else

            ' Uses the non-short-circuit And, so both sides are evaluated and
            ' FormStates(WindowIndex) must exist even when the loader is inactive.
            If (ControlConfiguration.CalibrationWindowLoader.IsActive And _
               Not (DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione = _
                    DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE)) Then
                DrawPointerPosition(pt1.X, pt1.Y)
                ' The status text joins a looked-up menu label with the unzoomed click, snapped to
                ' the grid on each axis separately.
                App.Devices.MdiController.ShowStatusMessage(MenuUtilities.MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT") & " " & _
                   DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(pt1approx.X + 0).ToString _
                       & ", " _
                       & DisplayState.FormStates(Me.WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(pt1approx.Y + 0).ToString)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles a key press in stages: it throttles repeats, runs editing shortcuts, dispatches Tab,
    ''' Escape, Delete, Return or digit hotkeys, then forwards the key to the gauge pointer,
    ''' selection and main-module handlers. Only a throttled press skips that last stage; the Exit
    ''' Select branches still reach it.
    ''' </summary>
    Public Sub HandleKeyDown(b As Object, e As KeyEventArgs)

        Dim Tempo As Long
        Tempo = Environment.TickCount()
        'Evita che un tasto premuto troppo velocemente generi troppi eventi
        Dim Limite As Long = Me.LastRefreshTicks + Me._minKeyInterval
        ' The time is stored before the test, so a dropped press also restarts the interval that
        ' the next press is measured against.
        Me.LastRefreshTicks = Tempo
        If Tempo < Limite Then
            Exit Sub
        End If

        ' Undo, redo and copy shortcuts work only while editing is enabled for this window, and
        ' they run before the key switch below, not instead of it.
        If (DisplayState.FormStates(Me.WindowIndex).Modifica_Abilitata) Then

            '-- CTRL + Z ------------------------
            If (e.KeyCode = Windows.Forms.Keys.Z) _
            AndAlso e.Control = True Then
                Undo()
            End If
            '------------------------------------


            If (e.KeyCode = Windows.Forms.Keys.Y) _
            AndAlso e.Control = True Then
                Redo()
            End If

            '-- CTRL + C ------------------------
            If (e.KeyCode = Windows.Forms.Keys.C) _
            AndAlso e.Control = True Then
                ' Ctrl+C here only recomputes the selection bounds; the key still reaches the Case
                ' Else branch below, where it matches no digit hotkey.
                UpdateSelectionBounds()
            End If
            '------------------------------------

        End If

        Select Case e.KeyCode

            Case Windows.Forms.Keys.Tab

                Me.ChildForm_KeyTab()


            ' Escape first cancels any pending loader work. Only when the loader is idle does it
            ' close the value editors or make this window the active tab.
            Case Windows.Forms.Keys.Escape

                If (ControlConfiguration.CalibrationWindowLoader.IsActive _
                    Or _
                   ControlConfiguration.CalibrationWindowLoader.IsBusy) Then

                    ControlConfiguration.CalibrationWindowLoader.ResetPendingState()
                    Exit Select
                End If


                ' With a value editor enabled, the freedom editors are disabled; otherwise this
                ' window is recorded as active in the tab tracker.
                If (Me.HasEnabledValueWriter = True) Then
                    Me.DisableFreedomEditors(Nothing, Nothing, False)
                Else
                    CalibrationOptions.ActiveTabTracker.ActiveWindowIndex = Me.WindowIndex
                End If

                Exit Select

            ' Delete issues the popup delete command only when editing is enabled, no value editor
            ' is open and the loader is neither active nor busy; every other case just leaves the
            ' switch.
            Case Windows.Forms.Keys.Delete
                If (DisplayState.FormStates(Me.WindowIndex).Modifica_Abilitata) Then
                    If Me.HasEnabledValueWriter = False Then
                        If Not (ControlConfiguration.CalibrationWindowLoader.IsActive _
                            Or _
                           ControlConfiguration.CalibrationWindowLoader.IsBusy) Then
                            Me.ExecuteMenuCommand("WINEDITOR_POPUP_DELETE")
                        End If
                        Exit Select
                    End If
                End If

                Exit Select


            ' Return runs the command of the selected control only when exactly one control is
            ' selected; the loop stops at the first selected entry.
            Case Windows.Forms.Keys.Return

                If (Me.CountSelected = 1) Then
                    'OK E' SELEZIONATO UN SINGOLO CONTROLLO ...

                    For Each item As CtrlWinClass In _
                    DisplayState.ControlCache(Me.WindowIndex).Values

                        If (item.Selected) Then
                            'e' QUESTO
                            Me.ExecuteCommand(item)
                            Exit For
                        End If
                    Next
                End If

                Exit Select

            Case Else

                ' Without an open value editor, digit keys act as hotkeys; with one open, keys go
                ' to the focused freedom editor instead.
                If (Me.HasEnabledValueWriter = False) Then

                    'Gestione hotkeys in FORMFASE mode
                    For Each ctrlwin As CtrlWinClass In _
                    DisplayState.ControlCache(Me.WindowIndex).Values

                        ' Controls whose command is disabled are skipped. Each enabled control is
                        ' tested on its own, so two controls that share a shortcut index both run.
                        If (ctrlwin.CommandEnabled) Then 'ATTENZione gestione
                            'solo se abilitati;

                            Dim indice As Integer = ctrlwin.CommandShortCutIndex
                            If (indice > 0) Then


                                ' Only indexes 1 to 9 can match, and each maps to the top-row
                                ' digit key or the numeric-pad key of the same number; for
                                ' example, index 3 fires on D3 or NumPad3.
                                If indice >= 1 AndAlso indice <= 9 Then

                                    Select Case e.KeyCode

                                        Case Windows.Forms.Keys.D1, Windows.Forms.Keys.NumPad1
                                            If (ctrlwin.CommandShortCutIndex = 1) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D2, Windows.Forms.Keys.NumPad2
                                            If (ctrlwin.CommandShortCutIndex = 2) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If


                                        Case Windows.Forms.Keys.D3, Windows.Forms.Keys.NumPad3
                                            If (ctrlwin.CommandShortCutIndex = 3) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D4, Windows.Forms.Keys.NumPad4
                                            If (ctrlwin.CommandShortCutIndex = 4) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D5, Windows.Forms.Keys.NumPad5
                                            If (ctrlwin.CommandShortCutIndex = 5) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D6, Windows.Forms.Keys.NumPad6
                                            If (ctrlwin.CommandShortCutIndex = 6) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D7, Windows.Forms.Keys.NumPad7
                                            If (ctrlwin.CommandShortCutIndex = 7) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D8, Windows.Forms.Keys.NumPad8
                                            If (ctrlwin.CommandShortCutIndex = 8) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                        Case Windows.Forms.Keys.D9, Windows.Forms.Keys.NumPad9
                                            If (ctrlwin.CommandShortCutIndex = 9) Then
                                                Me.ExecuteCommand(ctrlwin)
                                            End If

                                    End Select
                                End If


                            End If

                        End If


                    Next


                Else


                    Try
                        Dim ctrl As System.Windows.Forms.Control

                        ' The key goes to HandleCursorKeys only when the panel's focused control
                        ' has a name starting with EditFreedom. If there is no active control,
                        ' reading Name throws, and the exception is logged and ignored.
                        ctrl = Me.ContentPanel.ActiveControl

                        If (ctrl.Name.StartsWith("EditFreedom")) Then
                            Me.HandleCursorKeys(ctrl, e)
                        End If

                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try


                End If

                Exit Select


        End Select

        ' These three calls run for every press that passed the throttle, whatever the switch
        ' above did.
        Me.AdjustGaugePointer(e.KeyCode)
        Me.ProcessKeyForSelection(e.KeyCode)
        ZenmeRix.MainModule.OnMainKeyDown(b, e)
    End Sub

    ''' <summary>
    ''' Releases of the arrow keys and Tab are matched but take no action, so releasing any key has
    ''' no effect here.
    ''' </summary>
    Public Sub HandleKeyUp(b As Object, e As KeyEventArgs)


        Select Case e.KeyCode

            Case Windows.Forms.Keys.Left
            Case Windows.Forms.Keys.Up
            Case Windows.Forms.Keys.Right
            Case Windows.Forms.Keys.Down


            Case Windows.Forms.Keys.Tab


        End Select

    End Sub

    ''' <summary>
    ''' Moves the selection to the next updatable potentiometer in write order, or to the previous
    ''' one while Shift is held, wrapping around at either end. It acts only when the window is
    ''' fully loaded, Ctrl is up, exactly one control is selected and that control is a
    ''' potentiometer.
    ''' </summary>
    Private Sub ChildForm_KeyTab()

        CommonModuleAC.SuperDebugPrint("ChildForm_KeyTab")

        If Not (DisplayState.FormStates(Me.WindowIndex).
                FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE) Then
            Exit Sub
        End If

        If My.Computer.Keyboard.CtrlKeyDown Then
            Exit Sub
        End If

        ' Runs before the scan, so the order numbers read below are the ones this call leaves.
        ControlConfiguration.CalibrationWindowLoader.RenumberControlOrder(Me.WindowIndex)


        Dim Contatore As Integer
        Dim V_CtrlWinClass As CtrlWinClass = Nothing


        Dim indexCurrentObject As Integer
        ' Counts the selected controls and remembers the last one and its order number; any count
        ' other than one ends the method.
        For Each item As CtrlWinClass In _
        DisplayState.ControlCache(Me.WindowIndex).Values

            If (item.Selected) Then
                V_CtrlWinClass = item
                Contatore += 1
                indexCurrentObject = V_CtrlWinClass.OrdineScritturaPerLogStoreEChart

            End If
        Next


        If (Contatore <> 1) Then
            Exit Sub
        End If

        Select Case V_CtrlWinClass.tipo

            Case CtrlTypeEnum.CTRL_TIPO_POT


                Dim NextBase1 As CtrlWinClass = Nothing

                ' Maps each updatable potentiometer's order number to its cache key;
                ' SortedDictionary keeps the keys ascending, and that order is the cycling order.
                Dim d As New SortedDictionary(Of Integer, Integer)

                For Each k1 As Integer In DisplayState.ControlCache(Me.WindowIndex).Keys
                    Dim z As New CtrlWinClass
                    DisplayState.ControlCache(Me.WindowIndex).TryGetValue(k1, z)

                    If (z.CtrlAggiornabile = True) Then
                        If (z.tipo = CtrlTypeEnum.CTRL_TIPO_POT) Then

                            ' Add throws if two such potentiometers share an order number, so
                            ' those numbers must be unique.
                            d.Add(z.OrdineScritturaPerLogStoreEChart, k1)
                        End If

                    End If
                Next

                ' With fewer than two candidates there is nothing to move to.
                If (d.Keys.Count < 2) Then
                    Exit Sub
                End If

                ' Copy of the sorted order numbers, so they can be indexed by position.
                Dim L As New List(Of Integer)(d.Keys)

                'Se shift premuto, ordine inverso ..
                If My.Computer.Keyboard.ShiftKeyDown Then

                    Dim Found As Boolean
                    Found = False

                    ' Walks the order numbers from highest to lowest, and the entry that follows
                    ' the current one in this walk is the previous potentiometer. With order
                    ' numbers 2, 5 and 9 and the current one at 5, the walk takes 9, then 5 sets
                    ' Found, then 2 is chosen.
                    For k As Integer = d.Count To 1 Step -1

                        Dim K0 As Integer = L(k - 1)
                        If Found Then

                            Try
                                Dim m As Integer
                                d.TryGetValue(K0, m)
                                DisplayState.ControlCache(Me.WindowIndex).TryGetValue(m, NextBase1)


                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                NextBase1 = Nothing
                            End Try
                            Exit For

                        Else
                            If K0 = indexCurrentObject Then
                                Found = True
                            End If
                        End If

                    Next

                    ' No entry followed the current one, either because it was the lowest or
                    ' because it is not among the candidates. The fallback takes the highest order
                    ' number that differs from the current one, so from 2 the selection wraps to
                    ' 9.
                    If NextBase1 Is Nothing Then

                        For k As Integer = d.Count To 1 Step -1

                            Dim K0 As Integer = L(k - 1)
                            If K0 <> indexCurrentObject Then

                                Try
                                    Dim m As Integer
                                    d.TryGetValue(K0, m)
                                    DisplayState.ControlCache(Me.WindowIndex).TryGetValue(m, NextBase1)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                    NextBase1 = Nothing
                                End Try

                                Exit For
                            End If

                        Next


                    End If

                Else

                    Dim Found As Boolean
                    Found = False

                    ' The same search in ascending order finds the next potentiometer: from 5
                    ' among 2, 5 and 9, the result is 9.
                    For k As Integer = 1 To d.Count

                        Dim K0 As Integer = L(k - 1)

                        If Found Then

                            Try
                                Dim m As Integer
                                d.TryGetValue(K0, m)

                                DisplayState.ControlCache(Me.WindowIndex).TryGetValue(m, NextBase1)

                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                NextBase1 = Nothing
                            End Try
                            Exit For


                        Else

                            If K0 = indexCurrentObject Then
                                Found = True
                            End If
                        End If

                    Next

                    ' Wrap-around for the forward direction: from 9, the first order number not
                    ' equal to it is 2. If the selected control was not a candidate, Found never
                    ' became true and this picks the lowest order number.
                    If NextBase1 Is Nothing Then


                        For k As Integer = 1 To d.Count


                            Dim K0 As Integer = L(k - 1)
                            If (K0) <> indexCurrentObject Then

                                Try
                                    Dim m As Integer
                                    d.TryGetValue(K0, m)

                                    DisplayState.ControlCache(Me.WindowIndex).TryGetValue(m, NextBase1)

                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                    NextBase1 = Nothing
                                End Try
                                Exit For

                            End If

                        Next

                    End If


                End If

                ' The move is applied only if the target belongs to this window and is still a
                ' potentiometer.
                If (NextBase1 IsNot Nothing) Then
                    If (NextBase1.windowindex = Me.WindowIndex) Then
                        If (NextBase1.tipo = CtrlTypeEnum.CTRL_TIPO_POT) Then

                            ' The selection flags are swapped before the alignment groups are
                            ' cleared and the selection is redrawn, so the refresh sees only the
                            ' new control as selected.
                            V_CtrlWinClass.Selected = False
                            NextBase1.Selected = True

                            Me.AlignmentGroups.Clear()

                            Me.RefreshSelection(3, False)

                            Try
                                Dim dummyvar As Boolean
                                ' Focus goes to the potentiometer control and then to its cursor;
                                ' a failure in the lookup or in focusing is logged and leaves the
                                ' new selection in place.
                                Dim c As Controllo_tipo_potenziometro = Me.GetPotentiometerControl(NextBase1.MyKeyInCollection, dummyvar)
                                c.Focus()
                                c.MyCursor.Focus()
                            Catch ex As Exception
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                                CommonModuleAC.SuperDebugPrint(ex.Message)
                            End Try

                        End If

                    End If


                End If

        End Select


    End Sub

    ''' <summary>
    ''' On show, the window is activated in the calibration loader, unless the loader is inactive or
    ''' the window is in calibration communication mode.
    ''' </summary>
    Public Sub HandleShown(b As Object, e As EventArgs)
        If (ControlConfiguration.CalibrationWindowLoader.IsActive) Then
            If Not (DisplayState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                ControlConfiguration.CalibrationWindowLoader.ActivateWindow(Me.WindowIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Layout changes refresh the bounds readout only for the native child style, since
    ''' LogChildBounds casts the child to the native form type.
    ''' </summary>
    Public Sub HandleLayoutUpdate(b As Object, e As EventArgs)

        If Me.ChildForm IsNot Nothing Then
            If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                LogChildBounds()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Works like the layout handler, but only while _backgroundLoaded is set; HandleActivate sets
    ''' that flag and HandleDeactivate clears it.
    ''' </summary>
    Public Sub HandleActiveUpdate(b As Object, e As EventArgs)

        If Me._backgroundLoaded Then
            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    LogChildBounds()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the child form's corners and size to the status bar, or hides the status message when
    ''' the window is not a real child. With Left 10, Top 20, Width 200 and Height 100 it shows x1
    ''' 10, y1 20, x2 210, y2 120, dx 200 and dy 100. Callers must make sure the child is the native
    ''' type.
    ''' </summary>
    Public Sub LogChildBounds()

        If Not DisplayState.FormStates(Me.WindowIndex).RealChild Then
            App.Devices.MdiController.HideStatusMessage()
        Else

            App.Devices.MdiController.ShowStatusMessage(" x1: " _
                   & CType(Me.ChildForm, ChildForm_NATIVE).Left.ToString _
                       & " y1: " _
                       & CType(Me.ChildForm, ChildForm_NATIVE).Top.ToString _
                           & " x2: " _
                           & (CType(Me.ChildForm, ChildForm_NATIVE).Left + _
                               CType(Me.ChildForm, ChildForm_NATIVE).Width).ToString _
                               & " y2: " _
                               & (CType(Me.ChildForm, ChildForm_NATIVE).Top + _
                                   CType(Me.ChildForm, ChildForm_NATIVE).Height).ToString _
                                   & " dx: " _
                                   & CType(Me.ChildForm, ChildForm_NATIVE).Width.ToString _
                                       & " dy: " _
                                       & CType(Me.ChildForm, ChildForm_NATIVE).Height.ToString)

        End If
    End Sub

    Public Sub HandleActivate(b As Object, e As EventArgs)
        Me._backgroundLoaded = True
    End Sub
    Public Sub HandleSizeChanged(b As Object, e As EventArgs)
        Me.SyncChildBounds()
    End Sub

    ''' <summary>
    ''' Deactivation stops bounds logging, resyncs the bounds and clears the status bar.
    ''' </summary>
    Public Sub HandleDeactivate(b As Object, e As EventArgs)
        Me._backgroundLoaded = False
        Me.SyncChildBounds()
        App.Devices.MdiController.HideStatusMessage()

    End Sub

    ''' <summary>
    ''' Brings the stored origin in line with the form's child position and resizes when the content
    ''' panel size has changed. It returns early when the origin and size all match; otherwise the
    ''' workspace is redrawn, even if only the origin moved.
    ''' </summary>
    Public Sub SyncChildBounds()

        ' Non-short-circuit And: every comparison is evaluated, so DisplayForms(WindowIndex) and
        ' ContentPanel must both exist.
        If (Me.AreaStartX = _
        DisplayState.DisplayForms(Me.WindowIndex).ChildLeft) And _
                    (Me.AreaStartY = _
        DisplayState.DisplayForms(Me.WindowIndex).ChildTop) And _
                    (Me.LastWidth = _
                     Me.ContentPanel.Width And _
                     Me.LastHeight = _
                     Me.ContentPanel.Height) Then
            Exit Sub
        End If


        Me.AreaStartX = _
        DisplayState.DisplayForms(Me.WindowIndex).ChildLeft
        Me.AreaStartY = _
        DisplayState.DisplayForms(Me.WindowIndex).ChildTop

        ' HandleResize runs only on a size change and only if the hosting surface is visible. That
        ' surface is the native or Metro child form, as chosen by UseMetroStyle, or OtherContent
        ' when there is no child form.
        If (Me.LastWidth <> Me.ContentPanel.Width) _
            Or (Me.LastHeight <> Me.ContentPanel.Height) Then


            If Me.ChildForm IsNot Nothing Then

                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then


                    If (CType(Me.ChildForm, ChildForm_NATIVE).Visible = True) Then
                        HandleResize(True)
                    End If

                Else


                    If (CType(Me.ChildForm, ChildForm_METRO).Visible = True) Then
                        HandleResize(True)
                    End If


                End If


            Else

                If Me.OtherContent IsNot Nothing Then
                    If (Me.OtherContent.Visible) Then
                        Me.HandleResize(True)

                    End If

                End If

            End If


        End If

        DisplayWorkspace.DisplayWorkspaceModule.RedrawWorkspace()


    End Sub

    ''' <summary>
    ''' Captures the content panel into b through TryCaptureImage; returns False without touching b
    ''' when there is no content panel.
    ''' </summary>
    Public Function TryCaptureBitmap(ByRef b As System.Drawing.Bitmap) As Boolean

        If Me.ContentPanel IsNot Nothing Then
            Return Me.TryCaptureImage(Me.ContentPanel, b)
        Else
            Return False
        End If
    End Function

    Public Function HasChildForm() As Boolean

        If Me.ChildForm IsNot Nothing Then
            Return True
        End If

        Return False

    End Function



    ''' <summary>
    ''' Reads and writes the child's top through the native or Metro form type chosen by
    ''' UseMetroStyle; with no child, the getter returns _dragStartY.
    ''' </summary>
    Public Property ChildTop() As Integer
        Get
            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    Return CType(Me.ChildForm, ChildForm_NATIVE).Top

                Else

                    Return CType(Me.ChildForm, ChildForm_METRO).Top


                End If

            Else

                Return Me._dragStartY

            End If

        End Get
        Set(ByVal Value As Integer)

            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    CType(Me.ChildForm, ChildForm_NATIVE).Top = Value
                Else
                    CType(Me.ChildForm, ChildForm_METRO).Top = Value
                End If
            End If
            ' The setter stores the value in _dragStartY even when a child form exists, so the
            ' fallback top follows the last value set.
            Me._dragStartY = Value

        End Set
    End Property


    ''' <summary>
    ''' Bottom edge of the child, or, without one, _dragStartY plus _fallbackHeight; for example, 50
    ''' and 120 give 170.
    ''' </summary>
    Public Function GetChildBottom() As Integer

        If Me.ChildForm IsNot Nothing Then
            If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                Return CType(Me.ChildForm, ChildForm_NATIVE).Bottom
            Else
                Return CType(Me.ChildForm, ChildForm_METRO).Bottom
            End If
        Else
            Return Me._dragStartY + Me._fallbackHeight
        End If

    End Function


    ''' <summary>
    ''' Unlike ChildTop, the setter updates _dragStartX only when there is no child form, so the
    ''' fallback left keeps its old value while a child exists.
    ''' </summary>
    Public Property ChildLeft() As Integer
        Get
            If Me.ChildForm IsNot Nothing Then

                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    Return CType(Me.ChildForm, ChildForm_NATIVE).Left
                Else
                    Return CType(Me.ChildForm, ChildForm_METRO).Left
                End If

            Else

                Return Me._dragStartX
            End If

        End Get
        Set(ByVal Value As Integer)

            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    CType(Me.ChildForm, ChildForm_NATIVE).Left = Value
                Else
                    CType(Me.ChildForm, ChildForm_METRO).Left = Value
                End If
            Else
                Me._dragStartX = Value
            End If

        End Set
    End Property


    ''' <summary>
    ''' Right edge of the child, or _dragStartX plus _fallbackWidth when there is none.
    ''' </summary>
    Public Function GetChildRight() As Integer

        If Me.ChildForm IsNot Nothing Then
            If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                Return CType(Me.ChildForm, ChildForm_NATIVE).Right
            Else
                Return CType(Me.ChildForm, ChildForm_METRO).Right
            End If
        Else
            Return Me._dragStartX + Me._fallbackWidth
        End If

    End Function

    ''' <summary>
    ''' Width and height follow the same pattern, with _fallbackWidth and _fallbackHeight holding
    ''' the size when no child form exists.
    ''' </summary>
    Public Property ChildWidth() As Integer
        Get
            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    Return CType(Me.ChildForm, ChildForm_NATIVE).Width
                Else
                    Return CType(Me.ChildForm, ChildForm_METRO).Width
                End If

            Else

                Return Me._fallbackWidth
            End If

        End Get
        Set(ByVal Value As Integer)

            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    CType(Me.ChildForm, ChildForm_NATIVE).Width = Value
                Else
                    CType(Me.ChildForm, ChildForm_METRO).Width = Value
                End If
            Else
                Me._fallbackWidth = Value
            End If

        End Set
    End Property


    Public Property ChildHeight() As Integer
        Get

            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    Return CType(Me.ChildForm, ChildForm_NATIVE).Height
                Else
                    Return CType(Me.ChildForm, ChildForm_METRO).Height
                End If

            Else

                Return Me._fallbackHeight

            End If

        End Get
        Set(ByVal Value As Integer)


            If Me.ChildForm IsNot Nothing Then
                If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                    CType(Me.ChildForm, ChildForm_NATIVE).Height = Value
                Else
                    CType(Me.ChildForm, ChildForm_METRO).Height = Value
                End If
            Else

                Me._fallbackHeight = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Repaints the child form through its concrete type, or OtherContent when there is no child
    ''' form.
    ''' </summary>
    Public Sub RefreshChild()

        If Me.ChildForm IsNot Nothing Then

            If (CalibrationOptions.ActiveTabTracker.UseMetroStyle = False) Then
                CType(Me.ChildForm, ChildForm_NATIVE).Refresh()
            Else
                CType(Me.ChildForm, ChildForm_METRO).Refresh()
            End If

        Else
            Me.OtherContent.Refresh()

        End If

    End Sub

End Class
End Namespace
