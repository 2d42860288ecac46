' Handles selection, zoom and fitting for a calibration display window's controls. Selection
' methods walk AppState.DisplayState.ControlCache for this WindowIndex, set each
' CtrlWinClass.Selected and then call RefreshSelection. Zoom methods write
' BackGroungControls_Ratio, rebuild through UpdateBackground and RefreshControls, and use
' ComputeFitRatio both to measure how the controls compare with the content area and to update
' SomeControlsAreOutside. Private bounds helpers look up each cached entry's live control through
' TryGetControl and test containment. The last two functions build context-menu items that all
' share OnMenuItemClicked.
Imports VallaLin
Imports MelriZa


Namespace App.Calibration
Partial Friend Class DisplayWindow
#Region "VARIABILI PRIVATE"
    '###################### VARIABILI PRIVATE #####################
#End Region

#Region "TRASCINAMENTO MOUSE"
    '###################### TRASCINAMENTO MOUSE #####################
    Public Sub MoveSelectionBox(ByVal x As Integer, ByVal y As Integer) 'Drag & Drop di tutti i controlli selezionati
        _selectionBox.BringToFront()
        ' The incoming mouse position is in zoomed (on-screen) pixels. It is converted to unzoomed
        ' space, passed through the form state's Approssima_A_Pixel_griglia_Unzoomed_X method,
        ' then converted back, so the box lands on a position that is consistent at any zoom
        ' ratio.
        Dim unzoomedX As Single = ToUnzoomedCoordinate(x + 0)
        Dim snappedX As Single = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(unzoomedX)
        x = ToZoomedCoordinate(snappedX)
        Dim unzoomedY As Single = ToUnzoomedCoordinate(y + 0)
        Dim snappedY As Single = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(unzoomedY)
        y = ToZoomedCoordinate(snappedY)
        ' Only the box's position changes here; its size is left as it is.
        _selectionBox.Left = x
        _selectionBox.Top = y
        SetTopPictureBoxVisible(True)
    End Sub
#End Region

#Region "ZOOM"
    '###################### ZOOM #####################
    Public Sub SelectControlsInArea()
        ' The two corner points may have been dragged in any direction. IsInsideUnzoomedArea swaps
        ' the edges when Left exceeds Right or Top exceeds Bottom, so no ordering is needed here.
        Dim area As Bounds 'areasel - unzoomed
        area.Left = AppState.DisplayState.FormStates(WindowIndex).Unzoomed_X_Punto1_areasel
        area.Top = AppState.DisplayState.FormStates(WindowIndex).Unzoomed_Y_Punto1_areasel
        area.Right = AppState.DisplayState.FormStates(WindowIndex).Unzoomed_X_Punto2_areasel
        area.Bottom = AppState.DisplayState.FormStates(WindowIndex).Unzoomed_Y_Punto2_areasel

        For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            Dim ctrlBounds As Bounds 'ok - unzoomed
            ' A control is selected only if it lies entirely inside the area and editing is
            ' enabled or the current page is 1. Every other control is explicitly deselected, so
            ' this replaces the previous selection instead of adding to it.
            If IsInsideUnzoomedArea(ctrl, area, ctrlBounds) And (AppState.DisplayState.FormStates(WindowIndex).Modifica_Abilitata Or AppState.DisplayState.CurrentPage = 1) Then
                ctrl.Selected = True
            Else
                ctrl.Selected = False
            End If
        Next ctrl

        RefreshSelection(3, False) 'riordina i controlli selezionati
    End Sub

    'Zoom 1:1
    Public Sub ResetZoom()
        If ChildForm IsNot Nothing Then
            ' Does nothing when the ratio is already 1 within a tolerance of 1e-8, so repeated
            ' resets cause no redraw and leave DataModified unset.
            If Not GallaNor.MathModule.UguaglianzaTollerante(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1.0, 0.00000001) Then
                AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio = 1
                UpdateBackground()
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIO").Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 4, ".")
                ' The ratio was just set to 1, so isOneToOne is True here and the zoom-ratio text
                ' and its label end up hidden.
                Dim isOneToOne As Boolean = GallaNor.MathModule.UguaglianzaTollerante(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1.0, 0.00000001)
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIO").Visible = Not isOneToOne
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIOLABEL").Visible = Not isOneToOne
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
                DataModified = True
                ClearSelection()
                RefreshSelection(3, False)
                ' The child form stays hidden while the controls are rebuilt at the new ratio. It
                ' is shown again only after ComputeFitRatio has run.
                DirectCast(ChildForm, Control).Visible = False

                RefreshControls(False, False, True)
                Dim ratio As Single = 1.0F
                ' The ratio computed here is discarded. The call is made for its side effect of
                ' recomputing SomeControlsAreOutside at 1:1; keepSelection True leaves the
                ' selection untouched.
                ComputeFitRatio(True, False, ratio)
                DirectCast(ChildForm, Control).Visible = True
            End If
        End If
    End Sub

    'Zoom tutti
    Public Sub ZoomToBoundary()
        If ChildForm IsNot Nothing Then
            Dim ratio As Single = 1.0F
            ' The first estimate is the ratio that would fit all controls into the content area.
            ' Nothing changes if it is already 1 within 1e-8.
            ComputeFitRatio(True, False, ratio)
            If GallaNor.MathModule.UguaglianzaTollerante(ratio, 1.0, 0.00000001) = False Then
                Dim direction As Single
                ' direction records whether the first estimate asked to shrink (ratio below 1) or
                ' to enlarge. The loop below keeps moving only while new estimates continue in
                ' that same direction.
                If ratio < 1 Then direction = -1 Else direction = 1
                ClearSelection()
                RefreshSelection(3, False)
                DirectCast(ChildForm, Control).Visible = False
                AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio = ratio
                UpdateBackground()
                Dim attempts As Integer = 1
                Dim previousRatio As Single

                ' Each pass re-lays out the controls at the current ratio and asks ComputeFitRatio
                ' for a new estimate. The loop stops when an estimate no longer moves further in
                ' the starting direction. For example, shrinking from 0.8, a new estimate of 0.85
                ' ends the loop with 0.8 still applied. It also stops after at most 10 applied
                ' refinements.
                Do
                    DataModified = True
                    previousRatio = ratio
                    RefreshControls(False, False, True)
                    Dim someOutside As Boolean = ComputeFitRatio(True, False, ratio)
                    If direction < 0 Then
                        'diminuire
                        If ratio >= previousRatio Then Exit Do
                    Else
                        'aumentare
                        If ratio <= previousRatio Then Exit Do
                    End If
                    ' The stored ratio is only overwritten after the direction check, so an
                    ' estimate that reverses direction is never applied.
                    AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio = ratio
                    UpdateBackground()

                    DataModified = True
                    attempts += 1
                    If attempts > 10 Then Exit Do
                Loop

                ' The status bar is updated once, from the final stored ratio. Its ratio text and
                ' label are hidden when that ratio is 1 within 1e-8.
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIO").Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 4, ".")
                Dim isOneToOne As Boolean = GallaNor.MathModule.UguaglianzaTollerante(AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1.0, 0.00000001)
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIO").Visible = Not isOneToOne
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("ZOOMRATIOLABEL").Visible = Not isOneToOne
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
                DirectCast(ChildForm, Control).Visible = True
            End If
        End If
    End Sub
#End Region

#Region "OTTIMIZZA"
    '###################### OTTIMIZZA #####################
    Public Sub FitFormToControls()
        If ChildForm IsNot Nothing Then
            ' The area starts as the visible content area below the top offset. It is then
            ' stretched right and down to cover any control that is not fully inside it. Left and
            ' Top stay 0, so controls beyond the left or top edge do not widen it.
            Dim area As Bounds
            area.Left = 0
            area.Top = 0
            area.Right = ContentPanel.Width - 0
            area.Bottom = ContentPanel.Height - GetTopOffset() - 0

            For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                Dim ctrlBounds As Bounds
                If IsInsideArea(ctrl, area, ctrlBounds) = False Then
                    If ctrlBounds.Right > area.Right Then area.Right = ctrlBounds.Right
                    If ctrlBounds.Bottom > area.Bottom Then area.Bottom = ctrlBounds.Bottom
                End If
            Next ctrl

            ' The window object is a different type in each style, so the cast depends on
            ' IsMetroStyle. Both branches apply the same sizes: the content extent plus the fixed
            ' margins and GetTopOffset.
            If CalibrationOptions.ActiveTabTracker.IsMetroStyle = False Then
                DirectCast(ChildForm, ChildForm_NATIVE).Width = area.Right + 16
                DirectCast(ChildForm, ChildForm_NATIVE).Height = area.Bottom + GetTopOffset() + 39
            Else
                DirectCast(ChildForm, ChildForm_METRO).Width = area.Right + 16
                DirectCast(ChildForm, ChildForm_METRO).Height = area.Bottom + GetTopOffset() + 39
            End If

            Dim ratio As Single = 1.0F
            ' Run after the resize so that SomeControlsAreOutside reflects the new window size;
            ' the ratio value itself is not used.
            ComputeFitRatio(True, False, ratio)
        End If
    End Sub
#End Region

#Region "ZOOMALL - CONTROLLI DISATIVI SE ESCONO DALLO SCHERMO"
    '###################### ZOOMALL - CONTROLLI DISATIVI SE ESCONO DALLO SCHERMO #####################
    Public Function ComputeFitRatio(ByVal keepSelection As Boolean, ByVal checkNegative As Boolean, ByRef ratio As Single) As Boolean
        ' Returns whether any control does not fit fully inside the content area. Through ratio it
        ' returns the scale that would make the union of control bounds fit, multiplied by a
        ' control's SizeRatio. On the early-return paths, ratio is left as the caller passed it.
        Dim someOutside As Boolean = False
        ' With no controls, the outside flag is cleared and the status-bar indicator is hidden.
        ' This happens only if the "info" strip exists.
        If GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.NoControls Then
            AppState.DisplayState.FormStates(WindowIndex).SomeControlsAreOutside = False
            If ContentPanel.Controls("info") IsNot Nothing Then
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("outsidecontrolsimage").Visible = AppState.DisplayState.FormStates(WindowIndex).SomeControlsAreOutside
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
                ContentPanel.Refresh()
            End If
            Return False
        End If

        If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            Select Case AppState.DisplayState.FormStates(WindowIndex).CalibrationListType
                ' Cases 103 and 123 are empty on purpose, so they fall through to the full
                ' computation. Cases 104, 105, 124 and 125 return False without touching the flag
                ' or the ratio.
                Case 103, 123
                Case 104, 105, 124, 125
                    Return False
            End Select
        End If

        Dim windowArea As Bounds 'full window
        windowArea.Left = 0
        windowArea.Top = 0
        windowArea.Right = ContentPanel.Width - 0
        windowArea.Bottom = ContentPanel.Height - GetTopOffset() - 0

        ' allBounds starts at its default values and only ever grows outward. Its Left and Top
        ' therefore move only when a control extends past them, and Right and Bottom start from
        ' that default.
        Dim allBounds As Bounds
        Dim sizeRatio As Single = 1.0F
        Dim fitRatio As Single = 1.0F

        For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            Dim displayControl As New Control 'di servizio. lui amico mio lo devo creare...
            Dim found As Boolean
            TryGetControl(ctrl.MyKeyInCollection, found, displayControl)
            ' sizeRatio is overwritten on every pass, so the value multiplied in at the end is the
            ' one from the last control enumerated.
            sizeRatio = DirectCast(displayControl, IDisplayControl).SizeRatio

            Dim isNegative As Boolean = False
            ' With checkNegative, a control with any edge below zero is counted as inside. It is
            ' therefore never flagged as outside or selected for that reason.
            If checkNegative = True Then 'aggiunto 23/04/2015
                Dim actualBounds As Bounds = GetControlBounds(ctrl)
                If actualBounds.Left < 0 Or actualBounds.Right < 0 Or actualBounds.Top < 0 Or actualBounds.Bottom < 0 Then
                    isNegative = True
                End If
            End If

            Dim ctrlBounds As Bounds
            ' Or is not short-circuiting, so IsInsideArea still runs when isNegative is True. This
            ' means ctrlBounds is always filled for the union below.
            If isNegative = True Or IsInsideArea(ctrl, windowArea, ctrlBounds) Then
                ' When keepSelection is False, the selection is rewritten to exactly the controls
                ' that are outside the area.
                If keepSelection = False Then ctrl.Selected = False
            Else
                someOutside = True
                If keepSelection = False Then ctrl.Selected = True
            End If

            If allBounds.Left > ctrlBounds.Left Then allBounds.Left = ctrlBounds.Left
            If allBounds.Top > ctrlBounds.Top Then allBounds.Top = ctrlBounds.Top
            If allBounds.Right < ctrlBounds.Right Then allBounds.Right = ctrlBounds.Right
            If allBounds.Bottom < ctrlBounds.Bottom Then allBounds.Bottom = ctrlBounds.Bottom
        Next ctrl

        If AppState.DisplayState.IsReady = True Then
            Dim candidate As Single = 1.0F
            ' The fit is the smaller of the width and height ratios. Example: an 800×600 area with
            ' controls reaching to 1000×500 gives 0.8 and 1.2, so 0.8. A non-positive extent
            ' leaves that axis at the previous candidate.
            If allBounds.Right > 0 Then candidate = windowArea.Right / allBounds.Right
            fitRatio = candidate
            If allBounds.Bottom > 0 Then candidate = windowArea.Bottom / allBounds.Bottom
            If candidate < fitRatio Then fitRatio = candidate
        End If

        ' If the display state is not ready, fitRatio stays 1 and the result is just sizeRatio.
        ratio = fitRatio * sizeRatio
        If keepSelection = False Then RefreshSelection(3, False)

        AppState.DisplayState.FormStates(WindowIndex).SomeControlsAreOutside = someOutside

        Return someOutside
    End Function
#End Region

#Region "STACK - SELEZIONA I CONTROLLI IMPILATI"
    '###################### STACK - SELEZIONA I CONTROLLI IMPILATI #####################
    Public Function SelectStackedControls(Optional ByVal keepSelection As Boolean = False) As Boolean
        ' A control counts as stacked when its on-screen rectangle lies entirely within another
        ' control's rectangle. Only the contained control is selected, and two controls with
        ' identical bounds select each other.
        Dim someStacked As Boolean = False

        If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            Select Case AppState.DisplayState.FormStates(WindowIndex).CalibrationListType
                ' Calibration list types 103 and 123 skip the check, returning False and leaving
                ' the selection and the SomeControlsAreStacked flag unchanged.
                Case 103, 123
                    Return False
            End Select
        End If

        'inizializza
        For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            If keepSelection = False Then ctrl.Selected = False
        Next ctrl

        ' Every ordered pair is compared, so the cost grows with the square of the number of
        ' controls. Matching is by MyKeyInCollection, so a control is never compared with itself.
        For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            Dim ctrlArea As Bounds = GetControlBounds(ctrl)
            For Each other As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                If other.MyKeyInCollection <> ctrl.MyKeyInCollection Then
                    Dim otherBounds As Bounds
                    If IsInsideArea(other, ctrlArea, otherBounds) Then
                        someStacked = True
                        If keepSelection = False Then other.Selected = True
                    End If
                End If
            Next other
        Next ctrl

        If keepSelection = False Then RefreshSelection(3, False)
        AppState.DisplayState.FormStates(WindowIndex).SomeControlsAreStacked = someStacked

        Return someStacked
    End Function
#End Region

#Region "SELEZIONE PARENTELA CONTROLLI"
    '###################### SELEZIONE PARENTELA CONTROLLI #####################
    Public Sub SelectByFileName(ByVal fileName As String)
        For Each ctrl As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            ' Text controls and controls with an empty DbMisCompleto_get value are skipped
            ' entirely, so their selection state is left unchanged.
            If ctrl.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                If ctrl.DbMisCompleto_get() <> "" Then
                    ' The comparison uses the file name without folder or extension and ignores
                    ' case. For example, "Pump1.mdb" matches a fileName of "pump1".
                    Dim ctrlFileName As String = UCase(System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get()))
                    If ctrlFileName.ToUpper = fileName.ToUpper Then ctrl.Selected = True Else ctrl.Selected = False
                End If
            End If
        Next ctrl

        RefreshSelection(3, False)
    End Sub
#End Region

#Region "ORDINA SELEZIONE"
    ''' <summary>
    ''' Packs the alignment rectangles (Unzoomed_tmp_alignment coordinates) of the selected
    ''' controls, or all controls when selectedOnly is False, into positions. Each entry keeps its
    ''' index into controls so callers can map back. The function returns the last filled index, or
    ''' -1 when nothing qualifies.
    ''' </summary>
    Private Function BuildSortedPositions(ByVal sortLeftMiddle As Boolean, ByVal sortTop As Boolean, ByVal selectedOnly As Boolean, ByRef positions As PositionAndSize(), ByVal controls As List(Of CtrlWinClass)) As Integer
        Dim lastIndex As Integer = -1
        ReDim positions(controls.Count - 1)
        For index As Integer = 0 To controls.Count - 1
            Dim ctrl As CtrlWinClass = controls(index)
            If ctrl.Selected = True Or selectedOnly = False Then
                lastIndex += 1
                positions(lastIndex) = New PositionAndSize(ctrl.Unzoomed_tmp_alignment_x1, ctrl.Unzoomed_tmp_alignment_y1, ctrl.Unzoomed_tmp_alignment_x2 - ctrl.Unzoomed_tmp_alignment_x1, ctrl.Unzoomed_tmp_alignment_y2 - ctrl.Unzoomed_tmp_alignment_y1, index)
            End If
        Next index

        ' On -1, positions is left at its full preallocated length with default entries, so
        ' callers must rely on the return value rather than the array length.
        If lastIndex = -1 Then Return lastIndex

        ReDim Preserve positions(lastIndex)

        ' When both flags are set, the left-middle sort runs last and decides the final order.
        ' Array.Sort is not stable, so the top ordering is not kept among ties.
        If sortTop = True Then
            Dim comparer As New PositionComparerTop()
            Array.Sort(positions, comparer)
        End If

        If sortLeftMiddle = True Then
            Dim comparer As New PositionComparerLeftMiddle()
            Array.Sort(positions, comparer)
        End If

        Return lastIndex
    End Function


    ''' <summary>
    ''' Returns the control's on-screen Left/Top/Width/Height rectangle. If TryGetControl does not
    ''' find the control, all edges stay at their defaults.
    ''' </summary>
    Private Function GetControlBounds(ByVal ctrl As CtrlWinClass) As Bounds
        'x1y1 è il punto sup sx e x2y2 è il punto inf dx del rettangolo del controllo
        Dim result As New Bounds
        Dim found As Boolean
        Dim displayControl As New Control 'di servizio. lui amico mio lo devo creare...
        TryGetControl(ctrl.MyKeyInCollection, found, displayControl)
        If found = True Then
            result.Top = displayControl.Top
            result.Left = displayControl.Left
            result.Bottom = displayControl.Top + displayControl.Height
            result.Right = displayControl.Left + displayControl.Width
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same shape as GetControlBounds, but built from the IDisplayControl
    ''' ControlLeft/ControlTop/ControlWidth/ControlHeight values rather than the on-screen
    ''' properties.
    ''' </summary>
    Private Function GetDisplayControlBounds(ByVal ctrl As CtrlWinClass) As Bounds
        'x1y1 è il punto sup sx e x2y2 è il punto inf dx del rettangolo del controllo
        Dim result As New Bounds
        Dim found As Boolean
        Dim displayControl As New Control 'di servizio. lui amico mio lo devo creare...
        TryGetControl(ctrl.MyKeyInCollection, found, displayControl)
        If found = True Then
            result.Top = DirectCast(displayControl, IDisplayControl).ControlTop
            result.Left = DirectCast(displayControl, IDisplayControl).ControlLeft
            result.Bottom = DirectCast(displayControl, IDisplayControl).ControlTop + DirectCast(displayControl, IDisplayControl).ControlHeight
            result.Right = DirectCast(displayControl, IDisplayControl).ControlLeft + DirectCast(displayControl, IDisplayControl).ControlWidth
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the IDisplayControl values, which SelectControlsInArea compares against the unzoomed
    ''' selection points. ctrlBounds is filled whenever the control is found, even when the function
    ''' returns False.
    ''' </summary>
    Private Function IsInsideUnzoomedArea(ByVal ctrl As CtrlWinClass, ByVal area As Bounds, ByRef ctrlBounds As Bounds) As Boolean
        Dim found As Boolean
        Dim displayControl As New Control 'di servizio. lui amico mio lo devo creare...
        TryGetControl(ctrl.MyKeyInCollection, found, displayControl)
        If found = True Then
            ctrlBounds.Left = DirectCast(displayControl, IDisplayControl).ControlLeft
            ctrlBounds.Top = DirectCast(displayControl, IDisplayControl).ControlTop
            ctrlBounds.Right = DirectCast(displayControl, IDisplayControl).ControlLeft + DirectCast(displayControl, IDisplayControl).ControlWidth
            ctrlBounds.Bottom = DirectCast(displayControl, IDisplayControl).ControlTop + DirectCast(displayControl, IDisplayControl).ControlHeight

            If area.Left > area.Right Then GallaNor.MathModule.Swap(area.Left, area.Right)
            If area.Top > area.Bottom Then GallaNor.MathModule.Swap(area.Top, area.Bottom)
            ' All four edges are inclusive, so a control whose edge lies exactly on the area's
            ' edge still counts as inside.
            If ctrlBounds.Top >= area.Top And ctrlBounds.Bottom <= area.Bottom And ctrlBounds.Left >= area.Left And ctrlBounds.Right <= area.Right Then Return True Else Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same test as IsInsideUnzoomedArea, but against the control's on-screen rectangle. It is used
    ''' by the fit, stack and form-sizing routines, which work in content-panel pixels. If the
    ''' control is not found, the result is False and ctrlBounds is left unchanged.
    ''' </summary>
    Private Function IsInsideArea(ByVal ctrl As CtrlWinClass, ByVal area As Bounds, ByRef ctrlBounds As Bounds) As Boolean
        Dim found As Boolean
        Dim displayControl As New Control 'di servizio. lui amico mio lo devo creare...

        TryGetControl(ctrl.MyKeyInCollection, found, displayControl)
        If found = True Then
            ctrlBounds.Top = displayControl.Top
            ctrlBounds.Left = displayControl.Left
            ctrlBounds.Bottom = displayControl.Top + displayControl.Height
            ctrlBounds.Right = displayControl.Left + displayControl.Width
            If area.Left > area.Right Then GallaNor.MathModule.Swap(area.Left, area.Right)
            If area.Top > area.Bottom Then GallaNor.MathModule.Swap(area.Top, area.Bottom)
            If ctrlBounds.Top >= area.Top And ctrlBounds.Bottom <= area.Bottom And ctrlBounds.Left >= area.Left And ctrlBounds.Right <= area.Right Then Return True Else Return False
        Else
            Return False
        End If
    End Function
#End Region

#Region "crea menu contestuale"
    'crea menu contestuale
    Public Function AddSeparatorMenuItem(ByVal items As ToolStripItemCollection, ByVal itemName As String) As ToolStripSeparator
        ' Name and Tag both carry itemName, so the separator can be found by key in the
        ' collection; the same instance is added and returned.
        Dim separator As New ToolStripSeparator
        separator.Tag = itemName
        separator.Name = itemName
        AddSeparatorMenuItem = separator
        items.Add(AddSeparatorMenuItem)
    End Function

    Public Function CreateMenuItem(ByVal items As ToolStripItemCollection, ByVal itemName As String) As ToolStripMenuItem
        Dim caption As String = ""
        ' The caption is looked up by itemName in the language data set under "frmWinEditor" and
        ' the current title text, so the visible text follows the active language.
        caption = GallaNor.EvneZa.GetMenuItem(App.Devices.MdiController.LanguageDataSet, "frmWinEditor", AppState.DisplayState.TitleText, itemName, "", Nothing, False)
        Dim menuItem As New ToolStripMenuItem(caption)
        menuItem.Tag = itemName
        menuItem.Name = itemName
        CreateMenuItem = menuItem
        ' A new font keeps the existing family but takes a size derived from the display
        ' ScaleFactor.
        CreateMenuItem.Font = New System.Drawing.Font(CreateMenuItem.Font.FontFamily.Name, GallaNor.FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor))
        items.Add(CreateMenuItem)
        ' Every item created here shares OnMenuItemClicked, which can tell items apart by their
        ' Name or Tag.
        AddHandler menuItem.Click, AddressOf OnMenuItemClicked
    End Function
#End Region

End Class
End Namespace
