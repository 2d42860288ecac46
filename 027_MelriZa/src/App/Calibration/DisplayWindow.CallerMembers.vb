Imports AppState
Imports MelriZa
Imports VallaLin
Imports App.Devices
Imports ControlConfiguration

Namespace App.Calibration
Partial Friend Class DisplayWindow

    ''' <summary>The variables the strip chart's properties chose (cleared when the chart restarts).</summary>
    Public LstVarGrafici_Selected_str As New List(Of String)

#Region "Live values"
    ''' <summary>After each read the control's tooltip tells its state (the reason when it could not be read).</summary>
    Private Sub Aggiorna_contenuto_features_var(ByVal ctrl As CtrlWinClass)
        UpdateControlTooltip(ctrl)
    End Sub

    ''' <summary>The potentiometer's pointer takes the value read from the device.</summary>
    Private Sub WriteCtrlWinDBPotentialUltraVELOCE(ByVal ctrl As CtrlWinClass, ByVal value As Double)
        SetPotentiometerValue(ctrl, value)
    End Sub

    ''' <summary>The value writer's slider of the potentiometer follows its pointer.</summary>
    Private Sub AggiornaSliderPerPotENumeroValueWriter(ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro)
        If pot Is Nothing Then Exit Sub
        SetSliderValue(ctrl, GetPointerValue(ctrl))
    End Sub

    ''' <summary>The memory dump's grid is grey while its variable cannot be read, black otherwise.</summary>
    Private Sub ResetDisplayInReadingFailure(ByVal ctrl As CtrlWinClass)
        Dim found As Boolean
        Dim dump As Controllo_tipo_memorydump = GetMemoryDumpControl(ctrl.MyKeyInCollection, found)
        If dump Is Nothing Then Exit Sub
        Dim readable As Boolean = ctrl.CanCommunicate(MdiController.ServerNodes(0)) And ctrl.Autorizzato And Not ctrl.VarAddressAndSize.VarSource.Illeggibile
        Dim colour As Drawing.Color = If(readable, Drawing.Color.Black, Drawing.Color.Gray)
        If dump.ForeColor <> colour Then dump.ForeColor = colour
    End Sub

    ''' <summary>A control placed on the window shows its current content at once.</summary>
    Private Sub DisegnaCurveCtl(ByVal ctrl As CtrlWinClass)
        Select Case ctrl.tipo
            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                RefreshCalibrationArray(ctrl, False)
            Case CtrlTypeEnum.CTRL_TIPO_POT
                RefreshPotentiometer(ctrl)
        End Select
    End Sub

    ''' <summary>
    ''' The width of a potentiometer's side table (its columns and row headers) plus its border; the
    ''' potentiometer's second layout column takes it.
    ''' </summary>
    Private Function InizializzaTabellaVerticaleDuePotenziometroEBordo(ByVal ctrl As CtrlWinClass) As Integer
        Dim found As Boolean
        Dim pot As Controllo_tipo_potenziometro = GetPotentiometerControl(ctrl.MyKeyInCollection, found)
        If pot Is Nothing Then Return 0
        Dim w As Integer = If(pot.MySideGrid.RowHeadersVisible, pot.MySideGrid.RowHeadersWidth, 0) + 4
        For Each col As DataGridViewColumn In pot.MySideGrid.Columns
            If col.Visible Then w += col.Width
        Next
        pot.SetMainLayoutColumnStyleWidth(1, w)
        Return w
    End Function

    ''' <summary>A middle click on a value editor or its slider confirms the value typed (key 13, Enter): it is written.</summary>
    Private Sub SendControlCommand(ByVal controlKey As String, ByVal keyCode As Integer, ByRef found As Boolean)
        Dim writer As ValueWriterClass = Nothing
        found = _editorsByKey.TryGetValue(controlKey, writer)
        If found AndAlso keyCode = 13 Then CommitEditorText(writer.EditFreedomTextBox)
    End Sub

    Private Sub OnSliderGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        OnSliderInnerGotFocus(sender, e)
    End Sub

    ''' <summary>A value writer's slider that takes the focus makes its control the focused one.</summary>
    Private Sub OnSliderInnerGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim slider As Control = TryCast(sender, Control)
        Do While slider IsNot Nothing AndAlso Not TypeOf slider Is Controllo_SliderDouble2
            slider = slider.Parent
        Loop
        If slider Is Nothing Then Exit Sub
        Dim found As Boolean
        Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(DirectCast(slider, Controllo_SliderDouble2).ControlKey, found)
        If found Then SetFocusedControl(ctrl)
    End Sub

    ''' <summary>The value editors close when the window has no selection or editing is off.</summary>
    Private Sub TagEditorDisabilita()
        DisableFreedomEditors(Nothing, Nothing, False)
    End Sub
#End Region

#Region "Devices and channels"
    ''' <summary>The window reads the device (its communication slot is enabled).</summary>
    Public Function IsDeviceActive(ByVal deviceName As String) As Boolean
        Dim idx As Integer = FindSlotIndexByName(deviceName)
        Return idx >= 0 AndAlso IsSlotEnabled(idx)
    End Function

    ''' <summary>
    ''' The device is read again by the window: its slot is enabled and, unless keepAddresses, the
    ''' real addresses of its controls are worked out again (after the static table moved).
    ''' </summary>
    Public Sub ReactivateDevice(ByVal deviceName As String, ByVal keepAddresses As Boolean)
        Dim idx As Integer = FindSlotIndexByName(deviceName)
        If idx < 0 Then Exit Sub
        ChannelSlots(idx).IsEnabled = True
        If keepAddresses Then Exit Sub
        For Each ctrl As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            If ctrl.DbMisBasePuro_get() = deviceName Then
                MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(DisplayState.IsTooltipShown, ctrl)
            End If
        Next
    End Sub

    ''' <summary>A channel without its own descriptor takes the window's calibration descriptor.</summary>
    Private Sub Form0A_Descriptor_ChannelsDevicesVariables_CorrToRealDevices(ByVal ctrl As CtrlWinClass)
        If String.IsNullOrEmpty(ctrl.StoreDescriptorName) Then ctrl.StoreDescriptorName = DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName
    End Sub

    ''' <summary>The slots and write order of the window's channels are built again.</summary>
    Public Sub RecreateChannelSets()
        RebuildLayout()
        CalibrationWindowLoader.RefreshCommunicationSlots(WindowIndex)
    End Sub

    ''' <summary>A new channel: the strip chart adds a measure, the rest a memory address.</summary>
    Public Sub AddChannel(ByVal kind As TypeChannel)
        If kind = TypeChannel.StripChart Then
            BuildChannelControls(CtrlTypeEnum._NUMERIC)
        Else
            BuildChannelControls(CtrlTypeEnum._MEMRD)
        End If
    End Sub

    ''' <summary>The selected measures leave the window.</summary>
    Public Sub DeleteMeasure()
        RemoveSelectedControls()
    End Sub

    ''' <summary>The charts of the window start again with its channels.</summary>
    Public Sub display_Grafici(ByVal reason As enumTypeRequestInStartstop, ByVal redraw As Boolean)
        If RealTimeStripChartObject Is Nothing Then Exit Sub
        RealTimeStripChartObject.ReloadTracks(redraw, DisplayState.FormStates(WindowIndex).Multiple_Track)
    End Sub

    ''' <summary>The linked side table of the window's potentiometers is emptied.</summary>
    Public Sub ClearLinkedTable()
        For Each ctrl As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            If ctrl.tipo = CtrlTypeEnum.CTRL_TIPO_POT AndAlso ctrl.ComePotenziometroHaTabellaLaterale() Then
                Dim found As Boolean
                Dim pot As Controllo_tipo_potenziometro = GetPotentiometerControl(ctrl.MyKeyInCollection, found)
                If pot IsNot Nothing Then pot.MySideGrid.Rows.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each cycle of a steady communication: the window's controls show the values (and alarm
    ''' states) the poll read.
    ''' </summary>
    Public Sub UpdateAlarmAckTable()
        UpdateDisplayValues()
    End Sub
#End Region

#Region "Window"
    ''' <summary>
    ''' Before a tool bar command or another window's activation: an open properties editor is
    ''' ended (the window stays shown; the log's split numbering is kept).
    ''' </summary>
    Public Sub HideDisplay()
        DisplayControl.DisplayWindowManager.HideDisplay(False)
    End Sub

    ''' <summary>After saving: the layout's order and write order are built again.</summary>
    Public Sub ReloadLayout()
        RebuildLayout()
    End Sub

    ''' <summary>The window names the (copied) display file it now holds.</summary>
    Public Sub OpenDatabase(ByVal fileName As String)
        SetDocumentName(fileName)
    End Sub

    ''' <summary>The title of the saved file (without the modified mark).</summary>
    Public Sub ReopenDatabase()
        UpdateTitle("")
    End Sub

    Public Sub ReloadWindow(ByVal x As Integer, ByVal y As Integer, ByVal force As Boolean)
        RefreshControls(True, False, force)
    End Sub

    Public Sub ReloadControls()
        RefreshControls(True, False, True)
    End Sub

    Public Sub RefreshChart(ByVal redraw As Boolean)
        ReLoadSubImageAfterChange(redraw)
    End Sub

    ''' <summary>True while the window's strip chart is paused on its recorded values.</summary>
    Public Sub GetHistorizedState(ByRef historized As Boolean)
        historized = RealTimeStripChartObject IsNot Nothing AndAlso RealTimeStripChartObject.IsPaused()
    End Sub

    ''' <summary>A bar holding the window was docked: the window's content is laid out again.</summary>
    Public Sub RelayoutAfterDock(ByVal docked As Boolean)
        RefreshVisibleContent(docked)
    End Sub

    ''' <summary>The calibration table's view changed: the window is shown.</summary>
    Public Sub Visibile_ExitStyle(ByVal value As Boolean)
        SetVisible(value)
    End Sub

    ''' <summary>The tab of the window's page is brought up to date.</summary>
    Private Sub ShowCloseImmediatelyTab(ByVal full As Boolean)
        CalibrationOptions.ActiveTabTracker.RefreshActiveTab(full)
    End Sub

    ''' <summary>The gallery of snapshots has none: its tab is hidden.</summary>
    Public Sub ResetGalleryInfoButtons()
        ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = False
        ContentPanel.RollToolBar_R.RecalcLayout()
    End Sub

    ''' <summary>The edit mode changed: the selection frame and the dot grid follow it.</summary>
    Private Sub RefreshEditState()
        RefreshSelection(3, False)
        ContentPanel.Invalidate()
    End Sub

    Private Sub UpdateCalibrationView(ByVal force As Boolean)
        RefreshControls(False, False, force)
    End Sub

    Private Sub UpdateCalibrationArrays(ByVal force As Boolean)
        RefreshCalibrationGraphs()
    End Sub

    Private Sub OnCalibrationArrayKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        HandleKeyDown(sender, e)
    End Sub

    ''' <summary>The undo and redo entries follow the operation counter.</summary>
    Public Sub UpdateOperationCounter()
        UpdateUndoRedoItems()
    End Sub

    ''' <summary>The potentiometer is laid out again after its scaling changed.</summary>
    Public Sub InitChartControl(ByVal ctrl As CtrlWinClass, ByVal uploading As Boolean)
        ConfigurePotentiometer(ctrl, uploading)
    End Sub

    ''' <summary>
    ''' The properties' working copy of the selected control replaces the control held by the
    ''' window, which then draws it again.
    ''' </summary>
    Public Sub ApplySettingsToSelection(ByVal edited As CtrlWinClass)
        If edited Is Nothing Then Exit Sub
        Dim cache As Dictionary(Of Integer, CtrlWinClass) = DisplayState.ControlCache(WindowIndex)
        For Each k As Integer In cache.Keys.ToList()
            If cache(k).MyKeyInCollection = edited.MyKeyInCollection Then
                cache(k) = CType(edited.Clone(), CtrlWinClass)
                ApplyControlStyle(cache(k))
            End If
        Next
        RefreshControls(False, False, True)
    End Sub

    ''' <summary>The calibration table's animation tick moves the charts to the live working point.</summary>
    Public Sub Remote_ANIMATION_routine(ByVal table As Controllo_tipo_CalibrationArray)
        Access.PotentiometerCalibrationModule.UpdateChartsFromAnimation()
    End Sub
#End Region

#Region "Editing"
    ''' <summary>The four strips of the selection frame are shown where RefreshSelection put them.</summary>
    Private Sub UpdateSelectionFrame()
        Dim strips() As AppState.DisplayState.CellDrawInfo = {SelectionRect, HighlightStyle, ConfirmRect, ErrorStyle}
        Using g As Drawing.Graphics = ContentPanel.CreateGraphics()
            For Each s As AppState.DisplayState.CellDrawInfo In strips
                If s Is Nothing Then Continue For
                s.IsVisible = True
                s.Draw(g)
            Next
        End Using
    End Sub

    ''' <summary>A move over the selection box goes on as a move over the panel at that point.</summary>
    Private Sub HandleCanvasPointer(ByVal x As Integer, ByVal y As Integer)
        HandleMouseDown(ContentPanel, New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub

    ''' <summary>The insertion point follows the mouse: the move button marks it.</summary>
    Private Sub DrawPointerPosition(ByVal x As Integer, ByVal y As Integer)
        MoveButton.Left = Math.Max(0, x - MoveButton.Width)
        MoveButton.Top = Math.Max(0, y - MoveButton.Height)
        If Not MoveButton.Visible Then SetMoveButtonVisible(True)
    End Sub

    ''' <summary>A left click while inserting places the controls being inserted at that point.</summary>
    Private Sub PlaceEditingPoint(ByVal x As Integer, ByVal y As Integer)
        PlaceControlsAt(x, y)
    End Sub

    ''' <summary>Every control but a bit gets its title and auxiliary text shown (the LED's title).</summary>
    Private Sub ConfigureNonBitControl(ByVal ctrl As CtrlWinClass)
        ApplyControlStyle(ctrl)
    End Sub

    ''' <summary>The potentiometer shows the control's title and unit.</summary>
    Private Sub UpdateControlCaption(ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro)
        If pot Is Nothing Then Exit Sub
        SetTooltipText(ctrl, ctrl.CustomTitle)
    End Sub
#End Region

End Class
End Namespace
