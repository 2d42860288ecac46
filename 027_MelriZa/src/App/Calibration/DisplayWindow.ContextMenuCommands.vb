' Builds the editor's right-click menu on ContentPanel.ContextMS and turns a clicked entry into an
' action on this display window. BuildContextMenu fills the menu with keyed items and separators.
' OnMenuItemClicked reads the key from the clicked item's Tag and passes it to ExecuteMenuCommand,
' which dispatches through one Select Case on that string. The key strings are the only link
' between the two halves, so an item whose key has no matching Case does nothing when clicked.
' Commands act on the window identified by WindowIndex and read or change its per-window state in
' DisplayState. Each dialog opened here with ShowDialog is wrapped in a save, set and restore of
' MdiController.IsDialogOpen.
Imports VallaLin
Imports TalvaLor
Imports ECTDbClassLibrary
Imports MelriZa
Imports DisplayControl
Imports DisplayLogging
Imports AppState
Imports ControlConfiguration
Imports App.Devices

Namespace App.Calibration
    Partial Friend Class DisplayWindow

        ''' <summary>
        ''' Rebuilds the whole menu from scratch. Clearing Items first means a second call replaces
        ''' the entries instead of appending a duplicate set. The trailing numbers count positions
        ''' in Items with separators included, and they stop after the alignment group.
        ''' </summary>
        Public Sub BuildContextMenu()
            ContentPanel.ContextMS.Items.Clear()
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_TEXT") '0
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEASURE") '1
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_LED") '2
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_POT") '3
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_GAUGE") '4
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEMORYADDRESS") '5
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEMORYDUMP") '6
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONVALUE") '7
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONCURVE") '8
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONMAP") '9
            ' Separators are also created with a key. No Case in ExecuteMenuCommand matches a
            ' separator key, so such a key would fall through the Select and do nothing.
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_ADD") '10
            ' CreateMenuItem returns the new item, and its DropDownItems becomes the parent for
            ' the next five calls, so those entries form a submenu. Their numbering restarts at 0
            ' because they sit in the submenu's own collection, while the top-level count
            ' continues at 12 with Delete.
            Dim selectMenu As ToolStripMenuItem = CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SELECT") '11
            CreateMenuItem(selectMenu.DropDownItems, "WINEDITOR_POPUP_SELECTALL") '0
            CreateMenuItem(selectMenu.DropDownItems, "WINEDITOR_POPUP_SELECTBYDEVICE") '1
            CreateMenuItem(selectMenu.DropDownItems, "WINEDITOR_POPUP_SELECTBYFACTORYNAME") '2
            CreateMenuItem(selectMenu.DropDownItems, "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE") '3
            CreateMenuItem(selectMenu.DropDownItems, "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE") '4

            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_DELETE") '12
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_COPY") '13
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MOVE") '14
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_RESIZE") '15
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RESIZEWINDOW") '16
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS") '17
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE") '18
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_ALIGNMENT") '19
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGN_SELECTION") '20
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGNX") '21
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGNY") '22
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_REDIM")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SIZERESET")
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_EDIT")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RESET_PROPERTIES")
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_DATABASE")
            ' One variable is reused for both items. Each ShortcutKeys is assigned right after its
            ' own item is created: Ctrl+Z goes on Undo, then the variable is pointed at Redo,
            ' which gets Ctrl+Y.
            Dim undoRedoItem As ToolStripMenuItem = CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_UNDO")
            undoRedoItem.ShortcutKeys = Keys.Control Or Keys.Z
            undoRedoItem = CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_REDO")
            undoRedoItem.ShortcutKeys = Keys.Control Or Keys.Y
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_REDO")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ENABLE")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_PROPERTIES") 'proprieta della variabile
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RGBCOLOR")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGHANDLING")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGVALUELIST")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEND_TO_CHART")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SORT")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_LOGENABLE") 'LOG enable
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_GENERAL") 'separatore
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_INFO")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CONTAINER_PROPERTIES")
            AddSeparatorMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_INFO") 'separatore
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AS")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AND_FREEZE")
            CreateMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_EXIT")
        End Sub

        ''' <summary>
        ''' Shared click handler for the menu entries. It forces a repaint and then dispatches on
        ''' the item's Tag text.
        ''' </summary>
        Public Sub OnMenuItemClicked(sender As Object, e As System.EventArgs)
            ' CType throws InvalidCastException if sender is not a ToolStripItem, so this handler
            ' only fits menu items.
            Dim clickedItem As ToolStripItem = CType(sender, ToolStripItem)
            ' Refresh repaints the MDI form and the panel synchronously, so both are redrawn
            ' before the command runs, including commands that then block in a modal dialog.
            MdiController.MdiForm.Refresh()
            ContentPanel.Refresh()
            ' A Tag of Nothing or any text that matches no Case leaves the Select with nothing
            ' done.
            ExecuteMenuCommand(CStr(clickedItem.Tag))

        End Sub

        ''' <summary>
        ''' Public entry point that can also be called directly with a key, without a click. Each
        ''' recognised key maps to one action, and an unknown key is ignored. The first ten cases
        ''' pass a CtrlTypeEnum value to BuildChannelControls, one per insert entry.
        ''' </summary>
        Public Sub ExecuteMenuCommand(command As String)
            Select Case command
                Case "WINEDITOR_POPUP_TEXT"
                    BuildChannelControls(CtrlTypeEnum._TEXT)
                Case "WINEDITOR_POPUP_MEASURE"
                    BuildChannelControls(CtrlTypeEnum._NUMERIC)
                Case "WINEDITOR_POPUP_LED"
                    BuildChannelControls(CtrlTypeEnum._LED)

                Case "WINEDITOR_POPUP_GAUGE"
                    BuildChannelControls(CtrlTypeEnum._GAUGE)
                Case "WINEDITOR_POPUP_POT"
                    BuildChannelControls(CtrlTypeEnum._POT)
                Case "WINEDITOR_POPUP_MEMORYADDRESS"
                    BuildChannelControls(CtrlTypeEnum._MEMRD)

                Case "WINEDITOR_POPUP_MEMORYDUMP"
                    BuildChannelControls(CtrlTypeEnum._DUMPMEM)

                Case "WINEDITOR_POPUP_CALIBRATIONVALUE"
                    BuildChannelControls(CtrlTypeEnum._CALIBVALUE)
                Case "WINEDITOR_POPUP_CALIBRATIONCURVE"
                    BuildChannelControls(CtrlTypeEnum._CALIBCURVE)

                Case "WINEDITOR_POPUP_CALIBRATIONMAP"
                    BuildChannelControls(CtrlTypeEnum._CALIBMAP)

                Case "WINEDITOR_POPUP_PROPERTIES"
                    ' ToggleEditMode is called only while Modifica_Abilitata is False, so this
                    ' path never toggles an already enabled state back off. RefreshSelection then
                    ' runs with mode 2 in either case.
                    If DisplayState.FormStates(WindowIndex).Modifica_Abilitata = False Then ToggleEditMode()
                    RefreshSelection(2, False)
                Case "WINEDITOR_POPUP_RGBCOLOR"
                    PickColor()

                Case "WINEDITOR_POPUP_SELECTALL"
                    ' Marks every control cached for this window as selected. Nothing is
                    ' deselected, so the result is simply all controls selected before
                    ' RefreshSelection(3).
                    For Each control As VallaLin.CtrlWinClass In DisplayState.ControlCache(CInt(WindowIndex)).Values
                        control.Selected = True
                    Next
                    RefreshSelection(3, False)

                Case "WINEDITOR_POPUP_SELECTBYFACTORYNAME"
                    ' Starts empty. For a memory-type window whose title yields no extracted text
                    ' and does not start with "0X", it stays "".
                    Dim factoryName As String = ""
                    Select Case DisplayWindowManager.CurrentWindow.tipo

                        Case CtrlTypeEnum._DUMPMEM, CtrlTypeEnum._MEMRD

                            ' For the two memory control types, the reference name comes from the
                            ' window title rather than from VarSource. Example: a title "0x4000"
                            ' for which ExtractParenthesizedText returns "" passes the
                            ' case-insensitive "0X" test through UCase, so the whole title
                            ' "0x4000" becomes the name.
                            factoryName = CalibrationWindowLoader.ExtractParenthesizedText(DisplayWindowManager.CurrentWindow.CustomTitle)
                            If factoryName = "" Then
                                If UCase(DisplayWindowManager.CurrentWindow.CustomTitle).StartsWith("0X") Then
                                    factoryName = DisplayWindowManager.CurrentWindow.CustomTitle
                                End If
                            End If

                        Case Else
                            ' Every other control type takes the name from its variable source.
                            factoryName = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName

                    End Select
                    ' Each control's name is derived by the same rule as the current window's.
                    ' That keeps memory-type and other controls compared like with like.
                    For Each control As VallaLin.CtrlWinClass In DisplayState.ControlCache(CInt(WindowIndex)).Values

                        'comparazione sul nome completo della variabile più altro
                        Select Case control.tipo
                            Case CtrlTypeEnum._DUMPMEM, CtrlTypeEnum._MEMRD
                                Dim controlFactoryName As String = CalibrationWindowLoader.ExtractParenthesizedText(control.CustomTitle)
                                If controlFactoryName = "" Then
                                    If UCase(control.CustomTitle).StartsWith("0X") Then
                                        controlFactoryName = control.CustomTitle
                                    End If
                                End If


                                ' A control is selected only when its DbMisCompleto_get equals the
                                ' current window's, ignoring case, and its derived name equals
                                ' factoryName. Two memory controls that both derive "" therefore
                                ' match each other when DbMisCompleto_get agrees. Controls that do
                                ' not match keep their previous selection state.
                                If (control.DbMisCompleto_get.ToUpper = DisplayWindowManager.CurrentWindow.DbMisCompleto_get.ToUpper And controlFactoryName = factoryName) Then control.Selected = True
                            Case Else
                                If ((control.DbMisCompleto_get.ToUpper = DisplayWindowManager.CurrentWindow.DbMisCompleto_get.ToUpper And control.VarAddressAndSize.VarSource.FactoryName = factoryName)) Then control.Selected = True
                        End Select
                    Next
                    RefreshSelection(3, False)

                Case "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE"
                    ' fitRatio starts at 1.0 and is handed to ComputeFitRatio. ComputeFitRatio
                    ' runs before StartSelectionDrag, the same drag start the Move entry uses.
                    Dim fitRatio As Single = 1.0F
                    ComputeFitRatio(False, False, fitRatio)
                    StartSelectionDrag()
                Case "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE"
                    ' SelectStackedControls runs before the drag starts, so the drag begins from
                    ' the selection it leaves.
                    SelectStackedControls(False)
                    StartSelectionDrag()
                Case "WINEDITOR_POPUP_RESIZEWINDOW"
                    FitFormToControls()
                Case "WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS"
                    ZoomToBoundary()

                Case "WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE"
                    ResetZoom()

                Case "WINEDITOR_POPUP_DELETE"
                    RemoveSelectedControls()

                ' Copy runs only UpdateSelectionBounds here; no other step is taken in this
                ' method.
                Case "WINEDITOR_POPUP_COPY"
                    ' ******************************************************************************************
                    '                   COPIA GLI OGGETTI SELEZIONATI
                    ' ******************************************************************************************
                    UpdateSelectionBounds()
                Case "WINEDITOR_POPUP_MOVE"
                    ' ******************************************************************************************
                    '                   SPOSTAMENTO DEGLI OGGETTI
                    ' ******************************************************************************************
                    StartSelectionDrag()


                Case "WINEDITOR_POPUP_ALIGN_SELECTION"
                    AlignControlsToGrid()
                Case "WINEDITOR_POPUP_ALIGNX"
                    ' These three entries only call their SetDestinationMode methods and do no
                    ' other work in this method.
                    SetDestinationModeThree()
                Case "WINEDITOR_POPUP_ALIGNY"
                    SetDestinationModeFour()
                Case "WINEDITOR_POPUP_REDIM"
                    SetDestinationModeFive()
                Case "WINEDITOR_POPUP_SIZERESET"  'reset del resize eseguito sugli oggetti di visualizzazione 
                    ResetSelectedLayout()

                Case "WINEDITOR_POPUP_RESET_PROPERTIES"
                    ' Reset properties calls ApplySelectionChanges with both flags True.
                    ApplySelectionChanges(True, True)
                Case "WINEDITOR_POPUP_SAMPLINGHANDLING"
                    ShowRefreshIntervalDialog()
                Case "WINEDITOR_POPUP_SAMPLINGVALUELIST"
                    ShowSamplingValueList()
                Case "WINEDITOR_POPUP_UNDO"
                    Undo()
                Case "WINEDITOR_POPUP_REDO"
                    Redo()
                Case "WINEDITOR_POPUP_ENABLE"
                    ToggleEditMode()

                Case "WINEDITOR_POPUP_SEND_TO_CHART"
                    ' Sends the selection with True and this window's Multiple_Track setting.
                    RealTimeStripChartObject.SendSelectionToChart(True, DisplayState.FormStates(WindowIndex).Multiple_Track)

                Case "WINEDITOR_POPUP_LOGENABLE"
                    UpdateLogIcons()
                Case "WINEDITOR_POPUP_INFO"
                    ' The report file list for this window is built before the dialog opens. The
                    ' previous IsDialogOpen value, not False, is restored after ShowDialog
                    ' returns, so an already open outer dialog keeps the flag set.
                    CalibrationWindowLoader.BuildReportFileList(WindowIndex)
                    Dim previousDialogState As Boolean = MdiController.IsDialogOpen
                    MdiController.IsDialogOpen = True
                    My.Forms.ReportFilesForm().ShowDialog(My.Forms.frmMDI)
                    MdiController.IsDialogOpen = previousDialogState
                Case "WINEDITOR_POPUP_CONTAINER_PROPERTIES"
                    Dim previousDialogState As Boolean = MdiController.IsDialogOpen
                    MdiController.IsDialogOpen = True
                    ' A new frmWprop is created on each click, and its windowindex is set by the
                    ' initializer before ShowDialog.
                    Dim propertiesForm As New frmWprop With {.windowindex = WindowIndex}
                    propertiesForm.ShowDialog(My.Forms.frmMDI)
                    MdiController.IsDialogOpen = previousDialogState

                    ' ************************************************************
                    '
                    '           GESTIONE ORDINE
                    '
                    ' ************************************************************

                Case "WINEDITOR_POPUP_SORT"
                    ' Sorting needs at least two controls as counted by
                    ' CountEnabledUpdatableControls. With 0 or 1 the whole block is skipped and no
                    ' dialog appears. RenumberControlOrder runs before SortOrderForm opens.
                    If CalibrationWindowLoader.CountEnabledUpdatableControls(Me.WindowIndex) >= 2 Then
                        CalibrationWindowLoader.RenumberControlOrder(Me.WindowIndex)
                        Dim previousDialogState As Boolean = MdiController.IsDialogOpen
                        MdiController.IsDialogOpen = True
                        My.Forms.SortOrderForm().ShowDialog(My.Forms.frmMDI)
                        MdiController.IsDialogOpen = previousDialogState
                        ' After the dialog closes, three independent checks follow. Controls and
                        ' selection are refreshed only when GetChildKind() is non-zero. Chart
                        ' tracks are reloaded only in the strip-chart sub-mode. A log update is
                        ' requested only when LogEnable is set, passing whether the window's form
                        ' is active.
                        If GetChildKind() <> 0 Then
                            RefreshControls(False, False, False)
                            RefreshSelection(3, False)
                        End If
                        If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then RealTimeStripChartObject.ReloadTracks(False, DisplayState.FormStates(WindowIndex).Multiple_Track)
                        If DisplayState.FormStates(WindowIndex).LogEnable Then LogManager.RequestLogUpdate(DisplayState.DisplayForms(WindowIndex).IsActive)
                    End If

                ' The three save entries differ only in the two flags passed to RelocateDatabase
                ' with this window's index. Save passes False, False. Save As sets only the second
                ' flag to True. Save and Freeze sets only the first flag to True.
                Case "WINEDITOR_POPUP_SAVE"
                    ' ******************************************************************************************
                    '                   SAVE 
                    ' ******************************************************************************************
                    CalibrationWindowLoader.RelocateDatabase(Me.WindowIndex, False, False)
                Case "WINEDITOR_POPUP_SAVE_AS"
                    ' ******************************************************************************************
                    '                   SAVE AS
                    ' ******************************************************************************************
                    CalibrationWindowLoader.RelocateDatabase(Me.WindowIndex, False, True)

                Case "WINEDITOR_POPUP_SAVE_AND_FREEZE"
                    ' ******************************************************************************************
                    '                   SAVE And Freeze
                    ' ******************************************************************************************
                    CalibrationWindowLoader.RelocateDatabase(Me.WindowIndex, True, False)


                Case "WINEDITOR_POPUP_EXIT"

                    ' Exit runs CloseWindow with no confirmation step in this method.
                    CloseWindow()
            End Select

        End Sub

    End Class

End Namespace
