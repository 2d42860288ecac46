' Manages the visible lifecycle of one calibration display window. The window is hosted either in
' a separate child form or as a dock item inside a tab container. Most members branch three ways.
' When ChildForm is set, they cast it to ChildForm_NATIVE or ChildForm_METRO according to
' CalibrationOptions.ActiveTabTracker.StileForm. Otherwise, when OtherContent is set, they work on
' the docked bar and ContentPanel. The StileForm flag must therefore match the actual type of
' ChildForm, or the casts throw. ResizeWindow attaches resize and move handlers and DetachHandlers
' removes them, while CloseWindow and ApplyIcon locate the same window through WindowIndex.
' Per-window state is mirrored into DisplayState.FormStates and DisplayState.ControlCache under
' the same index.
Imports DevComponents.DotNetBar
Imports MelriZa
Imports BRISATIXCommLibrary
Imports GallaNor
Imports BRISATIXColorPicker
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports DisplayControl
Imports BitSequenceConversion

Namespace App.Calibration
    Partial Friend Class DisplayWindow

        ''' <summary>
        ''' Raised only by CloseWindow in the docked case, carrying the Bar that holds this window's
        ''' dock item, so the subscriber can remove or close that bar.
        ''' </summary>
        Public Event BarCallback As BarCallbackHandler

#Region " Public Sub ResizeWindow "
        ''' <summary>
        ''' Each coordinate is divided and rounded by CInt, which rounds halves to even: x and w by
        ''' MdiController.DefaultPageRows, y and h by MdiController.DefaultColumnCount. With a
        ''' divisor of 2, x = 801 gives 400.5, which becomes 400. When resize_mainform_also is False
        ''' the bounds are left untouched and only the border and visibility are reset.
        ''' </summary>
        Public Sub ResizeWindow(ByVal NativeForm As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, Optional ByVal resize_mainform_also As Boolean = True)
            If Not ChildForm Is Nothing Then
                If Not CalibrationOptions.ActiveTabTracker.StileForm Then
                    ' The form is hidden and repainted before it is moved and resized, so the
                    ' change is not drawn step by step; it is shown again further down only when
                    ' NativeForm is False.
                    DirectCast(ChildForm, ChildForm_NATIVE).Visible = False
                    DirectCast(ChildForm, ChildForm_NATIVE).Refresh()
                    If resize_mainform_also = True Then
                        DirectCast(ChildForm, ChildForm_NATIVE).Left = CInt(x / MdiController.DefaultPageRows)
                        DirectCast(ChildForm, ChildForm_NATIVE).Top = CInt(y / MdiController.DefaultColumnCount)
                        DirectCast(ChildForm, ChildForm_NATIVE).Width = CInt(w / MdiController.DefaultPageRows)
                        DirectCast(ChildForm, ChildForm_NATIVE).Height = CInt(h / MdiController.DefaultColumnCount)
                    End If
                    DirectCast(ChildForm, ChildForm_NATIVE).FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                    ' With NativeForm True the form stays hidden after this call; errors while
                    ' showing or focusing are only logged.
                    If NativeForm = False Then
                        Try
                            DirectCast(ChildForm, ChildForm_NATIVE).Visible = True
                            DirectCast(ChildForm, ChildForm_NATIVE).Enabled = True
                            DirectCast(ChildForm, ChildForm_NATIVE).Select()
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)

                        End Try
                    End If

                Else
                    DirectCast(ChildForm, ChildForm_METRO).Visible = False
                    DirectCast(ChildForm, ChildForm_METRO).Refresh()
                    If resize_mainform_also = True Then
                        DirectCast(ChildForm, ChildForm_METRO).Left = CInt(x / MdiController.DefaultPageRows)
                        DirectCast(ChildForm, ChildForm_METRO).Top = CInt(y / MdiController.DefaultColumnCount)
                        DirectCast(ChildForm, ChildForm_METRO).Width = CInt(w / MdiController.DefaultPageRows)
                        DirectCast(ChildForm, ChildForm_METRO).Height = CInt(h / MdiController.DefaultColumnCount)
                    End If
                    DirectCast(ChildForm, ChildForm_METRO).FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                    If NativeForm = False Then
                        Try
                            DirectCast(ChildForm, ChildForm_METRO).Visible = True
                            DirectCast(ChildForm, ChildForm_METRO).Enabled = True
                            DirectCast(ChildForm, ChildForm_METRO).Select()
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                End If
            ElseIf Not OtherContent Is Nothing Then
            End If
            ' AddHandler does not check for an existing subscription, so every call to
            ' ResizeWindow adds another set of these handlers; DetachHandlers removes one
            ' subscription per RemoveHandler.
            ShowCloseImmediatelyTab(False)
            If Not ChildForm Is Nothing Then
                If Not CalibrationOptions.ActiveTabTracker.StileForm Then
                    AddHandler DirectCast(ChildForm, ChildForm_NATIVE).ResizeBegin, AddressOf Me.HandleActivate
                    AddHandler DirectCast(ChildForm, ChildForm_NATIVE).Move, AddressOf Me.HandleLayoutUpdate
                    AddHandler DirectCast(ChildForm, ChildForm_NATIVE).Resize, AddressOf Me.HandleActiveUpdate
                    AddHandler DirectCast(ChildForm, ChildForm_NATIVE).ResizeEnd, AddressOf Me.HandleDeactivate
                Else
                    AddHandler DirectCast(ChildForm, ChildForm_METRO).ResizeBegin, AddressOf Me.HandleActivate
                    AddHandler DirectCast(ChildForm, ChildForm_METRO).Move, AddressOf Me.HandleLayoutUpdate
                    AddHandler DirectCast(ChildForm, ChildForm_METRO).Resize, AddressOf Me.HandleActiveUpdate
                    AddHandler DirectCast(ChildForm, ChildForm_METRO).ResizeEnd, AddressOf Me.HandleDeactivate
                End If
            Else
                ' Without a child form, ContentPanel resizes are routed through OnScreenResized,
                ' which replays the activate/deactivate pair that ResizeBegin/ResizeEnd give a
                ' child form.
                AddHandler Me.ContentPanel.Resize, AddressOf Me.OnScreenResized
            End If
            ApplyIcon()

        End Sub
#End Region

#Region " Public Property Visible "
        ''' <summary>
        ''' For a child form this reads and writes the form's own visibility. For docked content
        ''' only the _isDragging field is used, and the setter writes that field in every case. With
        ''' neither host present, the getter returns False.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                If ChildForm Is Nothing = False Then
                    If CalibrationOptions.ActiveTabTracker.StileForm = False Then
                        Return DirectCast(ChildForm, ChildForm_NATIVE).Visible
                    Else
                        Return DirectCast(ChildForm, ChildForm_METRO).Visible
                    End If
                ElseIf Not OtherContent Is Nothing Then
                    Return _isDragging
                End If
                Return False
            End Get
            Set(value As Boolean)
                If ChildForm Is Nothing = False Then
                    If CalibrationOptions.ActiveTabTracker.StileForm = False Then
                        DirectCast(ChildForm, ChildForm_NATIVE).Visible = value
                        If value = True Then
                            ' BringToFront is applied only when showing, so hiding does not change
                            ' the z-order.
                            DirectCast(ChildForm, ChildForm_NATIVE).BringToFront()
                        End If
                    Else
                        DirectCast(ChildForm, ChildForm_METRO).Visible = value
                        If value = True Then
                            DirectCast(ChildForm, ChildForm_METRO).BringToFront()
                        End If
                    End If
                ElseIf Not OtherContent Is Nothing Then
                End If
                _isDragging = value
            End Set
        End Property
#End Region

#Region " Public Property Enabled "
        ''' <summary>
        ''' Forwards to whichever host exists and returns False when there is neither a child form
        ''' nor OtherContent; setting it with no host does nothing.
        ''' </summary>
        Public Property Enabled As Boolean
            Get
                If ChildForm Is Nothing = False Then
                    If CalibrationOptions.ActiveTabTracker.StileForm = False Then
                        Return DirectCast(ChildForm, ChildForm_NATIVE).Enabled
                    Else
                        Return DirectCast(ChildForm, ChildForm_METRO).Enabled
                    End If
                ElseIf Not OtherContent Is Nothing Then
                    Return OtherContent.Enabled
                End If
                Return False
            End Get
            Set(value As Boolean)
                If ChildForm Is Nothing = False Then
                    If CalibrationOptions.ActiveTabTracker.StileForm = False Then
                        DirectCast(ChildForm, ChildForm_NATIVE).Enabled = value
                    Else
                        DirectCast(ChildForm, ChildForm_METRO).Enabled = value
                    End If
                ElseIf Not OtherContent Is Nothing Then
                    OtherContent.Enabled = value
                End If

            End Set
        End Property
#End Region

        ''' <summary>
        ''' A child form is closed and unregistered from the DotNetBar StyleManager. Docked content
        ''' is not closed here: the method finds the Bar whose document item holds this window and
        ''' hands it to BarCallback subscribers.
        ''' </summary>
        Public Sub CloseWindow()
            Dim wnd As Bar

            If Not ChildForm Is Nothing Then
                If CalibrationOptions.ActiveTabTracker.StileForm = False Then
                    DirectCast(ChildForm, ChildForm_NATIVE).Close()
                    DevComponents.DotNetBar.StyleManager.Unregister(DirectCast(ChildForm, ChildForm_NATIVE))
                Else
                    DirectCast(ChildForm, ChildForm_METRO).Close()
                    DevComponents.DotNetBar.StyleManager.Unregister(DirectCast(ChildForm, ChildForm_METRO))
                End If
            ElseIf Not OtherContent Is Nothing Then
                wnd = Nothing
                ' Every item in a Document-docked bar is cast to DockContainerItem hosting a
                ' ScreenContent, and these casts sit outside the Try. Exit For leaves only the
                ' innermost loop, so scanning continues over the other bars and a later match
                ' replaces wnd.
                For Each p As UserControlTabContainer In DisplayState.TabContainers
                    For Each item2 As Bar In p.GetBarManager().Bars
                        If item2.DockSide = eDockSide.Document Then
                            For Each baseit As DevComponents.DotNetBar.BaseItem In item2.Items
                                Dim idf As Integer = DirectCast(DirectCast(baseit, DockContainerItem).Control, ScreenContent).GetwindowIndex()
                                If idf = WindowIndex Then
                                    Try
                                        wnd = item2
                                        Exit For
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                    End Try
                                End If
                            Next
                        End If
                    Next
                Next
                ' If no bar carries this WindowIndex, nothing is unregistered and BarCallback is
                ' not raised.
                If Not wnd Is Nothing Then
                    DevComponents.DotNetBar.StyleManager.Unregister(wnd)
                    RaiseEvent BarCallback(wnd)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Both branches remove the same ContentPanel input and paint handlers. A child form
        ''' additionally loses its key, resize, move, click, closing and activation handlers. Docked
        ''' content instead loses the VScrollBarO scroll handler, the ContentPanel resize handler
        ''' and the OtherContent click handler. In VB, removing a handler that was never added has
        ''' no effect.
        ''' </summary>
        Public Sub DetachHandlers()
            If Not ChildForm Is Nothing Then
                RemoveHandler ContentPanel.DoubleClick, AddressOf OnAutoRefreshTick
                RemoveHandler ContentPanel.Paint, AddressOf OnPaintStripChart
                RemoveHandler ContentPanel.MouseDown, AddressOf OnMouseDown
                RemoveHandler ContentPanel.MouseUp, AddressOf OnMouseUp
                RemoveHandler ContentPanel.MouseMove, AddressOf HandleMouseDown
                RemoveHandler ContentPanel.MouseWheel, AddressOf OnMouseWheel
                RemoveHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
                RemoveHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp
                RemoveHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
                RemoveHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
                RemoveHandler ContentPanel.MouseHover, AddressOf HandleShown
                If Not CalibrationOptions.ActiveTabTracker.StileForm Then
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf HandleKeyUp
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf HandleKeyDown
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).ResizeBegin, AddressOf HandleActivate
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).ResizeEnd, AddressOf HandleDeactivate
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).Move, AddressOf HandleLayoutUpdate
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).Resize, AddressOf HandleActiveUpdate
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).Click, AddressOf OnItemActivated
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).Activated, AddressOf OnDisplayItemClick
                    RemoveHandler DirectCast(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf HandleDeactivate
                Else
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).KeyUp, AddressOf HandleKeyUp
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).KeyDown, AddressOf HandleKeyDown
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).ResizeBegin, AddressOf HandleActivate
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).ResizeEnd, AddressOf HandleDeactivate
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Move, AddressOf HandleLayoutUpdate
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Resize, AddressOf HandleActiveUpdate
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Click, AddressOf OnItemActivated
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).FormClosing, AddressOf OnFormClosing
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Activated, AddressOf OnDisplayItemClick
                    RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Deactivate, AddressOf HandleDeactivate
                End If
            Else
                RemoveHandler ContentPanel.DoubleClick, AddressOf OnAutoRefreshTick
                RemoveHandler ContentPanel.Paint, AddressOf OnPaintStripChart
                RemoveHandler ContentPanel.MouseDown, AddressOf OnMouseDown
                RemoveHandler ContentPanel.MouseUp, AddressOf OnMouseUp
                RemoveHandler ContentPanel.MouseMove, AddressOf HandleMouseDown
                RemoveHandler ContentPanel.MouseWheel, AddressOf OnMouseWheel
                RemoveHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
                RemoveHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp
                RemoveHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
                RemoveHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
                RemoveHandler ContentPanel.MouseHover, AddressOf HandleShown
                ' The ContentPanel control named VScrollBarO is looked up by name, so it must
                ' exist and be a VScrollBar when docked content is detached.
                RemoveHandler DirectCast(ContentPanel.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
                RemoveHandler ContentPanel.Resize, AddressOf OnScreenResized
                RemoveHandler OtherContent.Click, AddressOf OnItemActivated
            End If
        End Sub

        ''' <summary>
        ''' Capturing is attempted only when CalibrationWindowLoader.DebugLevel is 1. Any exception
        ''' from CaptureControlImage is logged and reported as False. On False, image holds whatever
        ''' CaptureControlImage left in it, or the caller's value if it was never called.
        ''' </summary>
        Private Function TryCaptureImage(ByVal ctrl As Control, ByRef image As Bitmap) As Boolean
            Dim result As Boolean
            If CalibrationWindowLoader.DebugLevel = 1 Then
                Try
                    result = CalibrationWindowLoader.CaptureControlImage(ctrl, image, CalibrationWindowLoader.Height)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    result = False
                End Try
            Else
                result = False
            End If
            Return result
        End Function

        Private Sub OnScreenResized(ByVal sender As Object, ByVal e As EventArgs)
            ' The handlers run on the DisplayForms entry for this WindowIndex, called back to
            ' back, so a single resize acts as both the start and the end of a resize.
            DisplayState.DisplayForms(WindowIndex).HandleActivate(sender, e)
            DisplayState.DisplayForms(WindowIndex).HandleDeactivate(sender, e)
        End Sub

        ''' <summary>
        ''' Returns RealChild only when the FormStates entry has RealChild set and either
        ''' RefreshCounter is 1 or Subtitle is empty. For example, RefreshCounter 2 with Subtitle
        ''' "Main" yields None even when RealChild is set.
        ''' </summary>
        Public Function GetChildKind() As CalibrationWindowLoader.WindowResult
            Dim kind As CalibrationWindowLoader.WindowResult = CalibrationWindowLoader.WindowResult.None
            If (DisplayState.RefreshCounter = 1 Or Subtitle = "") And DisplayState.FormStates(WindowIndex).RealChild Then
                kind = CalibrationWindowLoader.WindowResult.RealChild
            End If
            Return kind
        End Function

        ''' <summary>
        ''' Scrolling rebuilds the layout, then clears the current window and the alignment groups,
        ''' so no selection or alignment from before the scroll survives into RefreshSelection.
        ''' </summary>
        Public Sub OnScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            RebuildLayout()
            DisplayWindowManager.CurrentWindow = Nothing
            AlignmentGroups.Clear()
            RefreshSelection(3, False)
        End Sub

#Region " Icon "
        ''' <summary>
        ''' For a child form the icon is set on MdiController.MessageArguments(WindowIndex), so that
        ''' entry must be the form of the active style. Docked content gets the icon on its dock
        ''' item, found through the tab container whose page key equals Subtitle.
        ''' </summary>
        Public Sub ApplyIcon()
            If Not ChildForm Is Nothing Then
                If Not CalibrationOptions.ActiveTabTracker.StileForm Then
                    DirectCast(MdiController.MessageArguments(WindowIndex), ChildForm_NATIVE).Icon = WindowIcon
                Else
                    DirectCast(MdiController.MessageArguments(WindowIndex), ChildForm_METRO).Icon = WindowIcon
                End If
            Else
                Try
                    Dim tct As UserControlTabContainer
                    tct = CalibrationWindowLoader.FindTabByPageKey(Subtitle)
                    If tct Is Nothing = False Then
                        Dim b As Bar = tct.GetBarFromWindowIndex(WindowIndex)
                        ' The bar colour is written only when it differs, so repeated calls do not
                        ' reassign it.
                        If b.BackColor <> SystemColors.Control Then
                            b.BackColor = SystemColors.Control
                        End If
                        Dim ti As DockContainerItem = tct.GetDockItemFromWindowIndex(WindowIndex)
                        ti.Icon = WindowIcon
                        ti.Refresh()
                    End If
                Catch ex As Exception
                    ' Failures here, including a missing bar or dock item for this index, are
                    ' logged and the icon stays unchanged.
                    SuperDebugPrint(ex.Message)

                End Try


            End If
        End Sub
#End Region

        ''' <summary>
        ''' The click position is stored in _contextX/_contextY, relative to the control that raised
        ''' the event, before the menu is prepared and shown. Buttons other than the right one are
        ''' ignored.
        ''' </summary>
        Public Sub OnRightMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                _contextX = e.X
                _contextY = e.Y
                PrepareContextMenu()
                ShowContextMenu()
            End If
        End Sub

        ''' <summary>
        ''' The button is kept at 22 by 22 either way; hiding it also drops its image, and showing
        ''' it reloads the image and raises it above sibling controls.
        ''' </summary>
        Public Sub SetMoveButtonVisible(ByVal visible As Boolean)
            MoveButton.Visible = visible
            If visible Then
                MoveButton.Width = 22
                MoveButton.Height = 22
                MoveButton.Image = My.Resources.move6
                MoveButton.BringToFront()
            Else
                MoveButton.Image = Nothing
                MoveButton.Width = 22
                MoveButton.Height = 22
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless GetSelectionColor yields a colour. While the modal dialog is open,
        ''' each ColorPickerChanged event applies the new colour to the selection as a live preview.
        ''' Afterwards, OK keeps the dialog's RGB and any other result reapplies the colour captured
        ''' before opening, undoing the preview.
        ''' </summary>
        Public Sub PickColor()
            Dim color As Color
            If Not GetSelectionColor(color) Then
                Exit Sub
            End If
            Dim picker As Cp = New Cp(MdiController.LanguageDataSet, DisplayState.TitleText, 200) With {
                .StartPosition = FormStartPosition.CenterScreen,
                .HeaderText = EvneZa.GetMenuItem(MdiController.LanguageDataSet, "frmColorPicker", DisplayState.TitleText, "WINNAME", "", Nothing),
                .DialogLabel = "",
                .RGB = color}
            Dim dlg As Cp
            dlg = picker
            AddHandler dlg.ColorPickerChanged, AddressOf OnColorPicked
            dlg.ShowDialog(My.Forms.frmMDI)
            ' The preview handler is removed before the final colour is applied, so the last
            ' ApplyColorToSelection call is the one that sticks.
            RemoveHandler dlg.ColorPickerChanged, AddressOf OnColorPicked
            If dlg.DialogResult = DialogResult.OK Then
                ApplyColorToSelection(dlg.RGB)
            Else
                ApplyColorToSelection(color)
            End If
            dlg.Dispose()
        End Sub

        Private Sub OnColorPicked(ByVal newColor As Color, ByVal oldColor As Color)
            ApplyColorToSelection(newColor)
        End Sub

        ''' <summary>
        ''' The writer check runs on every tick and also updates the status strip's change
        ''' indicator, even when nothing is written.
        ''' </summary>
        Public Sub OnValueWriterTick(ByVal sender As Object, ByVal e As EventArgs)
            If HasEnabledValueWriter() Then
                WritePendingCalibration()
            End If
        End Sub

        ''' <summary>
        ''' The count is reset to zero and rebuilt from the ControlCache entry for index, counting
        ''' only controls whose CtrlAggiornabile is set; the status bar is then refreshed to show
        ''' it. The index parameter, not WindowIndex, picks both the cache and the FormStates entry.
        ''' </summary>
        Public Sub CountUpdatableControls(ByVal index As Short)
            DisplayState.FormStates(index).QuantitaOggettiFinestra = 0
            For Each ctrl As CtrlWinClass In DisplayState.ControlCache(index).Values
                If ctrl.CtrlAggiornabile Then
                    DisplayState.FormStates(index).QuantitaOggettiFinestra += 1
                End If
            Next
            CalibrationWindowLoader.RefreshStatusBar()
        End Sub

        ''' <summary>
        ''' CLng rounds halves to the nearest even number: 2.5 becomes 2, 3.5 becomes 4, and -2.5
        ''' becomes -2.
        ''' </summary>
        Private Function RoundToLong(ByVal value As Double) As Long
            Return CLng(value)
        End Function

        ''' <summary>
        ''' The tooltip text is CustomDescription plus, for a positive reason code, the reason's
        ''' text. The tooltip is rewritten only when this text differs from the current one. The
        ''' reason code is stored on the control every time, including zero.
        ''' </summary>
        Private Sub UpdateControlTooltip(ByVal ctrl As CtrlWinClass)
            Dim text As String = ctrl.CustomDescription
            Dim reason As BRISATIXCommunicationModule.DisplayErrorReason = ctrl.NoCommunicationDictionaryID(DisplayState.IsTooltipShown, BitSequenceHelper.IsCommandPending, MdiController.ServerNodes(0), DisplayState.FormStates(WindowIndex).Base.Parola_Ok)
            ' A reason above zero appends the matching DisplayErrorReasonText after a blank line.
            If reason > 0 Then
                text = text & Environment.NewLine & Environment.NewLine & MdiController.DisplayErrorReasonText(reason)
            End If
            If text <> GetTooltipText(ctrl) Then
                SetTooltipText(ctrl, text)
            End If
            ctrl.LatestErrorReasonCode = reason
        End Sub

        ''' <summary>
        ''' Every set stores the field and mirrors it into
        ''' FormStates(WindowIndex).StatoDatiModificati. The "* " title marker and UpdateTitle
        ''' change only on a real transition and only while the form is not Frozen. Setting True
        ''' twice calls UpdateTitle once, and a change made while Frozen leaves the marker as it was
        ''' until a later set.
        ''' </summary>
        Public Property DataModified As Boolean
            Get
                Return _dataModified
            End Get
            Set(value As Boolean)
                _dataModified = value
                DisplayState.FormStates(WindowIndex).StatoDatiModificati = value
                If Not DisplayState.FormStates(WindowIndex).Frozen Then
                    If value Then
                        If _dirtyMarker = "" Then
                            _dirtyMarker = "* "
                            UpdateTitle("")
                        End If
                    Else
                        If _dirtyMarker = "* " Then
                            _dirtyMarker = ""
                            UpdateTitle("")
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns True as soon as one entry in _editorsByKey is enabled, and False for an empty
        ''' dictionary. As a side effect it syncs the visibility of the dynamicchangeimage item in
        ''' the info status strip to this result. It repaints only when that visibility actually
        ''' changed.
        ''' </summary>
        Public Function HasEnabledValueWriter() As Boolean
            Dim result As Boolean = False
            For Each pair As KeyValuePair(Of String, ValueWriterClass) In _editorsByKey
                Dim writerEnabled As Boolean = pair.Value.Enabled
                If writerEnabled Then
                    result = True
                    Exit For
                End If
            Next
            If ContentPanel.Controls("info") IsNot Nothing Then
                ' If the info strip exists, it must contain an item named dynamicchangeimage.
                If Not (DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("dynamicchangeimage").Visible = result) Then
                    DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("dynamicchangeimage").Visible = result
                    DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
                    ContentPanel.Refresh()
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' The base offset is the height of a newly created StatusStrip, that is, the default strip
        ''' height. The calibration session strip's height is added only while IsSessionStripVisible
        ''' reports it shown.
        ''' </summary>
        Public Function GetTopOffset() As Integer
            Dim offset As Integer
            Dim strip As New StatusStrip()
            offset = strip.Height
            If IsSessionStripVisible() Then
                offset += ContentPanel.GetCalibrationSessionStrip().Height
            End If
            Return offset
        End Function

    End Class
End Namespace
