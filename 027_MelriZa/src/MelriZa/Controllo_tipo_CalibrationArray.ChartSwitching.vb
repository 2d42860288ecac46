' Switches the calibration array control between the grid, three 2D chart layouts and a 3D view,
' and keeps toolbar highlights, 2D menu item visibility and the window's TwoDChartType in step
' with what is shown. TwoDChartType is 1 after SwitchTo2DSingleCurve, 2 after SwitchTo2DGridChart
' and 3 after SwitchToAlternateChart, and it is reset to 0 when 2D is closed or the 3D view opens.
' Most methods first look up the window's CtrlWinClass by CtrlWinKey and stop quietly if the
' lookup throws. Refreshdacentralina reloads the array and then uses the current highlights to
' call the matching switch method again.
Imports VallaLin
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports ECTDbClassLibrary
Imports TalvaLor
Imports GallaNor.CommonModuleAC
Imports ToolStripHighlighting
Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs a 2D menu command; b is the item key, and keys that are not listed do nothing. In chart
    ''' type 2, BUTTON18 and BUTTON19 move the selection one column left or right and BUTTON16 and
    ''' BUTTON17 move it one row up or down. In the other types the axes swap.
    ''' </summary>
    Private Sub HandleMenuStrip2dCommand(b As String)
        ' Freghiamo per eventuali chiamate multiple
        Dim CurY As Integer, CurX As Integer
        ' Re-entrancy guard: a nested or repeated call made while a command is still running
        ' returns at once, so selection moves are not applied twice.
        If IsHandlingCommand = True Then Exit Sub
        IsHandlingCommand = True
        ' Row and column are 1-based, so moves stop at 1 and at GetRowCount or GetColumnCount.
        GetCurrentCellPosition(CurY, CurX)
        Dim CtrlWin1 As CtrlWinClass
        Try
            ' The guard must be released on this early exit, or every later command would be
            ' ignored.
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            IsHandlingCommand = False
            Exit Sub
        End Try
        With CtrlWin1
            Select Case b
                Case "BUTTON15"
                    ' Copies the item's current highlight into the window setting, so the
                    ' single-curve flag follows the toggle state of the button.
                    .TwoDChartSingleCurve = MenuStrip2d.Items("BUTTON15").IsHighlighted
                    Configura_strip(False)
                Case "BUTTON18"
                    ' Example for BUTTON18: in type 2 with the selection at row 3, column 5, the
                    ' selection moves to column 4. In any other type it moves to row 2, column 5.
                    ' At column 1 or row 1 the selection stays where it is, but the strip and the
                    ' 3D chart are still refreshed.
                    If .TwoDChartType = 2 Then
                        If CurX > 1 Then
                            SelectCell(CurY, CurX - 1)
                            If GetGridColumnIsDisplayed(CurX) = False Then
                                ScrollToColumn(-1)
                            End If
                        End If
                    Else
                        If CurY > 1 Then
                            SelectCell(CurY - 1, CurX)
                            If GetGridRowIsDisplayed(CurY) = False Then
                                SetGridTopRow(-1)
                            End If
                        End If
                    End If
                    Configura_strip(True)
                    ' The False argument is passed to every refresh that follows a selection move.
                    ' Refreshdacentralina passes True instead.
                    Chart3D_aggiorna_grafico3d(False)
                Case "BUTTON19"
                    If .TwoDChartType = 2 Then
                        If CurX < GetColumnCount() Then
                            SelectCell(CurY, CurX + 1)
                            If GetGridColumnIsDisplayed(CurX) = False Then
                                ScrollToColumn(-1)
                            End If
                        End If
                    Else
                        If CurY < GetRowCount() Then
                            SelectCell(CurY + 1, CurX)
                            If GetGridRowIsDisplayed(CurY) = False Then
                                SetGridTopRow(-1)
                            End If
                        End If
                    End If
                    Configura_strip(True)
                    Chart3D_aggiorna_grafico3d(False)
                Case "BUTTON16"
                    If .TwoDChartType = 2 Then
                        If CurY > 1 Then
                            SelectCell(CurY - 1, CurX)
                            If GetGridRowIsDisplayed(CurY) = False Then
                                SetGridTopRow(-1)
                            End If
                        End If
                    Else
                        If CurX > 1 Then
                            SelectCell(CurY, CurX - 1)
                            If GetGridColumnIsDisplayed(CurX) = False Then
                                ScrollToColumn(-1)
                            End If
                        End If
                    End If
                    Configura_strip(True)
                    Chart3D_aggiorna_grafico3d(False)
                Case "BUTTON17"
                    If .TwoDChartType = 2 Then
                        If CurY < GetRowCount() Then
                            SelectCell(CurY + 1, CurX)
                            If GetGridRowIsDisplayed(CurY) = False Then
                                SetGridTopRow(-1)
                            End If
                        End If
                    Else
                        If CurX < GetColumnCount() Then
                            SelectCell(CurY, CurX + 1)
                            If GetGridColumnIsDisplayed(CurX) = False Then
                                ScrollToColumn(-1)
                            End If
                        End If
                    End If
                    Configura_strip(True)
                    Chart3D_aggiorna_grafico3d(False)
                Case "BUTTON32"
                    ' Opens the 2D colour handling. No selection or refresh follows.
                    Colori2d()
                Case Else

            End Select
        End With
        ' Released only on the normal path; the lookup failure releases it separately.
        IsHandlingCommand = False
    End Sub
    ''' <summary>
    ''' Reloads the array named by NomeVariabile from the device and then restores the view chosen
    ''' on the toolbar. It returns True only if the lookup, the parameter load and Ricaricami all
    ''' succeed. erroreCaricamentoArray is set only once the parameter load has succeeded; on the
    ''' earlier exits it keeps the caller's value.
    ''' </summary>
    Public Function Refreshdacentralina(NomeVariabile As String, ByRef erroreCaricamentoArray As Boolean) As Boolean
        Dim LastY As Integer, LastX As Integer
        Dim LastValueRefreshed As Boolean

        GetCurrentCellPosition(LastY, LastX)  'Memorizco le variabili LastY e LastX 
        'prima di eseguire il ricaricamento del grid (rimane nell'ultima riga e ultima colonna con dato)

        'stiamo facendo il ricaricamento solo se è stata passata la variabile in oggetto stesso
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try
        LastValueRefreshed = False
        ' A failed parameter load returns False before the grid or the breakpoint state is
        ' touched.
        If BitSequenceConversion.BitSequenceHelper.LoadDeviceParameters(ArrayIndex, NomeVariabile, LastValueRefreshed) = False Then
            Return False
        End If
        ' Clears the breakpoint flag and restores the grid colours before the reload, so no
        ' breakpoint highlight is left on the new data.
        _exBreakpointActive = False
        Ripristina_colore_ex_breakpoint_attivo_in_Grid()
        ' Ricaricami reports success, and the ByRef flag stores its inverse, so a failed reload
        ' returns False and the view is not restored.
        erroreCaricamentoArray = Not Ricaricami()
        If erroreCaricamentoArray = False Then    'breakpoint = 0 e Ricaricami è false se l'array non è caricabile
            'solo se il ricaricami ha funzionato vado al ripristino del grid
            Dim DisplayingGrid As Boolean
            With ToolStripVettore
                ' The grid panel visibility follows the BUTTON10 highlight.
                DisplayingGrid = .Items("BUTTON10").IsHighlighted
                'qui imposto il grid visibile o meno
                If DisplayingGrid Then
                    SetGridPanelVisible(True)
                Else
                    SetGridPanelVisible(False)
                End If
                ' If any 2D button is highlighted and 2D is hidden, the stored TwoDChartType picks
                ' the switch method. Type 0 or any other value reopens nothing, but the strip is
                ' still configured.
                If .Items("BUTTON11").IsHighlighted _
                        Or .Items("BUTTON13").IsHighlighted _
                        Or .Items("BUTTON12").IsHighlighted Then
                    If Not Is2dVisible() Then
                        Select Case CtrlWin1.TwoDChartType
                            Case 1
                                SwitchTo2DSingleCurve()
                            Case 3
                                SwitchToAlternateChart()
                            Case 2
                                SwitchTo2DGridChart()
                        End Select
                        Configura_strip(False)
                    Else
                        Configura_strip(False)
                    End If

                ' 3D is restored only when no 2D button is highlighted, because this branch is an
                ' ElseIf. The 3D chart is refreshed with True whether or not it was already
                ' showing.
                ElseIf .Items("BUTTON14").IsHighlighted Then    '3d
                    If Not GetVisualizzazione3d() Then
                        Show3DView()
                        Chart3D_aggiorna_grafico3d(True)
                    Else
                        Chart3D_aggiorna_grafico3d(True)
                    End If
                End If
            End With

            'integro con le istruzioni presenti in Gestione_chart A_ToolStripGrid2D_ItemClick
            'con analogia pari alla precedente
            UpdateToolbarState2()
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the cached flag, not Grid_New.Visible. It stays accurate only while
    ''' SetGridPanelVisible is used to change the grid.
    ''' </summary>
    Private Function IsGridVisible() As Boolean
        Return _gridVisible
    End Function
    ''' <summary>
    ''' Sets the grid control and _gridVisible together, so IsGridVisible matches the control.
    ''' </summary>
    Private Sub SetGridPanelVisible(b As Boolean)
        'qui imposto il grid visibile o meno
        If b = True Then
            Grid_New.Visible = True
            _gridVisible = True
        Else
            Grid_New.Visible = False
            _gridVisible = False
        End If
    End Sub


    ''' <summary>
    ''' Toggles the single-curve 2D layout (type 1) on or off and updates the 2D toolbar highlights
    ''' to match.
    ''' </summary>
    Private Sub SwitchTo2DSingleCurve()
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' While 2D is shown and the grid is hidden, the 2D view is kept and BUTTON11 is
        ' highlighted again, so the toggle does not turn it off.
        If Is2dVisible() Then
            If IsGridVisible() = False Then
                ToolStripVettore.Items("BUTTON11").ApplyHighlight()
                Exit Sub
            End If
        Else
            ' When opening 2D, a failed Verifica_grafico_possibile check clears the highlight the
            ' click set and leaves the view unchanged.
            If Verifica_grafico_possibile() = False Then
                ToolStripVettore.Items("BUTTON11").RemoveHighlight()
                Exit Sub
            End If
        End If
        ' The type is set before the toggle decision. On the closing path below it is immediately
        ' reset to 0.
        CtrlWin1.TwoDChartType = 1
        ' The reference channel used by the graph becomes a clone of ReferenceChannel_BP1, but
        ' only when that channel exists.
        If AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1 IsNot Nothing Then

            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1.Clone()
        End If

        ' Opening clears the other two 2D highlights. Closing, which can also happen while type 2
        ' or 3 is shown, hides 2D and sets the type to 0.
        If Is2dVisible() = False Then
            ToolStripVettore.Items("BUTTON12").RemoveHighlight()
            ToolStripVettore.Items("BUTTON13").RemoveHighlight()
            ToolStripVettore.Items("BUTTON11").ApplyHighlight()

            SetTwoDVisibility(True)   'Visualizz il layout a Curva
            Configura_strip(False)
            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), True)
        Else
            ToolStripVettore.Items("BUTTON11").RemoveHighlight()
            SetTwoDVisibility(False)  'Visualizz il layout a tre chart
            CtrlWin1.TwoDChartType = 0
            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), False)
        End If
        ' After opening, a simulated left click updates the 2D content for the current selection.
        If Is2dVisible() Then
            HandleCalibrationClick(MouseButtons.Left)
        End If

    End Sub
    ''' <summary>
    ''' Shows the type 2 chart. It leaves type 3 first if needed, and closes 2D if type 2 is already
    ''' showing. It hides 3D, and toggles the arrow, single-curve and colour items of the 2D menu.
    ''' </summary>
    Private Sub SwitchTo2DGridChart()
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        If Is2dVisible() Then
            If Not IsGridVisible() Then
                ' Example: type 3 is shown and the grid is hidden. 2D is hidden here, so the check
                ' below sees Is2dVisible False and opens type 2. With type 1 shown and the grid
                ' hidden, the call only highlights BUTTON12 again and returns.
                If CtrlWin1.TwoDChartType = 3 Then
                    ToolStripVettore.Items("BUTTON13").RemoveHighlight()
                    SetTwoDVisibility(False)
                Else
                    ToolStripVettore.Items("BUTTON12").ApplyHighlight()
                    Exit Sub
                End If
            Else
                If CtrlWin1.TwoDChartType = 3 Then
                    ToolStripVettore.Items("BUTTON13").RemoveHighlight()
                    SetTwoDVisibility(False)
                End If
            End If
        Else
            If Not Verifica_grafico_possibile() Then
                ToolStripVettore.Items("BUTTON12").RemoveHighlight()
                Exit Sub
            End If
        End If
        ' 3D and 2D are never left open together: any switch to the 2D chart first hides 3D.
        ToolStripVettore.Items("BUTTON14").RemoveHighlight()
        SetThreeDVisibility(False)
        ' 2D is opened when it is hidden or shows another type. It is closed when type 2 is
        ' already showing.
        If Is2dVisible() = False Or CtrlWin1.TwoDChartType <> 2 Then
            CtrlWin1.TwoDChartType = 2
            ' When VirtualBP is False, the graph channel is cloned from ReferenceChannel_BP1. The
            ' alternate chart uses BP2 instead.
            If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False Then
                AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP1.Clone()
            End If


            SetTwoDVisibility(True)
            ToolStripVettore.Items("BUTTON11").RemoveHighlight()
            ToolStripVettore.Items("BUTTON13").RemoveHighlight()
            ToolStripVettore.Items("BUTTON12").ApplyHighlight()

            MenuStrip2d.Items("BUTTON15").Visible = True
            Configura_strip(False)
            MenuStrip2d.Items("BUTTON16").Visible = True
            MenuStrip2d.Items("BUTTON17").Visible = True
            MenuStrip2d.Items("BUTTON18").Visible = True
            MenuStrip2d.Items("BUTTON19").Visible = True
            MenuStrip2d.Items("BUTTON32").Visible = True
            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), True)
        Else
            ' Closing hides the six 2D menu items and BUTTON10, and sets the type to 0.
            ToolStripVettore.Items("BUTTON12").RemoveHighlight()
            SetTwoDVisibility(False)
            MenuStrip2d.Items("BUTTON15").Visible = False
            MenuStrip2d.Items("BUTTON16").Visible = False
            MenuStrip2d.Items("BUTTON17").Visible = False
            MenuStrip2d.Items("BUTTON18").Visible = False
            MenuStrip2d.Items("BUTTON19").Visible = False
            MenuStrip2d.Items("BUTTON32").Visible = False
            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), False)

            CtrlWin1.TwoDChartType = 0
        End If
        If Is2dVisible() Then
            HandleCalibrationClick(MouseButtons.Left)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors SwitchTo2DGridChart for type 3. It leaves type 2 when needed, and it clones the
    ''' graph channel from ReferenceChannel_BP2.
    ''' </summary>
    Private Sub SwitchToAlternateChart()
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' While 2D is shown with the grid hidden, only a type 2 chart is replaced. Any other type
        ' keeps its view, with BUTTON13 highlighted again.
        If Is2dVisible() Then
            If Not IsGridVisible() Then
                If CtrlWin1.TwoDChartType = 2 Then
                    ToolStripVettore.Items("BUTTON12").RemoveHighlight()
                    SetTwoDVisibility(False)
                Else
                    ToolStripVettore.Items("BUTTON13").ApplyHighlight()

                    Exit Sub
                End If
            Else
                If CtrlWin1.TwoDChartType = 2 Then
                    ToolStripVettore.Items("BUTTON12").ApplyHighlight()
                    SetTwoDVisibility(False)
                End If
            End If
        Else
            If Not Verifica_grafico_possibile() Then
                ToolStripVettore.Items("BUTTON13").RemoveHighlight()
                Exit Sub
            End If
        End If
        ToolStripVettore.Items("BUTTON14").RemoveHighlight()
        SetThreeDVisibility(False)
        If Is2dVisible() = False Or CtrlWin1.TwoDChartType <> 3 Then

            CtrlWin1.TwoDChartType = 3
            ' The channel is copied only for a non-virtual breakpoint. When VirtualBP is True, the
            ' current ReferenceChannelGraph is left as it is.
            If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP = False Then
                AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
                AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannel_BP2.Clone()
            End If

            SetTwoDVisibility(True)
            ToolStripVettore.Items("BUTTON11").RemoveHighlight()
            ToolStripVettore.Items("BUTTON12").RemoveHighlight()
            ToolStripVettore.Items("BUTTON13").ApplyHighlight()

            MenuStrip2d.Items("BUTTON15").Visible = True
            Configura_strip(False)
            MenuStrip2d.Items("BUTTON16").Visible = True
            MenuStrip2d.Items("BUTTON17").Visible = True
            MenuStrip2d.Items("BUTTON18").Visible = True
            MenuStrip2d.Items("BUTTON19").Visible = True
            MenuStrip2d.Items("BUTTON32").Visible = True
            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), True)

        Else
            ToolStripVettore.Items("BUTTON13").RemoveHighlight()
            SetTwoDVisibility(False)
            MenuStrip2d.Items("BUTTON15").Visible = False
            MenuStrip2d.Items("BUTTON16").Visible = False
            MenuStrip2d.Items("BUTTON17").Visible = False
            MenuStrip2d.Items("BUTTON18").Visible = False
            MenuStrip2d.Items("BUTTON19").Visible = False
            MenuStrip2d.Items("BUTTON32").Visible = False

            SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), False)

            CtrlWin1.TwoDChartType = 0
        End If
        If Is2dVisible() Then
            HandleCalibrationClick(MouseButtons.Left)
        End If
    End Sub
    ''' <summary>
    ''' Toggles the 3D view. Opening it hides 2D, clears the 2D highlights and menu items, rebuilds
    ''' the chart and sets the type to 0.
    ''' </summary>
    Private Sub Show3DView()
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' If 3D is the only visible view, it stays open and BUTTON14 stays highlighted. Otherwise
        ' 3D is closed.
        If GetVisualizzazione3d() Then
            If IsGridVisible() = False And Is2dVisible() = False Then
                ToolStripVettore.Items("BUTTON14").ApplyHighlight()
            Else
                ToolStripVettore.Items("BUTTON14").RemoveHighlight()
                SetThreeDVisibility(False)
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), False)
            End If
        Else
            ' Without enough calibration points, the click is undone and 3D is not opened.
            If HasEnoughCalibrationPoints() = False Then
                ToolStripVettore.Items("BUTTON14").RemoveHighlight()
                Exit Sub
            Else
                ' The split orientation is set from the global vertical setting before
                ' RegolaSplitteDistance3d halves the matching dimension.
                If App.Devices.MdiController.Is3DChartVertical = True Then
                    SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Vertical
                Else
                    SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Horizontal
                End If
                RegolaSplitteDistance3d()
                ToolStripVettore.Items("BUTTON12").RemoveHighlight()
                ToolStripVettore.Items("BUTTON13").RemoveHighlight()
                ToolStripVettore.Items("BUTTON14").ApplyHighlight()

                MenuStrip2d.Items("BUTTON15").Visible = False
                MenuStrip2d.Items("BUTTON16").Visible = False
                MenuStrip2d.Items("BUTTON17").Visible = False
                MenuStrip2d.Items("BUTTON18").Visible = False
                MenuStrip2d.Items("BUTTON19").Visible = False
                MenuStrip2d.Items("BUTTON32").Visible = False
                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON10"), True)
                SetTwoDVisibility(False)
                SetThreeDVisibility(True)
                ' The chart is rebuilt after it becomes visible, so it is drawn for the current
                ' ArrayIndex data.
                RebuildChartForced(ArrayIndex)
                CtrlWin1.TwoDChartType = 0

            End If
        End If

    End Sub
    ''' <summary>
    ''' Puts the 3D splitter at half the width (vertical) or half the height (horizontal). The
    ''' Double result is converted to the Integer property with round-half-to-even: 301 gives 150,
    ''' and 303 gives 152.
    ''' </summary>
    Public Sub RegolaSplitteDistance3d()
        If App.Devices.MdiController.Is3DChartVertical = True Then
            Try
                ' Any exception from the setter, for example a distance the container rejects, is
                ' only printed. The previous distance is kept.
                SplitGridE3d.SplitterDistance = SplitGridE3d.Width / 2
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Else
            Try
                SplitGridE3d.SplitterDistance = SplitGridE3d.Height / 2
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Toggles the grid, except when the grid is the only visible view. In that case it stays shown
    ''' and the window's GridIsVisible is set to True.
    ''' </summary>
    Private Sub ToggleGridVisibility()
        Dim CtrlWin1 As CtrlWinClass
        Try
            CtrlWin1 = ControlConfiguration.CalibrationWindowLoader.FindCtrlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' Example: grid shown with 2D and 3D hidden gives no change. Grid shown alongside 2D hides
        ' the grid. A hidden grid is shown.
        If IsGridVisible() = True And Is2dVisible() = False And GetVisualizzazione3d() = False Then
            ToolStripVettore.Items("BUTTON10").ApplyHighlight()
            CtrlWin1.GridIsVisible = True
        Else
            If IsGridVisible() = True Then
                ToolStripVettore.Items("BUTTON10").RemoveHighlight()
                ' Hiding restores the breakpoint colours and resets the last found row and column
                ' to 0, so a later search does not start from an old position.
                Ripristina_colore_ex_breakpoint_attivo_in_Grid()
                AppState.DisplayState.FormStates(ArrayIndex).Lastr_trovato = 0
                AppState.DisplayState.FormStates(ArrayIndex).Lastc_trovato = 0
                SetGridVisible(False)
            Else
                ToolStripVettore.Items("BUTTON10").ApplyHighlight()
                SetGridVisible(True)
                ' Showing sets the mandatory refresh flag, so the grid is redrawn with current
                ' values.
                AppState.DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Sends the BUTTON09 command through the normal toolbar handler and then updates the toolbar
    ''' state, so a key press has the same effect as a click.
    ''' </summary>
    Public Sub ApplyF8Logic()
        HandleToolbarCommand("BUTTON09")
        UpdateToolbarState2()
    End Sub
End Class
End Namespace
