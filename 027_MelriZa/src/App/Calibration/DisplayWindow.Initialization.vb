' Sets up and runs one display/calibration window: InitializeWindow builds the window's hidden
' helper controls, tracking collections and drawing styles on ContentPanel, and it must run before
' the handlers here that use them. The slider and editor handlers find the matching control
' definition by key and either queue a write, send a command or close editors. HandleResize,
' UpdateBackground and UpdateLogIcons redraw the panel according to the window's communication
' mode and logging flags. HandleControlClick and ApplyWriteOrder drive selection and activation.
' All state is read through WindowIndex from AppState.DisplayState.FormStates and ControlCache.
Imports System.Drawing.Imaging
Imports MelriZa
Imports GallaNor

Namespace App.Calibration

    Partial Friend Class DisplayWindow

#Region "Membri Form"

#End Region

        ''' <summary>
        ''' Resets the per-window tracking state and creates the overlay controls; every helper
        ''' control is added to ContentPanel, so their coordinates are panel coordinates.
        ''' </summary>
        Sub InitializeWindow()

            LastRefreshTicks = 0

            AlignmentGroups = New List(Of ControlSlot)

            AreaStartX = Nothing
            AreaStartY = Nothing

            ' Zeroing the last size means the first HandleResize call sees a change and does its
            ' full relayout unless the panel itself is 0 by 0.
            LastWidth = 0
            LastHeight = 0

            SelectedControls = New Microsoft.VisualBasic.Collection

            PendingKeys = New Microsoft.VisualBasic.Collection
            ControlsByKey = New Microsoft.VisualBasic.Collection

            With Me

                MoveButton = New Button
                MoveButton.Name = "moveme"

                MoveButton.Visible = False
                MoveButton.TabStop = False
                MoveButton.Image = My.Resources.move6
                MoveButton.Width = 22
                MoveButton.Height = 22
                AddHandler MoveButton.MouseDown, AddressOf HandleLeftMouseDown
                ' The pointer position is made relative to the panel by adding the button's
                ' offset: with the button at (100, 50) and the pointer at (5, 5) inside it,
                ' HandleCanvasPointer receives (105, 55).
                AddHandler MoveButton.MouseMove, Sub(s, e) HandleCanvasPointer(MoveButton.Left + e.X, MoveButton.Top + e.Y)
                ContentPanel.Controls.Add(MoveButton)

                ControlConfiguration.CalibrationWindowLoader.ScaleFactor = 1

                ' Area-selection overlay: alpha 120 of 255 makes the blue fill semi-transparent
                ' over the controls beneath, and it starts hidden.
                _selectionBox = New MyPictureBox
                _selectionBox.Name = "areasel"
                _selectionBox.BorderStyle = BorderStyle.None
                _selectionBox.BackColor = Color.FromArgb(120, Color.Blue)
                SetTopPictureBoxVisible(False)
                _selectionBox.TabStop = False
                AddHandler _selectionBox.MouseDown, AddressOf OnCanvasMouseDown
                AddHandler _selectionBox.MouseMove, AddressOf OnCanvasMouseMove
                ContentPanel.Controls.Add(_selectionBox)

                ' Confirmation overlay, green and bordered; it stays hidden until
                ' ShowAreaConfirmBox positions and shows it.
                AreaConfirmBox = New MyPictureBox
                AreaConfirmBox.Name = "areaconf"
                AreaConfirmBox.BorderStyle = BorderStyle.FixedSingle
                AreaConfirmBox.BackColor = Color.FromArgb(120, Color.Green)
                SetBottomPictureBoxVisible(False)
                AreaConfirmBox.TabStop = False
                AddHandler AreaConfirmBox.MouseDown, AddressOf OnMouseDown
                ContentPanel.Controls.Add(AreaConfirmBox)


                ' All four drawing styles start with a red pen, a red brush and IsVisible False,
                ' so nothing is drawn for them until other code changes these values.
                SelectionRect = New AppState.DisplayState.CellDrawInfo
                SelectionRect.BorderPen = Pens.Red
                SelectionRect.FillBrush = Brushes.Red
                SelectionRect.IsVisible = False
                ConfirmRect = New AppState.DisplayState.CellDrawInfo
                ConfirmRect.BorderPen = Pens.Red
                ConfirmRect.FillBrush = Brushes.Red
                ConfirmRect.IsVisible = False
                HighlightStyle = New AppState.DisplayState.CellDrawInfo
                HighlightStyle.BorderPen = Pens.Red
                HighlightStyle.FillBrush = Brushes.Red
                HighlightStyle.IsVisible = False
                ErrorStyle = New AppState.DisplayState.CellDrawInfo
                ErrorStyle.BorderPen = Pens.Red
                ErrorStyle.FillBrush = Brushes.Red
                ErrorStyle.IsVisible = False


                ContentPanel.RollToolBar_R.Visible = False
                ContentPanel.RollToolBar_R.Height = 25

                ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = False

                ' The presenter receives this window; HandleResize uses it in strip-chart mode.
                RealTimeStripChartObject = New StripChartDisplays.StripChartHost.StripChartPresenter(Me)

                ErrorHighlight = New PictureBox
                ErrorHighlight.Name = "EvidenziatoreErrore"
                ErrorHighlight.TabStop = False
                ErrorHighlight.Visible = False
                ErrorHighlight.BackColor = Color.Red
                ContentPanel.Controls.Add(ErrorHighlight)

                ' Creates a live control for each cached definition of this window, in the order
                ' the cache's Values enumerate.
                For Each c In AppState.DisplayState.ControlCache(WindowIndex).Values
                    Call CreateControl(c)
                Next

                ContentPanel.GetToolTip().Active = True
                ContentPanel.GetToolTip().ShowAlways = True
                ' The tooltip stays up for 5000 ms (5 s), appears after 100 ms, and takes 500 ms
                ' to reappear when moving between controls.
                ContentPanel.GetToolTip().AutoPopDelay = 5000
                ContentPanel.GetToolTip().InitialDelay = 100
                ContentPanel.GetToolTip().ReshowDelay = 500
                ' Upper bound 0 gives an array with exactly one slot.
                ChannelSlots = New AppState.DisplayState.ChannelSlotInfo(0) {}

                Call DisplayControl.DisplayWindowManager.HideDisplay(False)

                AppState.DisplayState.FormStates(WindowIndex).StatoLogEnable_StripChart = False

            End With
        End Sub

        ''' <summary>
        ''' The sender is a child part of the slider, so its Parent is cast to the slider and
        ''' handled as if the slider itself changed; DirectCast throws InvalidCastException when the
        ''' parent is another type.
        ''' </summary>
        Sub OnSliderPartChanged(ByVal b As Object, ByVal e As System.EventArgs)
            Dim slider As Controllo_SliderDouble2 = DirectCast(DirectCast(b, Control).Parent, Controllo_SliderDouble2)
            Call OnSliderValueChanged(slider, e)
        End Sub

        ''' <summary>
        ''' Resolves the slider's definition through its ControlKey, closes the other freedom
        ''' editors, shows this control's editor and decides whether the change is written
        ''' immediately.
        ''' </summary>
        Sub OnSliderValueChanged(ByVal b As Object, ByVal e As System.EventArgs)

            Dim slider As Controllo_SliderDouble2 = DirectCast(b, Controllo_SliderDouble2)

            Dim found As Boolean = False
            Dim ctrl As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(slider.ControlKey, found)
            If found Then

                DisableFreedomEditors(Nothing, ctrl, False)
                ShowEditorForControl(ctrl)

                ' By default a slider change is written at once only when a page holds one item;
                ' with ItemsPerPage = 4 and no custom management, no write is queued here.
                Dim i1WaitForValueForSliders As Boolean = (AppState.DisplayState.ItemsPerPage = 1)
                ' A control with custom slider management overrides the page-size rule with its
                ' own SliderChangeInstantlyApplied flag.
                If ctrl.CustomSliderManagement Then
                    i1WaitForValueForSliders = ctrl.SliderChangeInstantlyApplied
                End If

                If i1WaitForValueForSliders Then

                    If _editorsByKey.ContainsKey(ctrl.MyKeyInCollection) Then
                        Dim writer = _editorsByKey(ctrl.MyKeyInCollection)
                        Dim editBox As TextBox = writer.EditFreedomTextBox
                        ' The value written is the text of the control's editor box, not a value
                        ' read from the slider.
                        Dim value As String = editBox.Text
                        QueueWrite(ctrl, value)
                    Else

                        ' Debug marker for a control that has no registered editor.
                        SuperDebugPrint("!")

                    End If

                End If

            Else

                ' Debug marker for a slider key with no matching control definition.
                SuperDebugPrint("!")
            End If

        End Sub


        ''' <summary>
        ''' Runs when the slider loses focus and closes all freedom editors unless focus moved to
        ''' another slider part or editor.
        ''' </summary>
        Sub OnSliderLeave(ByVal b As Object, ByVal e As System.EventArgs)
            Dim activeName As String = ""

            Try
                ' ActiveControl can be Nothing; the resulting exception is caught and the name
                ' becomes empty, which then counts as leaving for an unrelated control.
                activeName = ContentPanel.ActiveControl.Name
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

                activeName = ""

            End Try

            ' Focus moving to a control whose name starts with "Slif" or "EditFreedom" keeps the
            ' editors open; the comparison is case-sensitive.
            If activeName.StartsWith("Slif") Or activeName.StartsWith("EditFreedom") Then
            Else

                Dim slider As Controllo_SliderDouble2 = DirectCast(b, Controllo_SliderDouble2)

                Dim found As Boolean = False
                Dim ctrl As VallaLin.CtrlWinClass = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(slider.ControlKey, found)
                If found Then
                    If found Then
                        DisableFreedomEditors(Nothing, Nothing, False)
                    End If

                End If
            End If

        End Sub


        ''' <summary>
        ''' A middle click on an editor box sends command 13 for the control key stored in the box's
        ''' Tag; Convert.ToString turns a Nothing Tag into an empty string, and the found result is
        ''' not checked afterwards.
        ''' </summary>
        Sub OnEditorMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)

            If e.Button = MouseButtons.Middle Then

                Dim controlKey As String = Convert.ToString(CType(b, TextBox).Tag)
                Dim found As Boolean = False
                Call SendControlCommand(controlKey, 13, found)

            End If
        End Sub

        ''' <summary>
        ''' A middle click sends the same command 13 as the editor box does, using the slider's own
        ''' ControlKey.
        ''' </summary>
        Sub OnSliderMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)

            If e.Button = MouseButtons.Middle Then

                Dim controlKey As String = CType(b, Controllo_SliderDouble2).ControlKey
                Dim found As Boolean = False
                Call SendControlCommand(controlKey, 13, found)

            End If

        End Sub

        ''' <summary>
        ''' Steps the slider with the wheel only while a value writer is enabled: positive Delta
        ''' increments, negative decrements and zero does nothing; Shift is passed through to the
        ''' step methods.
        ''' </summary>
        Sub OnSliderMouseWheel(ByVal b As Object, ByVal e As MouseEventArgs)

            Dim shiftDown As Boolean = My.Computer.Keyboard.ShiftKeyDown

            Dim slider As Controllo_SliderDouble2 = DirectCast(b, Controllo_SliderDouble2)

            If HasEnabledValueWriter() Then
                If e.Delta > 0 Then
                    slider.Incrementa(shiftDown)
                    ' The stepped value is read back from the slider and applied, so the write
                    ' reflects any clamping done inside Incrementa or Decrementa.
                    Call ApplySliderValue(slider, CInt(slider.GetSlidingFreedomValueBin))

                ElseIf e.Delta < 0 Then
                    slider.Decrementa(shiftDown)
                    Call ApplySliderValue(slider, CInt(slider.GetSlidingFreedomValueBin))

                End If

            End If

        End Sub

        ''' <summary>
        ''' Places the confirm box 2 px left of the selection and 4 px wider, with its height taken
        ''' from ConfirmRect: with X 50, Width 100 and a ConfirmRect height of 20, the box gets Left
        ''' 48, Width 104 and Height 24.
        ''' </summary>
        Sub ShowAreaConfirmBox()

            If SelectionRect IsNot Nothing Then

                AreaConfirmBox.Left = SelectionRect.X - 2
                AreaConfirmBox.Top = SelectionRect.Y
                AreaConfirmBox.Width = SelectionRect.Width + 4
                AreaConfirmBox.Height = ConfirmRect.Height + 4
                Call SetBottomPictureBoxVisible(True)
            End If
        End Sub


        ''' <summary>
        ''' Only in calibration mode: for each cached slider definition, sets b's height to the
        ''' available height, and stops scanning at the first definition that is not a slider.
        ''' </summary>
        Sub AdjustSliderHeight(ByVal b As Control)
            If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then Return

            Dim controlType As Integer
            For Each item In AppState.DisplayState.ControlCache(WindowIndex).Values
                controlType = item.tipo
                Select Case controlType

                    Case MelriZa.CtrlTypeEnum.TIPO_SLIDER_SINGOLO, MelriZa.CtrlTypeEnum.TIPO_SLIDER_DOPPIO

                        Dim availableHeight As Integer = GetAvailableHeight()
                        If b.Height <> availableHeight Then b.Height = availableHeight

                    Case Else
                        Exit For

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns False and does nothing when the panel size has not changed since the last call;
        ''' otherwise it records the new size, relayouts for the current mode and returns True.
        ''' </summary>
        Function HandleResize(ByVal b As Boolean) As Boolean

            If LastWidth = ContentPanel.Width And LastHeight = ContentPanel.Height Then
                Return False
            Else
                LastWidth = ContentPanel.Width
                LastHeight = ContentPanel.Height
            End If
            Select Case AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    Call UpdateBackground()

                    ' In display mode, controls are rebuilt and the selection state is reset only
                    ' when the caller passes True and the child kind is Ok.
                    If GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Ok Then
                        If b Then
                            Call RefreshControls(False, False, False)

                            DisplayControl.DisplayWindowManager.CurrentWindow = Nothing
                            Me.AlignmentGroups.Clear()
                            Call RefreshSelection(3, False)
                        End If
                    End If


                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    Call UpdateBackground()

                    Dim availableHeight As Integer = GetAvailableHeight()
                    Dim hasOtherControls As Boolean = False
                    Dim controlType As Short

                    Dim sliderCtrl As Control
                    Dim found As Boolean
                    ' In calibration mode, every slider found by key is stretched to the available
                    ' height, and any non-slider definition marks the window for a full refresh.
                    For Each item In AppState.DisplayState.ControlCache(WindowIndex).Values
                        controlType = item.tipo
                        Select Case controlType

                            Case MelriZa.CtrlTypeEnum.TIPO_SLIDER_SINGOLO, MelriZa.CtrlTypeEnum.TIPO_SLIDER_DOPPIO

                                sliderCtrl = New Control
                                ' When found comes back False, sliderCtrl is left as the
                                ' placeholder and its height is not set.
                                Call TryGetControl(item.MyKeyInCollection, found, sliderCtrl)
                                If found Then
                                    sliderCtrl.Height = availableHeight
                                End If

                            Case Else

                                hasOtherControls = True

                        End Select

                    Next


                    ' A window holding only sliders skips the control refresh; the caller's flag
                    ' is not consulted in this mode.
                    If hasOtherControls Then
                        If GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Ok Then
                            Call RefreshControls(False, False, False)
                            DisplayControl.DisplayWindowManager.CurrentWindow = Nothing
                            Me.AlignmentGroups.Clear()
                            Call RefreshSelection(3, False)
                        End If
                    End If

                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    RealTimeStripChartObject.EnforceMinimumSize()

            End Select

            ' Fit ratio and stacked-control selection run in every mode after a size change; their
            ' boolean results are ignored.
            Dim fitRatio As Single = 1

            If ComputeFitRatio(True, False, fitRatio) Then
            End If

            If SelectStackedControls(True) Then
            End If

            Return True

        End Function

        ''' <summary>
        ''' Panel height minus the top offset, since Top is 0: a 600 px panel with a 25 px offset
        ''' yields 575.
        ''' </summary>
        Private Function GetAvailableHeight() As Integer
            Dim rect As Bounds
            rect.Left = 0
            rect.Top = 0
            rect.Right = ContentPanel.Width - 0

            rect.Bottom = ContentPanel.Height - GetTopOffset()
            Return rect.Bottom - rect.Top
        End Function

        ''' <summary>
        ''' With the dot flag set, tiles the dot resource directly when the ratio is 1 within 1e-8,
        ''' builds a scaled pattern otherwise, or draws the grid over a custom image; without it,
        ''' the custom image is stretched or the panel falls back to the system control colour.
        ''' </summary>
        Sub UpdateBackground()

            If AppState.DisplayState.FormStates(WindowIndex).Flag_disegna_puntini Then
                If _backgroundImage Is Nothing Then

                    If UguaglianzaTollerante(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1, 0.00000001) Then
                        ContentPanel.BackgroundImage() = My.Resources.puntino_modifica_W1
                        ContentPanel.BackgroundImageLayout() = ImageLayout.Tile
                    Else
                        Call DrawScaledBackground(ContentPanel)
                    End If
                Else
                    Call RenderGrid(ContentPanel, _backgroundImage)
                End If
            Else

                If _backgroundImage IsNot Nothing Then

                    ContentPanel.BackgroundImage() = _backgroundImage
                    ContentPanel.BackgroundImageLayout() = ImageLayout.Stretch
                Else
                    ContentPanel.BackColor() = System.Drawing.SystemColors.Control
                    ContentPanel.BackgroundImage() = Nothing

                End If

            End If

            ' Forces an immediate repaint so the new background shows without waiting for the next
            ' invalidation.
            ContentPanel.Refresh()

        End Sub

        ''' <summary>
        ''' Renders the tiled dot pattern on an off-screen borderless form and captures it to a
        ''' bitmap; b only supplies the size, and the result is always assigned to ContentPanel.
        ''' </summary>
        Sub DrawScaledBackground(ByVal b As Control)

            Dim tempForm As Form = New Form
            tempForm.FormBorderStyle = FormBorderStyle.None

            ' The form is the panel size divided by the ratio plus a 100 px margin: an 800 px wide
            ' panel at ratio 2 gives a 500 px wide form.
            tempForm.Width = (b.Width / AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio) + 100
            tempForm.Height = (b.Height / AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio) + 100
            tempForm.BackgroundImage = My.Resources.puntino_modifica_W1
            tempForm.BackgroundImageLayout = ImageLayout.Tile


            Dim bmp As Bitmap = New Bitmap(tempForm.Width, tempForm.Height)
            tempForm.DrawToBitmap(bmp, New Rectangle(0, 0, tempForm.Width, tempForm.Height))

            ' The captured pattern is passed to ScaleBitmap with the same ratio, and layout None
            ' draws the result from the top-left corner at its own size.
            bmp = Global.Dialogs.CommonHelpers.ScaleBitmap(bmp, AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio)

            ContentPanel.BackgroundImage() = bmp
            ContentPanel.BackgroundImageLayout() = ImageLayout.None
        End Sub


        ''' <summary>
        ''' Switches logging through DisableLogging or EnableLogging depending on LogEnable, then
        ''' refreshes the status-strip log icons, the window icon and the log output.
        ''' </summary>
        Sub UpdateLogIcons()

            If AppState.DisplayState.FormStates(WindowIndex).LogEnable Then
                DisableLogging()
            Else

                EnableLogging()

            End If

            Dim logImage, autoLogImage, manualLogImage As Image
            logImage = Nothing
            autoLogImage = Nothing
            manualLogImage = Nothing

            ' GetClockImages fills the three images through its ByRef arguments; they start as
            ' Nothing so the assignments below receive whatever it leaves.
            GetClockImages(logImage, autoLogImage, manualLogImage)

            CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.ClockItemIndex).Image = logImage
            ' The clock and manual-log icons are visible only while logging is enabled; the
            ' auto-log icon also needs AutoLogIconsEnabled.
            CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.ClockItemIndex).Visible = AppState.DisplayState.FormStates(WindowIndex).LogEnable


            If DisplayLogging.LogManager.AutoLogIconsEnabled Then
                CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.FrameDelay).Image = autoLogImage
                CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.FrameDelay).Visible = AppState.DisplayState.FormStates(WindowIndex).LogEnable

            Else
                CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.FrameDelay).Visible = False
            End If
            CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.MinWidth).Image = manualLogImage
            CType(ContentPanel.Controls("info"), StatusStrip).Items(ControlConfiguration.CalibrationWindowLoader.MinWidth).Visible = AppState.DisplayState.FormStates(WindowIndex).LogEnable

            ' icone finestra
            CType(ContentPanel.Controls("info"), StatusStrip).Refresh()

            Dim dbPath As String = Trim(AppState.DisplayState.FormStates(WindowIndex).Databasepath)
            Dim dbName As String = Trim(AppState.DisplayState.FormStates(WindowIndex).DatabaseName)
            Dim dbExtension As String = Trim(AppState.DisplayState.FormStates(WindowIndex).DatabaseExtension)
            ' Joins the trimmed parts with a backslash before the name: "logs", "run1" and ".mdb"
            ' become "logs\run1.mdb".
            Dim dbFullPath As String = dbPath & "\" & dbName & dbExtension

            If ChildForm IsNot Nothing Then

                ' The icon is set through the concrete child-form type chosen by UseMetroForms;
                ' the cast fails if ChildForm is the other kind.
                If Not CalibrationOptions.ActiveTabTracker.UseMetroForms Then
                    DirectCast(ChildForm, MelriZa.ChildForm_NATIVE).Icon = ControlConfiguration.CalibrationWindowLoader.GetContainerIcon(AppState.DisplayState.FormStates(WindowIndex).ContainerType,
                                                                              dbFullPath, True, AppState.DisplayState.FormStates(WindowIndex).LogEnable)
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Icon = ControlConfiguration.CalibrationWindowLoader.GetContainerIcon(AppState.DisplayState.FormStates(WindowIndex).ContainerType,
                                                                              dbFullPath, True, AppState.DisplayState.FormStates(WindowIndex).LogEnable)

                End If

            ElseIf OtherContent IsNot Nothing Then

            End If

            If AppState.DisplayState.FormStates(WindowIndex).LogEnable Then
                ' A log update is requested only while logging is enabled, passing whether this
                ' window's display form is active.
                Call DisplayLogging.LogManager.RequestLogUpdate(AppState.DisplayState.DisplayForms(WindowIndex).IsActive)
            End If

            If DisplayLogging.LogManager.ManualLogActive Then
                Call DisplayLogging.LogManager.PrintManualLog()
            End If

            ControlConfiguration.CalibrationWindowLoader.UpdateCommandVisibility()
        End Sub


        ''' <summary>
        ''' Renumbers the controls, then walks the updatable ones in ascending write order and
        ''' clicks the first rotary-change control it finds before exiting.
        ''' </summary>
        Sub ApplyWriteOrder()
            Call ControlConfiguration.CalibrationWindowLoader.RenumberControlOrder(WindowIndex)
            _writeOrders.Clear()
            For Each b In AppState.DisplayState.ControlCache(WindowIndex).Values
                If b.CtrlAggiornabile Then

                    _writeOrders.Add(b.OrdineScritturaPerLogStoreEChart)
                End If
            Next

            ' Sorting makes the outer loop visit the lowest order first: with orders 3, 1 and 2
            ' and rotary-change controls at 2 and 3, the one at 2 is clicked.
            _writeOrders.Sort()

            Dim order, index As Integer
            For index = 0 To _writeOrders.Count - 1
                order = _writeOrders(index)
                For Each a In AppState.DisplayState.ControlCache(WindowIndex).Values
                    If a.CtrlAggiornabile Then

                        ' Several controls sharing an order value are checked in cache enumeration
                        ' order, so the first match among them wins.
                        If a.OrdineScritturaPerLogStoreEChart = order Then

                            Select Case a.tipo
                                Case MelriZa.CtrlTypeEnum.TIPO_MANOPOLA_CAMBIO
                                    Call AppState.DisplayState.DisplayForms(WindowIndex).HandleControlClick(a, True)
                                    Exit Sub
                            End Select

                        End If
                    End If
                Next
            Next
        End Sub


        ''' <summary>
        ''' Activates the window first when requested, even if the click is ignored afterwards; area
        ''' selection or an active loader ends the handling there.
        ''' </summary>
        Sub HandleControlClick(ByVal ctrl As VallaLin.CtrlWinClass, Optional ByVal activate As Boolean = True)

            If activate Then
                ContentPanel.Select()

                ControlConfiguration.CalibrationWindowLoader.ActivateWindow(WindowIndex)
            End If

            If _isAreaSelecting Then
                Exit Sub

            End If

            If ControlConfiguration.CalibrationWindowLoader.IsActive Then
                Exit Sub

            End If

            ' In a busy tool mode the click starts the tool chosen by Level (3 align, 4 resize, 5
            ' copy); other levels do nothing, and the selection is left unchanged.
            If ControlConfiguration.CalibrationWindowLoader.IsBusy Then
                Select Case ControlConfiguration.CalibrationWindowLoader.Level
                    Case 3
                        BeginAlignLeft(ctrl)
                    Case 4
                        BeginControlResize(ctrl)
                    Case 5
                        BeginControlCopy(ctrl)
                End Select


            Else

                ' Ctrl-click adds the control to the selection and never removes it; a plain click
                ' leaves only the control with the same ID selected.
                If My.Computer.Keyboard.CtrlKeyDown Then
                    ctrl.Selected = True
                Else
                    ' diseleziona gli altri, in questo caso guardo tra tutti quelli dello schermo
                    For Each c As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                        Dim isSame As Boolean = (c.ID = ctrl.ID)
                        ' Selected is written only when it changes, so unchanged controls are not
                        ' touched.
                        If c.Selected <> isSame Then c.Selected = isSame
                    Next
                End If


                Call SetFocusedControl(ctrl)

                ' Focus is set before the selection refresh, so the refresh sees the new focused
                ' control.
                Call RefreshSelection(3, False)

            End If


        End Sub

    End Class
End Namespace
