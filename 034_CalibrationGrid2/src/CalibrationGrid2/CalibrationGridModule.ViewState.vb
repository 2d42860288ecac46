' Keeps each calibration editor's layout and toolbars in step with the visibility flags of the
' selected object, and reads calibration bytes from the device. Every routine works on the entry
' at the same form index in both ApplicationState.Calibrations and
' ApplicationState.CalibrationEditors. UpdateChartLayout reads the grid, 2D and 3D flags and
' forces the grid on when neither chart is shown. It then collapses split panels, sets button
' highlights and visibility, and stores the final flags that Is2dVisible and IsGridVisible return.
' ReadCalibrationObject downloads an object's byte range once per object, while
' ReadCalibrationBytes copies device bytes into the calibration array and flags the table as
' modified only when a byte changed.
Imports VallaLin
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports App.State
Imports App.Data
Imports App.Highlight
Imports BpGridLayout
Imports CalibrationViewHelper
Imports Chart3dEditor

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
    ''' <summary>
    ''' The three flags are copied into locals, so forcing the grid on later changes only the local
    ''' copy and the calibration-level VisualizzazioneGrid, not the object's own GridIsVisible
    ''' field.
    ''' </summary>
    Public Sub UpdateChartLayout(ByVal ind_main_form As Integer,
                         ByVal indiceoggetto As Integer)

        Dim GridIsVisible = ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).GridIsVisible
        Dim _2DIsVisible = ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).TwoDChartIsVisible
        Dim _3DIsVisible = ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).ThreeDChartIsVisible


        ' Set whenever a panel's collapse state actually changes or the grid is forced on; only
        ' then is the editor refreshed at the end.
        Dim changeView As Boolean = False
        ' With all three flags False the grid is switched on, so at least one view is always
        ' shown; with flags (False, False, False) the result is grid True, changeView True.
        If Not _2DIsVisible And Not _3DIsVisible Then
            If GridIsVisible = False Then
                GridIsVisible = True
                changeView = True
            End If
        End If

        ' Panel1 of both splitters holds the grid, so both are collapsed or expanded together from
        ' the same flag.
        ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Visible = True
        ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Panel1Collapsed = Not GridIsVisible
        ApplicationState.CalibrationEditors(ind_main_form).SplitGridE3d.Panel1Collapsed = Not GridIsVisible
        ' Panel2Collapsed equals Not _2DIsVisible when the panel is already in the wanted state,
        ' so this block runs only on a real change.
        If ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Panel2Collapsed <> Not _2DIsVisible Then
            If _2DIsVisible Then
                Try
                    ' When the 2D panel opens, the splitter is centred; for a height of 400 the
                    ' distance becomes 200.
                    ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.SplitterDistance = CInt(ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Height / 2)
                Catch ex As Exception
                    'qui perchè passando la finestra principale in nascosto genera l eccezione perchè le dimensione non sono adeguate
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Panel2Collapsed = Not _2DIsVisible
            changeView = True
        End If

        ' Same change check for the 3D panel; its splitter distance is set later, by
        ' RegolaSplitteDistance3d, and only when 3D is visible.
        If ApplicationState.CalibrationEditors(ind_main_form).SplitGridE3d.Panel2Collapsed <> Not _3DIsVisible Then
            ApplicationState.CalibrationEditors(ind_main_form).SplitGridE3d.Panel2Collapsed = Not _3DIsVisible
            changeView = True
        End If

        ' BUTTON10 is highlighted from the grid flag after any forcing above.
        If (GridIsVisible = True) Then
            HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON10"))
        Else
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON10"))
        End If


        ' StripRC picks exactly one of BUTTON11 to BUTTON13 to highlight: StripRC 2 highlights
        ' BUTTON12 and clears the other two, while a value outside 1 to 3 clears all three.
        If _2DIsVisible = True Then
            If (ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).StripRC = 1) Then
                HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON11"))
            Else
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON11"))
            End If
            If (ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).StripRC = 2) Then
                HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON12"))
            Else
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON12"))
            End If
            If (ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).StripRC = 3) Then
                HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON13"))
            Else
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON13"))
            End If
            ' BUTTON15 to BUTTON17 appear only when tipondim is 2, with BUTTON15 highlighted from
            ' OneCurve; otherwise all three are hidden and BUTTON15 is unhighlighted.
            If (ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).tipondim = 2) Then
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON15"), True)
                If ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).OneCurve = True Then
                    HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON15"))
                Else
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON15"))
                End If
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON16"), True)
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON17"), True)
            Else
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON15"), False)
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON15"))
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON16"), False)
                ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON17"), False)
            End If

            ' These five items are shown whenever the 2D chart is visible, whatever tipondim is.
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON18"), True)
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON19"), True)
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BUTTON32"), True)
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALH"), True)
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALV"), True)
            ' The global setting decides both the 2D splitter orientation and which one of BALH
            ' and BALV is highlighted, so exactly one of them is marked.
            If StartupModule.IsVerticalGrid2DActive Then
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALH"))
                HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALV"))
                ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Orientation = Windows.Forms.Orientation.Vertical
            Else
                HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALH"))
                HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).MenuStrip2d.Items("BALV"))
                ApplicationState.CalibrationEditors(ind_main_form).SplitGridE2D.Orientation = Windows.Forms.Orientation.Horizontal
            End If
            ' The strip chart is rebuilt on every call while 2D is visible, after the orientation
            ' has been set, not only when the panel has just opened.
            StripChartHelper.BuildStripChart(ind_main_form)
        Else
            ' With 2D hidden, all strip mode buttons lose their highlight.
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON11"))
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON12"))
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON13"))
        End If

        ' Orientation is set before RegolaSplitteDistance3d runs, and the flag is written back
        ' before Surface3dEditor.ReloadSettingsAndRefresh is called.
        If _3DIsVisible = True Then
            HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON14"))
            If StartupModule.VerticalChart3DAligned = True Then
                ApplicationState.CalibrationEditors(ind_main_form).SplitGridE3d.Orientation = Windows.Forms.Orientation.Vertical
            Else
                ApplicationState.CalibrationEditors(ind_main_form).SplitGridE3d.Orientation = Windows.Forms.Orientation.Horizontal
            End If
            ApplicationState.CalibrationEditors(ind_main_form).RegolaSplitteDistance3d()
            ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).ThreeDChartIsVisible = True
            Surface3dEditor.ReloadSettingsAndRefresh(ind_main_form)
        Else
            ' The object's 3D flag is written back in both branches, keeping it equal to the value
            ' that decided the layout.
            ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).ThreeDChartIsVisible = False
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON14"))
        End If


        ' SetGridFilterVisible also writes VisualizzazioneGrid; the assignment below stores the
        ' same value again.
        SetGridFilterVisible(ind_main_form, GridIsVisible)

        ' BUTTON10 is hidden when the grid is the only view, matching the rule above that keeps at
        ' least one view shown.
        If GridIsVisible = True And _2DIsVisible = False And _3DIsVisible = False Then
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON10"), False)
        Else
            ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON10"), True)
        End If

        ' These calibration-level flags are the ones Is2dVisible and IsGridVisible return.
        ApplicationState.Calibrations(ind_main_form).VisualizzazioneGrid = GridIsVisible
        ApplicationState.Calibrations(ind_main_form).Visualizzazione2d = _2DIsVisible
        ApplicationState.Calibrations(ind_main_form).Visualizzazione3d = _3DIsVisible

        ' Refresh is skipped when nothing was collapsed, expanded or forced on.
        If changeView Then
            ApplicationState.CalibrationEditors(ind_main_form).Refresh()
        End If


    End Sub

    ''' <summary>
    ''' Returns the flag last stored by UpdateChartLayout, not the selected object's
    ''' TwoDChartIsVisible field.
    ''' </summary>
    Public Function Is2dVisible(ByVal i As Integer) As Boolean
        Return ApplicationState.Calibrations(i).Visualizzazione2d
    End Function
    ''' <summary>
    ''' When shown, the filter grid sizes its columns to all cells and resizes them at once; when
    ''' hidden, auto-sizing is turned off and the edit menu entries are hidden.
    ''' </summary>
    Public Sub SetGridFilterVisible(ByVal ind_main_form As Integer, ByVal GridVisibility As Boolean)
        If GridVisibility = True Then
            ApplicationState.CalibrationEditors(ind_main_form).Grid_Filter.AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
            ApplicationState.CalibrationEditors(ind_main_form).Grid_Filter.Visible = GridVisibility
            ApplicationState.CalibrationEditors(ind_main_form).Grid_Filter.AutoResizeColumns(Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells)
            ' The edit menu and its separator appear only when the form is loaded, a calibration
            ' is loaded and BPsInFaseEditazione is False.
            ApplicationState.CalibrationEditors(ind_main_form).modificamenu_separator.Visible = ApplicationState.Calibrations(ind_main_form).FormLoaded And ApplicationState.Calibrations(ind_main_form).CalibrazioneCaricata And ApplicationState.Calibrations(ind_main_form).BPsInFaseEditazione = False
            ApplicationState.CalibrationEditors(ind_main_form).modificamenu.Visible = ApplicationState.Calibrations(ind_main_form).FormLoaded And ApplicationState.Calibrations(ind_main_form).CalibrazioneCaricata And ApplicationState.Calibrations(ind_main_form).BPsInFaseEditazione = False
        Else
            ApplicationState.CalibrationEditors(ind_main_form).Grid_Filter.Visible = GridVisibility
            ApplicationState.CalibrationEditors(ind_main_form).Grid_Filter.AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.None
            ApplicationState.CalibrationEditors(ind_main_form).modificamenu_separator.Visible = False
            ApplicationState.CalibrationEditors(ind_main_form).modificamenu.Visible = False

        End If
        ApplicationState.Calibrations(ind_main_form).VisualizzazioneGrid = GridVisibility
    End Sub
    ''' <summary>
    ''' Returns the stored calibration flag, which can be True even when the object's GridIsVisible
    ''' is False, after the grid has been forced on.
    ''' </summary>
    Public Function IsGridVisible(ByVal i As Integer) As Boolean
        Return ApplicationState.Calibrations(i).VisualizzazioneGrid
    End Function
    ''' <summary>
    ''' BUTTON01 and BUTTON02 are shown only when the calibration is not read-only and AsseCondiviso
    ''' is False for the object; BUTTON23 only when TabelType is 1.
    ''' </summary>
    Public Sub UpdateToolbarButtons(ByVal ind_main_form As Integer, ByVal indiceoggetto As Integer)
        ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON01"), Not ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.ReadOnlyFlag And Not ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).AsseCondiviso)
        ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripVettore.Items("BUTTON02"), Not ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.ReadOnlyFlag And Not ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indiceoggetto).AsseCondiviso)


        ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripOnLine.Items("BUTTON23"), (ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 1))
    End Sub
    Public Sub UpdateTableRowHeight(ByVal ind_main_form As Integer)

        ' Row 2 of the layout is kept open when TabelType is 1 or the application is read-only.
        Dim animation_is_availableQUI As Boolean = (ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 1 Or ApplicationState.IsReadOnly)

        If animation_is_availableQUI Then
            ' The height scales with the display; with ScaleY 1.5 the row is 37.5 high, while 0 in
            ' the other branch collapses it.
            ApplicationState.CalibrationEditors(ind_main_form).LayOutVettore.RowStyles.Item(2).Height = 25 * ApplicationState.ScaleY
        Else
            ApplicationState.CalibrationEditors(ind_main_form).LayOutVettore.RowStyles.Item(2).Height = 0
        End If


        ' Same BUTTON23 rule as in UpdateToolbarButtons.
        ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripOnLine.Items("BUTTON23"), (ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 1))
    End Sub

    Public Sub SetAnimationAvailable(ByVal ind_main_form As Integer, ByVal animation_is_availableQUI As Boolean)

        ' A TabelType of 0 with the application not read-only overrides the argument to False; any
        ' other combination keeps the caller's value, which is both stored and used for BUTTON20's
        ' visibility.
        If ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 0 And ApplicationState.IsReadOnly = False Then animation_is_availableQUI = False


        ApplicationState.Calibrations(ind_main_form).animation_is_available = animation_is_availableQUI

        ApplicationState.CalibrationEditors(ind_main_form).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(ind_main_form).ToolStripOnLine.Items("BUTTON20"), animation_is_availableQUI)
    End Sub
    Public Sub SetAnimationActive(ByVal ind_main_form As Integer, ByVal animation_is_activeQQ As Boolean)
        ' Same override rule as SetAnimationAvailable, so the active flag can never be True in the
        ' case where availability is forced off.
        If ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 0 And ApplicationState.IsReadOnly = False Then animation_is_activeQQ = False

        ApplicationState.Calibrations(ind_main_form).animation_is_active = animation_is_activeQQ
        If animation_is_activeQQ = True Then
            HighlightHelper.SetHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripOnLine.Items("BUTTON20"))
        Else
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(ind_main_form).ToolStripOnLine.Items("BUTTON20"))
        End If
        ' The value toolbar is updated for the calibration's current indice_oggetto, not for an
        ' object passed by the caller.
        Dim indexoggetto As Integer = ApplicationState.Calibrations(ind_main_form).indice_oggetto
        CalibrationCommands.UpdateToolbarValueVisibility(ind_main_form, indexoggetto)
    End Sub

    Public Function ToByte(ByVal indexlocation As Integer) As Byte
        ' CByte raises an OverflowException for any value outside 0 to 255.
        Return CByte(indexlocation)
    End Function
    Public Sub ReadCalibrationBytes(ByVal ind_main_form As Integer, ByVal private_server_address As ULong, ByVal AddOnArray As Integer, ByVal lengthh As Integer, ByRef bytes() As Byte)


        ' ReDim gives lengthh + 1 elements, indices 0 to lengthh, and any earlier contents of the
        ' caller's array are dropped.
        ReDim bytes(lengthh)
        Dim lunghezza_max_calibration_request As Integer
        ' Tables larger than 4096 bytes request the whole length at once; smaller ones use
        ' 128-byte requests.
        If ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.num_bytes_tabella > 4096 Then
            lunghezza_max_calibration_request = lengthh
        Else
            lunghezza_max_calibration_request = 128
        End If

        ' LEGGO CON ALLOCAZIONE DELLA MEMORIA
        Dim res As Boolean = ReadEcuMemoryChunked(ind_main_form, ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.Devicename, private_server_address, lengthh, lunghezza_max_calibration_request, True, bytes)
        ' On a failed read the calibration array and the modified flag are left untouched, though
        ' bytes has already been resized.
        If Not res Then Exit Sub

        ' bytes(i) maps to array index AddOnArray + i - 1; with AddOnArray 100 and lengthh 4,
        ' bytes(1) to bytes(4) go to indices 100 to 103.
        For i = 1 To lengthh
            If ApplicationState.Calibrations(ind_main_form).Calibration_0based_Array(AddOnArray + i - 1) <> bytes(i) Then
                ApplicationState.Calibrations(ind_main_form).Calibration_0based_Array(AddOnArray + i - 1) = bytes(i)
                ' Only differing bytes are written, so the table is marked modified only when the
                ' device content differs from the array.
                ApplicationState.SetTableModified(ind_main_form, True)
            End If
        Next

    End Sub
    Public Function ReadCalibrationObject(ByVal ind_main_form As Integer, ByVal indice_record_virtuale As Integer) As Boolean
        Dim obj = ApplicationState.Calibrations(ind_main_form).OGGETTI_ARRAY(indice_record_virtuale)
        Dim result As Boolean

        ' A download happens only for TabelType 1 and an object not yet read; every other case
        ' returns True without contacting the device.
        If ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.TabelType = 1 And obj.GiaLetto = False Then
            ' The range is inclusive; a start of 256 and a length of 16 request bytes 256 to 271.
            If DownloadCalibrationRange(ind_main_form, obj.byte_inizio.QByte, obj.byte_inizio.QByte + obj.lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.MaxDownloadBuffer) = True Then
                ' GiaLetto makes later calls skip the download for this object; after a failure it
                ' stays False, so the next call tries again.
                obj.GiaLetto = True
                result = True
            Else
                ' A communication error message is shown with the device name and a localized
                ' detail text, and the function returns False.
                ApplicationState.Calibrations(ind_main_form).ECTCommObj.MessaggioProblemaComunicazione(ApplicationState.Calibrations(ind_main_form).BasicCalibrationInfo.Devicename, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, VoceDiDatabaseMenu(StartupModule.ResourceDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationVariable", ApplicationState.LanguageCode, Nothing), False)
                result = False
            End If
        Else
            result = True
        End If
        obj = Nothing
        Return result
    End Function

End Module
End Namespace
