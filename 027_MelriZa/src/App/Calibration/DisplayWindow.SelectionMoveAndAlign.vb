' Moves, pastes, aligns and resizes the controls selected in one calibration display window. It
' works on the CtrlWinClass entries in DisplayState.ControlCache for WindowIndex and on their
' on-screen WinForms counterparts, which it looks up by key. UpdateSelectionBounds measures the
' selection's on-screen rectangle, stores each selected control's offset from its top-left corner
' and sets up CalibrationWindowLoader for picking a destination. MoveSelectedControls and
' PasteSelectedControls later add a destination increment to those stored offsets. Each edit calls
' PushUndoState on a control before changing it and PushRedoState after re-placing it with
' PlaceControl, then marks the data modified. IsSelectionCompatible limits moves and pastes to
' controls whose communication line settings agree with the window's updatable controls.
Imports LandaVik
Imports VallaLin
Imports GallaNor
Imports MelriZa
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports MenuUtilities
Imports Access
Imports DeviceLink
Imports BitSequenceConversion
Imports DisplayControl

Namespace App.Calibration
Partial Friend Class DisplayWindow


    ''' <summary>
    ''' Repositions every selected, line-compatible control of this window to its stored selection
    ''' offset plus the destination increment. The increment is scaled by
    ''' MdiController.DefaultPageRows for X and by DefaultColumnCount for Y. With
    ''' CloneAsVirtualControl set, positions are left unchanged and each control is only re-placed.
    ''' It gets an undo entry but no redo entry, and the selection is cleared afterwards.
    ''' </summary>
    Public Sub MoveSelectedControls(ByVal IncrementoXControlli As Integer, ByVal IncrementoYControlli As Integer, Optional ByVal CloneAsVirtualControl As Boolean = False)
        Dim FoundControl As Boolean
        'devo muovere tutti i controlli selezionati relativamente al controllo preso come riferimento
        For Each miocontrollo In DisplayState.ControlCache(WindowIndex).Values

            If miocontrollo.Selected _
                        Then
                ' Controls whose line settings conflict with the window's updatable controls are
                ' skipped entirely: they get no undo entry and are not moved.
                If IsSelectionCompatible(miocontrollo) Then
                    PushUndoState(miocontrollo)

                    If CloneAsVirtualControl = False Then
                        ' The offset comes from UpdateSelectionBounds. For example, with a stored
                        ' offset of 100, an increment of 55 and a factor of 10, the control lands
                        ' at 100 + 550 = 650.
                        miocontrollo.ControlUnzoomedXPosition = miocontrollo.unzoomed_dx_vertice_selezione + _
                                     IncrementoXControlli * MdiController.DefaultPageRows
                        miocontrollo.ControlUnzoomedYPosition = miocontrollo.unzoomed_dy_vertice_selezione + _
                                     IncrementoYControlli * MdiController.DefaultColumnCount
                    End If

                    Dim TempControl As New System.Windows.Forms.Control
                    ' Placement only runs when an on-screen control exists for this key. Otherwise
                    ' the model position still changes, but nothing is re-placed and no redo state
                    ' is recorded.
                    Me.TryGetControl(miocontrollo.MyKeyInCollection,
                        FoundControl,
                        TempControl)
                    If FoundControl Then
                        TempControl.Visible = True
                        ' Passes the current CalibrationWindowLoader.Level, which
                        ' UpdateSelectionBounds sets to 2, whereas the alignment and paste paths
                        ' pass -1.
                        PlaceControl(False, miocontrollo,
                        CalibrationWindowLoader.Level, False, True, True, False)

                        If Not CloneAsVirtualControl Then
                            PushRedoState(miocontrollo)

                        End If
                    End If

                End If
            End If

        Next
        DataModified = True

        ' In clone mode the selection is dropped. For a child-kind window the current window
        ' reference and the alignment groups are reset as well.
        If CloneAsVirtualControl Then
            ClearSelection()
            If GetChildKind() Then
                DisplayWindowManager.CurrentWindow = Nothing
                Me.AlignmentGroups.Clear()
            End If


        End If

        ' Child-kind windows just refresh their controls. Other windows recompute the fit ratio
        ' starting from 1 and restack the selection, ignoring both boolean results.
        If GetChildKind() Then
            RefreshControls(False, False, False)
        Else

            Dim ratio As Single = 1
            If ComputeFitRatio(True, False, ratio) Then
            End If
            If SelectStackedControls(True) Then
            End If

        End If
        ' RefreshSelection runs on both branches after a move.
        RefreshSelection(3, False)
    End Sub

    ''' <summary>
    ''' Prepares a move or paste by measuring the selection's screen rectangle and recording each
    ''' selected control's unzoomed offset from its top-left corner. It then shows the selection box
    ''' over that rectangle and sets CalibrationWindowLoader to level 2. Returns at once when
    ''' nothing is selected.
    ''' </summary>
    Public Sub UpdateSelectionBounds()
        If Not HasSelection() Then
            Exit Sub
        End If

        ' Old alignment groups are discarded because the selection is being re-anchored.
        Me.AlignmentGroups.Clear()

        'devo muovere tutti i controlli selezionati relativamente al controllo preso come riferimento
        Dim min_dx, _
                                min_dy, _
                                max_dx, _
                                max_dy As Integer
        ' min_dx and min_dy receive the top-left corner, while max_dx and max_dy receive the width
        ' and height, not the right and bottom edges.
        GetSelectionBounds(min_dx, _
                                min_dy, _
                                max_dx, _
                                max_dy)
        For Each miocontrollo In DisplayState.ControlCache(WindowIndex).Values

            If miocontrollo.Selected Then

                Dim temp_unzoomed_dx As Single
                Dim temp_unzoomed_dy As Single

                ' The corner is converted from screen pixels to unzoomed units and then scaled by
                ' the same factors that MoveSelectedControls and PasteSelectedControls use. An
                ' increment added there is therefore measured from the same origin.
                temp_unzoomed_dx = ToUnzoomedCoordinate(min_dx)

                temp_unzoomed_dy = ToUnzoomedCoordinate(min_dy)

                ' For instance, a control at unzoomed X 500 with a converted corner of 40 and a
                ' factor of 10 stores an offset of 500 - 400 = 100. CInt rounds the scaled corner
                ' to an integer before the subtraction.
                miocontrollo.unzoomed_dx_vertice_selezione = miocontrollo.ControlUnzoomedXPosition - CInt(temp_unzoomed_dx * MdiController.DefaultPageRows)
                miocontrollo.unzoomed_dy_vertice_selezione = miocontrollo.ControlUnzoomedYPosition - CInt(temp_unzoomed_dy * MdiController.DefaultColumnCount)
            End If


        Next

        ' Width and Height take the extents, so the box spans exactly the union of the selected
        ' controls.
        _selectionBox.Left = min_dx
        _selectionBox.Top = min_dy
        _selectionBox.Width = max_dx
        _selectionBox.Height = max_dy

        ' CalibrationWindowLoader.Mode receives the same rectangle as left, top, right and bottom
        ' edges, with right and bottom rebuilt by adding the extents back to the corner. The
        ' window's background ratio and index are stored alongside.
        CalibrationWindowLoader.ScaleFactor = DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
        CalibrationWindowLoader.Mode.Left = min_dx
        CalibrationWindowLoader.Mode.Top = min_dy
        CalibrationWindowLoader.Mode.Bottom = min_dy + max_dy
        CalibrationWindowLoader.Mode.Right = min_dx + max_dx
        CalibrationWindowLoader.PendingWindowIndex = WindowIndex
        ' SendToBack places the box beneath the controls in z-order.
        _selectionBox.SendToBack()
        _selectionBox.Show()
        ' Level 2 is the value MoveSelectedControls later passes to PlaceControl.
        CalibrationWindowLoader.Level = 2

        CalibrationWindowLoader.IsActive = True
        MdiController.ShowStatusMessage(MenuItemLookup.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT"))
    End Sub

    ''' <summary>
    ''' Creates a copy in this window of every selected, line-compatible control, placed at its
    ''' stored offset plus the increment and given a fresh ID and key. The new keys are written to
    ''' ControlIn_a_Clipboard, which is resized to hold exactly them. When nothing is pasted, the
    ''' array is left untouched and False is returned.
    ''' </summary>
    Public Function PasteSelectedControls(ByVal XIncrement As Integer,
                                        ByVal YIncrement As Integer,
                                        ByRef ControlIn_a_Clipboard() As String) As Boolean

        ' i starts at -1 so the first pasted key goes to index 0.
        Dim i As Integer
        i = -1

        PasteSelectedControls = False

        ' A snapshot of clones from every window's cache. The loop below adds to
        ' ControlCache(WindowIndex), which would otherwise be modified while being enumerated.
        ' Selected controls of other windows are pasted here too.
        Dim listaControlli_temporanea As New List(Of CtrlWinClass)

        For Each miaCollection In DisplayState.ControlCache.Values

            For Each miocontrollo In miaCollection.Values

                listaControlli_temporanea.Add(CType(miocontrollo.Clone, CtrlWinClass))

            Next

        Next

        For Each miocontrollo In listaControlli_temporanea

            If miocontrollo.Selected Then
                If IsSelectionCompatible(miocontrollo) Then

                    Dim NewControlloWinClass As CtrlWinClass
                    NewControlloWinClass = CType(miocontrollo.Clone(), CtrlWinClass)

                    ' The copy belongs to this window even when its source was in another one, and
                    ' it starts unselected.
                    NewControlloWinClass.windowindex = WindowIndex

                    NewControlloWinClass.Selected = False

                    NewControlloWinClass.ControlUnzoomedXPosition = NewControlloWinClass.unzoomed_dx_vertice_selezione + _
                               XIncrement * MdiController.DefaultPageRows
                    NewControlloWinClass.ControlUnzoomedYPosition = NewControlloWinClass.unzoomed_dy_vertice_selezione + _
                               YIncrement * MdiController.DefaultColumnCount
                    ' The ID comes from NextControlId for this window and doubles as the write
                    ' order. The collection key is built from the window index and that ID.
                    NewControlloWinClass.ID = CalibrationWindowLoader.NextControlId(WindowIndex)
                    NewControlloWinClass.OrdineScritturaPerLogStoreEChart = NewControlloWinClass.ID
                    NewControlloWinClass.MyKeyInCollection = CalibrationWindowLoader.BuildTimestampedId(WindowIndex,
                                                               NewControlloWinClass.ID)

                    i = i + 1
                    ' ReDim Preserve grows the array by one each time, so after k pastes it holds
                    ' exactly k keys. Any older entries beyond them are dropped.
                    ReDim Preserve ControlIn_a_Clipboard(i)


                    ControlIn_a_Clipboard(i) = NewControlloWinClass.MyKeyInCollection

                    ' CtrlAggiornabile is False only while the undo snapshot is taken, so the undo
                    ' entry records the copy as not updatable. It is True again before the copy
                    ' joins the cache.
                    NewControlloWinClass.CtrlAggiornabile = False

                    PushUndoState(NewControlloWinClass)

                    NewControlloWinClass.CtrlAggiornabile = True


                    ' The copy is added under its ID, and CreateControl then builds the on-screen
                    ' counterpart that PlaceControl positions below.
                    DisplayState.ControlCache(WindowIndex).Add(NewControlloWinClass.ID, NewControlloWinClass)

                    CreateControl(NewControlloWinClass)
                    Dim UnzoomedDxValueChanged As Boolean
                    UnzoomedDxValueChanged = False

                    If NewControlloWinClass.CtrlAggiornabile Then
                        ' Type-specific setup follows. Potentiometers refresh their calibration
                        ' window and range, gauges recompute their ticks, and measurement controls
                        ' with a command lose their defined command size.
                        Select Case NewControlloWinClass.tipo

                            Case CtrlTypeEnum.CTRL_TIPO_POT

                                ' UnzoomedDxValueChanged goes into this refresh, and the later
                                ' PlaceControl call runs only if it is still False afterwards.
                                PotentiometerCalibrationModule.RefreshCalibrationWindow(False,
                                NewControlloWinClass,
                                1100,
                                False, UnzoomedDxValueChanged)

                                DeviceLinkModule.ConfigurePotRange(NewControlloWinClass.windowindex, NewControlloWinClass)


                                If DeviceLinkModule.LinkEnabled Then
                                    ' With the link enabled and slider ID 7, the copy takes the
                                    ' pointer value read for the source control from the source
                                    ' control's own window form.
                                    If NewControlloWinClass.PotSliderID = 7 Then

                                        SetPotentiometerValue(NewControlloWinClass,
                                                          DisplayState.DisplayForms(miocontrollo.windowindex).GetPointerValue(miocontrollo))

                                    End If
                                End If
                            Case CtrlTypeEnum.CTRL_TIPO_GAUGE

                                BitSequenceHelper.ComputeGaugeTicks(NewControlloWinClass.windowindex, NewControlloWinClass)

                            Case CtrlTypeEnum.CTRL_TIPO_MIS

                                If NewControlloWinClass.CommandEnabled Then
                                    NewControlloWinClass.CommandSizeIsDefined = False
                                End If

                        End Select
                    End If


                    If UnzoomedDxValueChanged = False Then

                        PlaceControl(False,
                        NewControlloWinClass,
                        -1, False, True, True, False)
                    End If
                    PushRedoState(NewControlloWinClass)
                    PasteSelectedControls = True
                End If
            End If
        Next

        ' All refreshing runs once after the loop, and only when at least one control was pasted.
        If PasteSelectedControls Then
            CountUpdatableControls(WindowIndex)
            CalibrationWindowLoader.RedrawWindow(WindowIndex)
            CalibrationWindowLoader.RedrawWindowProperties(WindowIndex)
            RefreshStatus(False)
            If DisplayWindowManager.CurrentWindow IsNot Nothing Then
                RefreshControlsByName(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get(), False)
            End If
            DeviceLinkModule.ReconnectIfNeeded()
            CalibrationWindowLoader.RefreshLearnState()
            DataModified = True
            ' Unlike MoveSelectedControls, this path calls RefreshSelection only for child-kind
            ' windows.
            If GetChildKind() Then
                RefreshControls(False, False, False)
                RefreshSelection(3, False)
            Else
                Dim ratio As Single = 1
                If ComputeFitRatio(True, False, ratio) Then
                End If
                If SelectStackedControls(True) Then
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns False only when all of these hold: the control is bound to a variable and is not a
    ''' text control; its variable has a non-empty line other than the line type with code 4, plus
    ''' non-zero bit rate and data bit rate; and some updatable, non-text control in this window
    ''' with a non-empty line and non-zero bit rate disagrees on line, bit rate or data bit rate. In
    ''' every other case, including an unbound control, it returns True.
    ''' </summary>
    Private Function IsSelectionCompatible(ByVal miocontrollo As CtrlWinClass) As Boolean
        Dim i As Boolean

        i = True


        Dim LineaByVariable As String
        Dim BitRateInBitPerSec_byVar As Integer
        Dim unsignDataBitRate As Integer

        LineaByVariable = ""
        BitRateInBitPerSec_byVar = 0
        unsignDataBitRate = 0

        ' The three settings are read from the variable record on the first server node. An
        ' unbound control keeps the empty defaults, which make the check below pass.
        If miocontrollo.DbMisBasePuro_get() <> "" Then
            LineaByVariable = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo.DbMisBasePuro_get()).LineString_Application
            BitRateInBitPerSec_byVar = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo.DbMisBasePuro_get()).BitRate_Application
            unsignDataBitRate = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo.DbMisBasePuro_get()).DataBitRate_Application
        Else
            SuperDebugPrint("no db")
        End If

        ' A control with any setting missing, or on the line type with code 4, is accepted without
        ' scanning the window.
        If miocontrollo.DbMisBasePuro_get() <> "" _
                And miocontrollo.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO _
                And LineaByVariable <> "" _
                And LineaByVariable <> LorneNex.CommunicationLineTypeHelper.FromCodeToString(CType(4, LorneNex.CommunicationLineType)) _
                And BitRateInBitPerSec_byVar <> 0 _
                And unsignDataBitRate <> 0 Then

            ' If the control itself is in this window, it matches its own settings and never
            ' causes a rejection. Example: a control on line L at bit rate 500000 is rejected when
            ' an updatable one on line L runs at 250000, even if their data bit rates agree.
            For Each miocontrollo2 In DisplayState.ControlCache(WindowIndex).Values

                If miocontrollo2.CtrlAggiornabile Then
                    If miocontrollo2.DbMisBasePuro_get() <> "" Then
                        If miocontrollo2.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO And miocontrollo2.DbMisBasePuro_get() <> "" Then
                            ' Window controls with an empty line or zero bit rate are ignored.
                            ' Once they pass this test their data bit rate is compared too, so a
                            ' zero data bit rate there still counts as a difference.
                            If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo2.DbMisBasePuro_get()).LineString_Application <> "" _
                                    And MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo2.DbMisBasePuro_get()).BitRate_Application <> 0 Then

                                If LineaByVariable <> MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo2.DbMisBasePuro_get()).LineString_Application _
                                        Or BitRateInBitPerSec_byVar <> MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo2.DbMisBasePuro_get()).BitRate_Application _
                                        Or unsignDataBitRate <> MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(miocontrollo2.DbMisBasePuro_get()).DataBitRate_Application _
                                       Then
                                    ' One conflict is enough to reject, so the scan stops.
                                    i = False
                                    Exit For
                                End If
                            End If
                        End If


                    Else
                    End If

                End If
            Next
        End If


        Return i
    End Function

    ''' <summary>
    ''' Checks the selected controls across every window's cache, not only this one.
    ''' </summary>
    Private Function AreAllSelectedCompatible() As Boolean

        AreAllSelectedCompatible = True


        For Each miaCollection In DisplayState.ControlCache.Values

            For Each miocontrollo In miaCollection.Values
                If miocontrollo.Selected _
                            Then
                    If IsSelectionCompatible(miocontrollo) = False Then
                        AreAllSelectedCompatible = False
                        ' Exit For leaves only the inner loop. The outer loop keeps going, but the
                        ' result cannot return to True.
                        Exit For
                    End If
                End If

            Next
        Next

    End Function

    ''' <summary>
    ''' Gives each updatable, selected control of this window the reference control's unzoomed X,
    ''' and passes its Y through the form state's Approssima_A_Pixel_griglia_Unzoomed_Y. Selected
    ''' controls that are not updatable stay where they are. The line-compatibility check used by
    ''' moves is not applied here.
    ''' </summary>
    Public Sub AlignSelectedLeft(ByVal miocontrollo As CtrlWinClass)
        If HasSelection() = False Then
            Exit Sub
        End If

        Dim FoundControl As Boolean

        'devo muovere tutti i controlli selezionati relativamente al controllo preso come riferimento
        For Each qqmiocontrollo In DisplayState.ControlCache(WindowIndex).Values

            If qqmiocontrollo.CtrlAggiornabile Then
                If qqmiocontrollo.Selected _
                        Then

                    PushUndoState(qqmiocontrollo)

                    ' The reference is read on every iteration. If it is itself selected it is
                    ' given its own X, so the value later controls copy does not shift.
                    qqmiocontrollo.ControlUnzoomedXPosition = miocontrollo.ControlUnzoomedXPosition
                    qqmiocontrollo.ControlUnzoomedYPosition = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(qqmiocontrollo.ControlUnzoomedYPosition)
                    Dim TempControl As New System.Windows.Forms.Control
                    Me.TryGetControl(qqmiocontrollo.MyKeyInCollection,
                                                    FoundControl,
                                                    TempControl)
                    ' Undo is pushed for every processed control, but redo only when the on-screen
                    ' control is found.
                    If FoundControl Then
                        TempControl.Visible = True
                        PlaceControl(False, qqmiocontrollo,
                        -1, False, True, True, False)
                        PushRedoState(qqmiocontrollo)
                    End If

                End If
            End If

        Next

        ' Redraw, reconnect and status update run once after all controls are aligned. Then the
        ' alignment groups are dropped and the selection is refreshed.
        CalibrationWindowLoader.RedrawWindow(WindowIndex)
        DeviceLinkModule.ReconnectIfNeeded()
        UpdateStatusItems()
        DataModified = True

        AlignmentGroups.Clear()

        RefreshSelection(3, False)

        Dim temp_unzoomed_dy As Single

        temp_unzoomed_dy = 1

        ' The fit ratio is seeded with 1, and the boolean results of both calls are ignored.
        If ComputeFitRatio(True, False, temp_unzoomed_dy) Then
        End If

        If SelectStackedControls(True) Then
        End If

    End Sub

    ''' <summary>
    ''' Mirror of AlignSelectedLeft: updatable, selected controls take the reference control's
    ''' unzoomed Y, and their X goes through Approssima_A_Pixel_griglia_Unzoomed_X.
    ''' </summary>
    Public Sub AlignSelectedTop(ByVal miocontrollo As CtrlWinClass)
        If HasSelection() = False Then
            Exit Sub
        End If

        Dim FoundControl As Boolean

        'devo muovere tutti i controlli selezionati relativamente al controllo preso come riferimento
        For Each qqmiocontrollo In DisplayState.ControlCache(WindowIndex).Values


            If qqmiocontrollo.CtrlAggiornabile Then
                If qqmiocontrollo.Selected _
                            Then

                    PushUndoState(qqmiocontrollo)

                    qqmiocontrollo.ControlUnzoomedXPosition = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(qqmiocontrollo.ControlUnzoomedXPosition)
                    qqmiocontrollo.ControlUnzoomedYPosition = miocontrollo.ControlUnzoomedYPosition
                    Dim TempControl As New System.Windows.Forms.Control
                    Me.TryGetControl(qqmiocontrollo.MyKeyInCollection,
                                                    FoundControl,
                                                    TempControl)
                    If FoundControl Then
                        TempControl.Visible = True
                        PlaceControl(False, qqmiocontrollo,
                        -1, False, True, True, False)
                        PushRedoState(qqmiocontrollo)
                    End If

                End If
            End If

        Next

        CalibrationWindowLoader.RedrawWindow(WindowIndex)
        DeviceLinkModule.ReconnectIfNeeded()
        UpdateStatusItems()
        DataModified = True

        AlignmentGroups.Clear()

        RefreshSelection(3, False)

        Dim temp_unzoomed_dy As Single

        temp_unzoomed_dy = 1

        If ComputeFitRatio(True, False, temp_unzoomed_dy) Then
        End If

        If SelectStackedControls(True) Then
        End If

    End Sub

    ''' <summary>
    ''' Computes the union of the selected controls' on-screen bounds in this window. Left and top
    ''' are returned in min_dx and min_dy, width and height in max_dx and max_dy. Example: bounds
    ''' (10,20, 30x5) and (50,5, 10x40) give left 10, top 5, right 60 and bottom 45, hence extents
    ''' 50 and 40.
    ''' </summary>
    Public Sub GetSelectionBounds(ByRef min_dx As Integer,
        ByRef min_dy As Integer,
        ByRef max_dx As Integer,
        ByRef max_dy As Integer)

        Dim FoundControl As Boolean
        ' These are sentinels that the first found control replaces. Selected controls without an
        ' on-screen counterpart are ignored, so the results are meaningful only if at least one is
        ' found.
        Dim min_dxcollected As Integer = Integer.MaxValue
        Dim min_dycollected As Integer = Integer.MaxValue
        Dim max_dxcollected As Integer = Integer.MinValue
        Dim max_dycollected As Integer = Integer.MinValue

        For Each qqmiocontrollo In DisplayState.ControlCache(WindowIndex).Values
            If qqmiocontrollo.Selected Then
                Dim TempControl As New System.Windows.Forms.Control
                Me.TryGetControl(qqmiocontrollo.MyKeyInCollection,
                                    FoundControl,
                    TempControl)

                If FoundControl Then

                    Dim temp_left As Integer
                    Dim temp_top As Integer


                    temp_left = TempControl.Left
                    temp_top = TempControl.Top


                    ' These are screen pixel coordinates of the WinForms controls, not the
                    ' unzoomed model positions.
                    min_dxcollected = MathModule.MinOfInt(min_dxcollected, temp_left)
                    min_dycollected = MathModule.MinOfInt(min_dycollected, temp_top)

                    temp_left = TempControl.Left + TempControl.Width
                    temp_top = TempControl.Top + TempControl.Height

                    max_dxcollected = MathModule.MaxOfInt(max_dxcollected, temp_left)
                    max_dycollected = MathModule.MaxOfInt(max_dycollected, temp_top)

                End If
            End If

        Next


        min_dx = min_dxcollected
        min_dy = min_dycollected
        ' Right and bottom edges are turned into extents by subtracting the corner.
        max_dx = max_dxcollected - min_dxcollected
        max_dy = max_dycollected - min_dycollected


    End Sub

    ''' <summary>
    ''' Scans this window's controls for a matching collection key. It keeps looping after a match
    ''' and returns False for an empty window.
    ''' </summary>
    Public Function ContainsControlKey(ByVal MyKeyInCollection As String) As Boolean

        ContainsControlKey = False

        For Each miocontrollo In DisplayState.ControlCache(WindowIndex).Values

            If (miocontrollo.MyKeyInCollection = MyKeyInCollection) Then

                ContainsControlKey = True

            End If


        Next


    End Function

    Public Sub ClearSelection()

        ' Guarded so that a window index with no cache entry does nothing.
        If DisplayState.ControlCache.ContainsKey(WindowIndex) Then

            For Each ctrlwinclass In DisplayState.ControlCache(WindowIndex).Values
                ctrlwinclass.Selected = False
            Next


        End If



    End Sub

    ''' <summary>
    ''' Makes the selected controls match the reference control. Gauges and LEDs take its
    ''' LedOrGaugeOrCustomControlSize. For any other reference type, the selected MIS and MEM
    ''' controls take its font and have their text widths raised to the largest among the reference
    ''' and the selection. Nothing is resized when the reference has no on-screen control, but the
    ''' redraw and refresh steps at the end always run.
    ''' </summary>
    Public Sub MatchSelectedSizes(ByVal miocontrollo As CtrlWinClass)
        Dim Oldfont As Font
        ' The reference font is captured before any change and is applied only in the text-width
        ' branch.
        Oldfont = miocontrollo.ControlFont

        Dim FoundControl As Boolean
        Dim TempControl As New System.Windows.Forms.Control
        Me.TryGetControl(miocontrollo.MyKeyInCollection,
                                    FoundControl,
                                    TempControl)
        If FoundControl = True Then
            Dim ctrl_width As Integer
            ctrl_width = TempControl.Width * MdiController.DefaultPageRows
            ' The reference type picks the branch. The gauge and LED branches only touch selected
            ' controls of that same type.
            Select Case miocontrollo.tipo

                Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                    Dim pm_temp As Integer
                    pm_temp = miocontrollo.LedOrGaugeOrCustomControlSize
                    For Each miocontrollo1 In DisplayState.ControlCache(WindowIndex).Values

                        If miocontrollo1.Selected Then
                            Select Case miocontrollo1.tipo
                                Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                                    PushUndoState(miocontrollo1)
                                    ' Undo is pushed even when the size already matches, and the
                                    ' control is re-placed either way.
                                    If miocontrollo1.LedOrGaugeOrCustomControlSize <> pm_temp Then
                                        miocontrollo1.LedOrGaugeOrCustomControlSize = pm_temp
                                    End If

                                    Dim TempControl1 As New System.Windows.Forms.Control
                                    Me.TryGetControl(miocontrollo1.MyKeyInCollection,
                                                                FoundControl,
                                                                TempControl1)
                                    If FoundControl Then
                                        TempControl1.Visible = True
                                        PlaceControl(False, miocontrollo1,
                                                        -1, False, True, True, False)
                                        PushRedoState(miocontrollo1)


                                    End If
                            End Select
                        End If
                    Next

                Case CtrlTypeEnum.CTRL_TIPO_LED
                    Dim pm_temp As Integer
                    pm_temp = miocontrollo.LedOrGaugeOrCustomControlSize
                    For Each miocontrollo1 In DisplayState.ControlCache(WindowIndex).Values

                        If miocontrollo1.Selected Then
                            Select Case miocontrollo1.tipo
                                Case CtrlTypeEnum.CTRL_TIPO_LED
                                    PushUndoState(miocontrollo1)
                                    If miocontrollo1.LedOrGaugeOrCustomControlSize <> pm_temp Then
                                        miocontrollo1.LedOrGaugeOrCustomControlSize = pm_temp
                                    End If
                                    Dim TempControl1 As New System.Windows.Forms.Control
                                    Me.TryGetControl(miocontrollo1.MyKeyInCollection,
                                                                FoundControl,
                                                                TempControl1)
                                    If FoundControl Then
                                        TempControl1.Visible = True
                                        PlaceControl(False, miocontrollo1,
                                                        -1, False, True, True, False)

                                        PushRedoState(miocontrollo1)

                                    End If
                            End Select
                        End If
                    Next

                Case Else

                    Dim Max_Larghezza_testo_1 As Single
                    Dim Max_Larghezza_testo_2 As Single
                    Dim Max_Larghezza_testo_v As Single

                    ' The reference's widths seed the maxima whatever its type, so they count even
                    ' if it is not a measurement or memory control.
                    Max_Larghezza_testo_1 = miocontrollo.LarghezzaTesto1
                    Max_Larghezza_testo_2 = miocontrollo.LarghezzaTesto2
                    Max_Larghezza_testo_v = miocontrollo.LarghezzaTestoV

                    For Each miocontrollo1 In DisplayState.ControlCache(WindowIndex).Values
                        If miocontrollo1.Selected Then
                            Select Case miocontrollo1.tipo
                                ' MEMDUMP controls contribute to the maxima in this pass but are
                                ' not changed in the next one, which handles only MIS and MEM.
                                Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                    If miocontrollo1.LarghezzaTesto1 > Max_Larghezza_testo_1 Then
                                        Max_Larghezza_testo_1 = miocontrollo1.LarghezzaTesto1
                                    End If
                                    If miocontrollo1.LarghezzaTesto2 > Max_Larghezza_testo_2 Then
                                        Max_Larghezza_testo_2 = miocontrollo1.LarghezzaTesto2
                                    End If
                                    If miocontrollo1.LarghezzaTestoV > Max_Larghezza_testo_v Then
                                        Max_Larghezza_testo_v = miocontrollo1.LarghezzaTestoV
                                    End If
                            End Select
                        End If
                    Next
                    For Each miocontrollo1 In DisplayState.ControlCache(WindowIndex).Values
                        If miocontrollo1.Selected Then
                            Select Case miocontrollo1.tipo
                                Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM
                                    PushUndoState(miocontrollo1)
                                    miocontrollo1.ControlFont = Oldfont

                                    ' Widths only grow. Example: a reference at 40/30/20 and a
                                    ' selected MIS at 50/10/25 give maxima of 50/30/25, so every
                                    ' MIS or MEM ends up at least that wide in each of the three
                                    ' widths.
                                    If miocontrollo1.LarghezzaTesto1 < Max_Larghezza_testo_1 Then
                                        miocontrollo1.LarghezzaTesto1 = Max_Larghezza_testo_1
                                    End If
                                    If miocontrollo1.LarghezzaTesto2 < Max_Larghezza_testo_2 Then
                                        miocontrollo1.LarghezzaTesto2 = Max_Larghezza_testo_2
                                    End If
                                    If miocontrollo1.LarghezzaTestoV < Max_Larghezza_testo_v Then
                                        miocontrollo1.LarghezzaTestoV = Max_Larghezza_testo_v
                                    End If

                                    Dim TempControl1 As New System.Windows.Forms.Control
                                    Me.TryGetControl(miocontrollo1.MyKeyInCollection,
                                                            FoundControl,
                                                            TempControl1)
                                    If FoundControl Then
                                        TempControl1.Visible = True
                                        PlaceControl(False, miocontrollo1,
                                                        -1, False, True, True, False)

                                        PushRedoState(miocontrollo1)
                                    End If
                            End Select
                        End If
                    Next

            End Select
        End If

        ' Runs after whichever branch ran, including when the reference was not found.
        DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
        CalibrationWindowLoader.RedrawWindow(WindowIndex)
        DeviceLinkModule.ReconnectIfNeeded()
        UpdateStatusItems()
        DataModified = True

        AlignmentGroups.Clear()

        RefreshSelection(3, False)

        Dim temp_unzoomed_dy As Single

        temp_unzoomed_dy = 1

        ' Same closing step as the alignment methods: the fit ratio is seeded with 1 and the
        ' results of both calls are ignored.
        If ComputeFitRatio(True, False, temp_unzoomed_dy) Then
        End If

        If SelectStackedControls(True) Then
        End If
    End Sub

End Class
End Namespace
